' Sends commands one at a time to a device over a shared TCP connection and acts on the
' two-character status code in each reply. InviaSingleTCP_DCR opens the link through ApriTCPIP if
' needed and frames each command with CompletaSF20. It then writes the command and polls the
' stream until an ETX-terminated reply arrives or 30 seconds of polling pass. Depending on the
' status it returns, resends the command, or first sends the "?/" query and then resends. The
' outcome is left in RispostaSingleCMD and AltreChiusureInData; a timeout, empty read or exception
' closes client1 and netstream and clears TCPIPattivo, so the next call reconnects.
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Drawing.Printing
Imports System.IO
Imports System.Threading
Imports System.Data.SqlClient
Imports System.Net.Sockets

Imports telreRio.elemento
Imports telreRio.PrinterRawPrinterHelper

Partial Public Class TXtelematiche
    Inherits System.Windows.Forms.Form

#Region " VARIABILI GENERALI per COMUNICA TCPIP "
    ''' <summary>
    ''' After a call this holds the reply payload on success, the status code on most failures, or
    ''' an empty string when the connection failed or timed out.
    ''' </summary>
    Dim RispostaSingleCMD As String
    ''' <summary>
    ''' Output of CompletaSF20: the framed command, read back right after each CompletaSF20 call.
    ''' </summary>
    Dim ComandoSF20 As String
    Dim CKbyte As String
    ''' <summary>
    ''' cPaperEnd, cSpoOpen and cDispNok are two-character status codes matched against the start of
    ''' each reply; a match makes the next pass send "?/" before resending.
    ''' </summary>
    Dim cPaperEnd As String
    Dim cSpoOpen As String
    Dim cDispNok As String
    ''' <summary>
    ''' Set True only when status "52" arrives while ModelloNewFW is False; nothing in this code
    ''' resets it.
    ''' </summary>
    Dim AltreChiusureInData As Boolean
#End Region

#Region "GESTIONE TCPIP"
    Dim client1 As System.Net.Sockets.TcpClient
    Dim netstream As System.Net.Sockets.NetworkStream
    ''' <summary>
    ''' Connection flag read before each send; it is cleared whenever the stream is closed after an
    ''' error.
    ''' </summary>
    Dim TCPIPattivo As Boolean
#End Region

#Region "InviaSingleTCP_DCR"
    Private Function InviaSingleTCP_DCR(ByVal cComando As String) As Boolean
        Dim Risultato As String = ""
        Dim reader As System.IO.BinaryReader
        Dim writer As System.IO.BinaryWriter
        Dim RXbytes() As Byte
        Dim cRX As String
        Dim RispostaIniziale As String
        Dim JustCmd As String
        Dim WaitCMD As String
        Dim Attendi As Boolean
        Dim MsgInAttesaDiRisposta As Boolean
        Dim RispostaCompleta As Boolean
        Dim IntervalloTotale As Long
        Dim Intervallo As Long
        Dim BufferPC As String
        Dim Ripetizioni As Integer
        Dim LoopTX As Boolean
        Dim BytesLetti As Long
        Dim PosStx As Integer
        Dim jjk As Integer

        LoopTX = False
        RispostaCompleta = False
        writer = Nothing
        reader = Nothing
        ' Indices 0 to 512 give a 513-byte receive buffer, and each Read fills at most that many
        ' bytes.
        ReDim RXbytes(512)
        BytesLetti = 0
        cRX = ""
        RispostaIniziale = ""
        WaitCMD = ""
        MsgInAttesaDiRisposta = False
        IntervalloTotale = 0
        Intervallo = 0
        BufferPC = ""
        Ripetizioni = 10
        jjk = 0
        PosStx = 0

        ' Salvo il comando originale
        JustCmd = cComando
        ' If ApriTCPIP leaves the flag False, the function returns False with an empty result and
        ' sends nothing.
        If TCPIPattivo = False Then ApriTCPIP()

        If TCPIPattivo = False Then
            InviaSingleTCP_DCR = False
            RispostaSingleCMD = ""
            Exit Function
        End If
        Dim bSockError As Boolean = False
        bSockError = False

        ' Iniz. writer e reader con la connessione aperta sulla socket
        Try
            writer = New BinaryWriter(netstream)
            reader = New BinaryReader(netstream)
        Catch se As Exception
            bSockError = True
        End Try
        ' A failure to wrap the stream goes straight to cleanup, which closes the connection.
        If bSockError = True Then GoTo EsciVomita

        ' -------------------------------------------
        '       ciclo di lettura 
        ' tutti i messaggi che stanno nel buffer
        ' ------------------------------------------

        jjk = 0
        Do
            ' Attendi is set by the paper-end, spooler and display cases, so this pass sends "?/"
            ' with LoopTX True; a "00" answer to that query then resends the original command.
            If Attendi = False Then
                LoopTX = False
            Else
                Attendi = False
                LoopTX = True
                cComando = "?/"
            End If

            ' Uniformo il comando
            If cComando.Substring(cComando.Length - 1, 1) <> "/" Then cComando = cComando + "/"
            ' Invio
            CompletaSF20(cComando)
            ' From here cComando holds the framed text, which ends in ETX rather than "/". The
            ' retry paths therefore restore JustCmd, so a resend is not framed twice.
            cComando = ComandoSF20

            ' The 30000 ms budget counts only the 10 ms sleeps, so time spent inside Read is not
            ' included and real waits run longer. The budget restarts for every transmission.
            IntervalloTotale = 30000
            MsgInAttesaDiRisposta = False
            Intervallo = 0
            RispostaCompleta = False
            RispostaIniziale = ""
            cRX = ""

            Try
                If netstream.CanWrite Then
                    Dim sendBytes As [Byte]() = Encoding.Default.GetBytes(cComando)
                    writer.Write(sendBytes, 0, sendBytes.Length)
                Else
                    bSockError = True  ' Messaggio in errore
                End If
                ' --------------
                If bSockError = False Then
                    If netstream.CanRead Then
                        Do While MsgInAttesaDiRisposta = False And RispostaCompleta = False
                            If netstream.DataAvailable Then
                                BytesLetti = reader.Read(RXbytes, 0, RXbytes.Length)
                                ' A zero-byte read means the peer closed the stream, so the
                                ' connection is torn down.
                                If BytesLetti = 0 Then GoTo EsciVomita
                                cRX = cRX + Encoding.Default.GetString(RXbytes, 0, BytesLetti)
                                RispostaIniziale = cRX
                                ' Cerco il carattere di chiusura (fine messaggio)
                                If RispostaIniziale.Contains(Chr(3)) = True Then
                                    ' Anything before STX is discarded. The last three characters
                                    ' (two checksum digits and ETX) are then cut off, and a
                                    ' payload shorter than 8 characters is treated as a failure.
                                    PosStx = RispostaIniziale.IndexOf(Chr(2))
                                    If PosStx > -1 Then RispostaIniziale = RispostaIniziale.Substring(PosStx + 1)
                                    RispostaIniziale = RispostaIniziale.Substring(0, RispostaIniziale.Length - 3)
                                    If RispostaIniziale.Length < 8 Then GoTo EsciVomita
                                    RispostaCompleta = True
                                End If
                            End If
                            System.Threading.Thread.Sleep(10)
                            Intervallo = Intervallo + 10
                            If Intervallo >= IntervalloTotale Then MsgInAttesaDiRisposta = True
                        Loop
                        ' A timeout closes the connection instead of returning the partial reply.
                        If MsgInAttesaDiRisposta = True Then
                            MsgInAttesaDiRisposta = False
                            GoTo EsciVomita
                        End If ' Else hai dei dati da elaborare 
                        ' The first two payload characters are the status code that chooses the
                        ' branch below.
                        Risultato = RispostaIniziale.Substring(0, 2)
                        Select Case Risultato
                            Case "00"
                                ' OK 
                                If LoopTX = False Then
                                    RispostaSingleCMD = RispostaIniziale
                                    Return True
                                Else
                                    Attendi = False
                                    LoopTX = False
                                    cComando = JustCmd
                                    Continue Do
                                End If
                            ' When ModelloNewFW is False, "52" counts as success and sets
                            ' AltreChiusureInData; otherwise it fails with "52".
                            Case "52" ' Chiusura in Data
                                If ModelloNewFW = False Then
                                    RispostaSingleCMD = RispostaIniziale
                                    InviaSingleTCP_DCR = True
                                    AltreChiusureInData = True
                                    Exit Function
                                End If
                                InviaSingleTCP_DCR = False
                                RispostaSingleCMD = "52"
                                Exit Function
                            Case "1A"
                                'Aspetto K volte che cmd 1A diventi 00 
                                If Ripetizioni > 0 Then
                                    ' jjk is shared by the "1A", paper-end, spooler and display
                                    ' cases across the whole call. After 10 resends in total, the
                                    ' next such reply ends the call with that code. For example,
                                    ' six "1A" replies followed by five paper-end replies stop on
                                    ' the fifth paper-end.
                                    If jjk = Ripetizioni Then
                                        InviaSingleTCP_DCR = False
                                        RispostaSingleCMD = "1A"
                                        Exit Function
                                    Else
                                        jjk += 1
                                    End If
                                End If
                                ' A "1A" resends the original command after 50 ms, without the
                                ' "?/" query used by the three cases below.
                                System.Threading.Thread.Sleep(50)
                                Attendi = False
                                LoopTX = False
                                cComando = JustCmd
                                Continue Do
                            Case cPaperEnd
                                If Ripetizioni > 0 Then
                                    If jjk = Ripetizioni Then
                                        InviaSingleTCP_DCR = False
                                        RispostaSingleCMD = cPaperEnd
                                        Exit Function
                                    Else
                                        jjk += 1
                                    End If
                                End If
                                System.Threading.Thread.Sleep(50)
                                ' cComando is not reset here because the next pass replaces it
                                ' with "?/"; after a "00" answer, JustCmd is restored.
                                Attendi = True
                                LoopTX = False
                                Continue Do
                            Case cSpoOpen
                                ' Scontrino corto non completato
                                If Ripetizioni > 0 Then
                                    If jjk = Ripetizioni Then
                                        InviaSingleTCP_DCR = False
                                        RispostaSingleCMD = cSpoOpen
                                        Exit Function
                                    Else
                                        jjk += 1
                                    End If
                                End If
                                System.Threading.Thread.Sleep(50)
                                Attendi = True
                                LoopTX = False
                                Continue Do
                            Case cDispNok
                                If Ripetizioni > 0 Then
                                    If jjk = Ripetizioni Then
                                        InviaSingleTCP_DCR = False
                                        RispostaSingleCMD = cDispNok
                                        Exit Function
                                    Else
                                        jjk += 1
                                    End If
                                End If
                                System.Threading.Thread.Sleep(50)
                                Attendi = True
                                LoopTX = False
                                Continue Do
                            Case "53"
                                ' Chiusura in data non possibile
                                InviaSingleTCP_DCR = False
                                RispostaSingleCMD = "53"
                                Exit Function
                            Case Else
                                InviaSingleTCP_DCR = False
                                RispostaSingleCMD = Risultato
                        End Select
                    End If
                End If
            Catch e1 As Exception
                bSockError = True
            End Try
            ' Reached only after an unlisted status code or an exception, since the retry cases
            ' use Continue Do. The function returns False; the link stays open after an unlisted
            ' code and is closed after an exception.
            Exit Do
            ' --------------
        Loop
        If bSockError = True Then GoTo EsciVomita
        Exit Function
EsciVomita:
        TCPIPattivo = False
        ' Errors from closing are swallowed, so the flags and result are always reset afterwards.
        Try : netstream.Close() : client1.Close() : Catch se As Exception : End Try

        InviaSingleTCP_DCR = False
        RispostaSingleCMD = ""
        Exit Function
    End Function
#End Region

#Region "Completa SF20"
    ''' <summary>
    ''' Builds STX + command + two-digit checksum + ETX into ComandoSF20 and keeps the digits in
    ''' CKbyte.
    ''' </summary>
    Private Sub CompletaSF20(ByVal cCom As String)
        ComandoSF20 = Chr(2) + cCom
        Dim CK As Integer = 0
        Dim ii As Integer = 0

        ' Character codes are summed and kept modulo 256 at each step. The total is then reduced
        ' modulo 100 to give two decimal digits. For "?/": 63 + 47 = 110, and 110 mod 100 = 10, so
        ' the frame is STX "?/10" ETX.
        For ii = 0 To cCom.Length - 1
            CK = CK + Asc(cCom.Substring(ii, 1))
            CK = CK Mod 256
        Next
        CK = CK Mod 100
        CKbyte = CK.ToString.Trim.PadLeft(2, "0")
        ComandoSF20 = ComandoSF20 + CKbyte + Chr(3)
    End Sub
#End Region

End Class
