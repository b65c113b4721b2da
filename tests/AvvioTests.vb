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
                   Assert.True(Attendi(AddressOf DatiLetti, 60), "Main non legge i dati iniziali della stampante")
                   Assert.Equal(3, CommType)
                   Assert.NotEqual("", Matricola)
                   Assert.Contains(Matricola, m.Label2.Text)
               End Sub)
        ' Col firmware nuovo i reparti prendono l'aliquota dalla tabella a 12 posti, anche oltre la quinta.
        Dim log = Path.Combine(Cartella, "Cartella_LOG", "FPID " & Date.Today.ToString("yyyyMMdd") & ".log")
        Dim letto = If(File.Exists(log), New FileInfo(log).Length, 0)
        Reparto(1, 2) : Reparto(2, 7)
        Try
            Esegui(Sub()
                       FermaMain() : RileggiStampante()
                       Assert.True(Attendi(AddressOf DatiLetti, 60), "Main non rilegge i dati iniziali")
                   End Sub)
            Assert.Equal(10, AlIVA(0))
            Assert.Contains("Richiesta Dati Iniziali eseguita con successo!", Text.Encoding.UTF8.GetString(File.ReadAllBytes(log).Skip(CInt(letto)).ToArray()))
        Finally
            Reparto(1, 1) : Reparto(2, 2)
        End Try
    End Sub

    ''' <summary>Main collegato, coi dati iniziali letti.</summary>
    Private Shared Function DatiLetti() As Boolean
        Dim campo = Function(nome As String) CBool(GetType(Main).GetField(nome, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(Global.telreRio.My.MyProject.Forms.Main))
        Return StampanteConnessa AndAlso campo("RichiestaDatiIniziali") AndAlso Not campo("RichiestaDatiInCorso")
    End Function

    ''' <summary>Cambia l'aliquota (posto nella tabella, da 1) di un reparto direttamente sulla stampante sostitutiva.</summary>
    Private Shared Sub Reparto(n As Integer, iva As Integer)
        Using c As New Net.Sockets.TcpClient("127.0.0.1", Porta)
            Dim s = c.GetStream(), b = Text.Encoding.ASCII.GetBytes("N/" & n & "/REPARTO " & n & "/" & iva & "/1/0.00/999999.99/0.00/000000000/"), r(511) As Byte
            s.Write(b, 0, b.Length)
            Assert.StartsWith("00", Text.Encoding.ASCII.GetString(r, 0, s.Read(r, 0, r.Length)))
        End Using
    End Sub

End Class
