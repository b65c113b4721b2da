' Frames commands for an SF20 device and receives its UDP replies on a BackgroundWorker.
' CompletaSF20 wraps a command in STX, a two-digit checksum and ETX, and also builds a readable
' copy for display. ServerUDP_DoWork handles one packet per run and reports the outcome through
' the shared fields RispostaUDP, RispostaComandoUDP and the Wait flags. RunWorkerCompleted then
' starts the worker again, so reception keeps going until ChiudiServizioUDP is set.
Imports System.IO.Ports
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports System.Text

Partial Public Class Main
    Inherits System.Windows.Forms.Form

#Region "Variabili"

#End Region

#Region "Funzioni varie"

    Private Sub CompletaSF20(ByVal cCom As String)
        'completa il comando costruito per SF20
        ComandoSF20 = Chr(2) + cCom
        ComandoSF20vedi = "STX " + cCom
        Dim t As Integer = 0
        Dim i As Integer = 0
        ' The sum is reduced mod 256 at each step and then mod 100, then padded to two digits. For
        ' example, "AB" gives 65+66=131, which becomes 31 and is sent as "31".
        For i = 0 To cCom.Length - 1
            t += Asc(cCom.Substring(i, 1))
            t = t Mod 256
        Next
        t = t Mod 100
        CKbyte = t.ToString.Trim.PadLeft(2, "0"c)
        ComandoSF20 += CKbyte + Chr(3)
        ComandoSF20vedi += "CK[" + Hex(CKbyte) + "] ETX"
    End Sub

#End Region

#Region "Servizio UDP"

    Private Sub ServerUDP_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles ServerUDP.DoWork
        ' Only this check, made before the loop starts, sets ChiudiServizioUDP. That flag is what
        ' stops the completion handler from restarting the worker.
        If ServerUDP.CancellationPending Then
            ChiudiServizioUDP = True
            e.Result = True
            Exit Sub
        End If
        ServerUDPbusy = True
        Dim i As Integer = 0
        Do
            Try
                If ServerUDP.CancellationPending Then e.Result = True : Exit Do

                ' Polls every 10 ms instead of blocking in Receive, so a cancellation can still
                ' end the wait.
                Do While Not ServerUDP.CancellationPending And RXUdpClient.Available = 0
                    Application.DoEvents()
                    Thread.Sleep(10)
                Loop
                If ServerUDP.CancellationPending Then e.Result = True : Exit Do

                Dim bReceive() As Byte = RXUdpClient.Receive(RemoteIpEndPoint)

                RXbufferUDP = System.Text.Encoding.Default.GetChars(bReceive)

                ' While an ACK/NAK is awaited, any single-character packet ends the pass with ACK,
                ' NAK or ERR.
                If AspettoACKNAK Then
                    If RXbufferUDP.Length = 1 Then
                        If RXbufferUDP = cNAK Then 'aspettavo ACK, mi è arrivato NAK
                            RispostaUDP = "NAK"
                            WaitRispostaUDP = False
                            RXbufferUDP = ""
                            Exit Do
                        ElseIf RXbufferUDP = cACK Then 'aspettavo ACK, mi è arrivato ACK
                            RispostaUDP = "ACK"
                            WaitRispostaUDP = False
                            RXbufferUDP = ""
                            Exit Do
                        Else 'aspettavo ACK, mi è arrivato qualcosa di sconosciuto
                            RispostaUDP = "ERR"
                            WaitRispostaUDP = False
                            RXbufferUDP = ""
                            Exit Do
                        End If
                    End If
                End If

                If RXbufferUDP.Substring(0, 1) = cACK Then
                    RispostaUDP = "ACK"
                    WaitRispostaUDP = False
                    ' After a lone ACK the worker keeps waiting for the next packet. Any text
                    ' after the ACK goes on to the reply check below.
                    If RXbufferUDP.Length = 1 Then
                        RXbufferUDP = ""
                        Continue Do
                    Else
                        RXbufferUDP = RXbufferUDP.Substring(1)
                    End If
                ElseIf RXbufferUDP.Substring(0, 1) = cNAK Then 'solo al primo carattere
                    RispostaUDP = "NAK"
                    WaitRispostaUDP = False
                    WaitRispostaComandoUDP = False
                    RXbufferUDP = ""
                    Exit Do
                End If

                ' A framed reply loses its first character and its last three. For example, STX
                ' "ABC" "31" ETX leaves "ABC". An empty packet makes Substring raise an exception,
                ' which ends the pass.
                If RXbufferUDP.Substring(RXbufferUDP.Length - 1, 1) = Chr(3) Then
                    RispostaComandoUDP = RXbufferUDP
                    RispostaComandoUDP = RispostaComandoUDP.Substring(1)
                    RispostaComandoUDP = RispostaComandoUDP.Substring(0, RispostaComandoUDP.Length - 3)
                    RXbufferUDP = ""
                    RispostaUDP = ""
                    WaitRispostaUDP = False
                    WaitRispostaComandoUDP = False
                    Exit Do
                End If
            Catch ex As Exception
                ' Any exception only ends this pass, and the completion handler then restarts the
                ' worker.
                Exit Do
            End Try
            ' Only a lone ACK loops back through Continue Do. Every other path handles one packet
            ' and leaves.
            Exit Do
        Loop
    End Sub

    Private Sub ServerUDP_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles ServerUDP.RunWorkerCompleted
        ServerUDPbusy = False
        ' The flag is cleared so the service can be started again later.
        If ChiudiServizioUDP Then
            ChiudiServizioUDP = False
            ServizioUDPattivo = False
        Else
            ServerUDP.RunWorkerAsync()
        End If
    End Sub

#End Region

End Class
