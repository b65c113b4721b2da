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
                   Dim campo = Function(nome As String) CBool(GetType(Main).GetField(nome, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(m))
                   Assert.True(Attendi(Function() StampanteConnessa AndAlso campo("RichiestaDatiIniziali") AndAlso Not campo("RichiestaDatiInCorso"), 60), "Main non legge i dati iniziali della stampante")
                   Assert.Equal(3, CommType)
                   Assert.NotEqual("", Matricola)
                   Assert.Contains(Matricola, m.Label2.Text)
               End Sub)
    End Sub

End Class
