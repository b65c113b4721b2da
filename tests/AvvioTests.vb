' Avvio del programma: Main si apre, legge bravoRix.ini e si collega alla stampante sostitutiva.
Imports telreRio

Public Class AvvioTests

    <Fact>
    Public Sub Main_si_apre_e_legge_i_dati_iniziali_della_stampante()
        AvviaStampante()
        ScriviIni(3)
        Esegui(Sub()
                   Dim m = Global.telreRio.My.MyProject.Forms.Main
                   m.Show()
                   Assert.Equal(" telreRio versione 5.9.8", m.Text)
                   Assert.True(Attendi(Function() StampanteConnessa AndAlso m.Label2.Text.Trim <> "", 60), "Main non si collega alla stampante")
                   Assert.Equal(3, CommType)
                   Assert.Contains(Matricola, m.Label2.Text)
               End Sub)
    End Sub

End Class
