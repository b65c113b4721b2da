' Receives serial-port replies for a request/response protocol and opens the UDP and TCP links.
' The DataReceived handler builds up incoming text in RXbufferRS232 and, depending on
' AspettoACKNAK, resolves either a lone ACK/NAK or a long reply ending in ChrW(3). It publishes
' results through RispostaRS232 and RispostaComandoRS232 and clears the
' WaitRispostaRS232/WaitRispostaComandoRS232 flags. ApriUDP starts the ServerUDP worker on a new
' UdpClient, while ApriTCPIP sets ServizioTCPattivo from the connection outcome.
Imports System.Drawing.Printing
Imports System.IO.Ports
Imports System.Windows.Forms
Imports System.Runtime.InteropServices
Imports System.Drawing.Drawing2D
Imports System.ComponentModel
Imports System.Threading
Imports System
Imports System.Net.Sockets
Imports System.Security.Cryptography
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports System.Drawing.Text

Partial Public Class Main
    Inherits System.Windows.Forms.Form

    ' rs232

    Private Sub SerialPort1_DataReceived(sender As Object, e As System.IO.Ports.SerialDataReceivedEventArgs) Handles SerialPort1.DataReceived
        Dim buffer_att As String
        Try
            ' The loop strips leading ACK characters one at a time, recording "ACK", and stops at
            ' the first other character; an emptied buffer makes Substring throw, and the empty
            ' Catch ends the handler until the next event.
            Do
                ' Data can arrive split across several DataReceived events, so text is appended
                ' and kept until a whole reply is recognised.
                RXbufferRS232 = RXbufferRS232 & SerialPort1.ReadExisting()
                buffer_att = RXbufferRS232
                If AspettoACKNAK = True Then ' aspetto solo ACK o NAK
                    ' In ACK/NAK mode the whole buffer must equal exactly one control character;
                    ' anything else, partial or extra, yields "ERR".
                    If buffer_att = cNAK Then
                        RispostaRS232 = "NAK"
                        WaitRispostaRS232 = False
                        RXbufferRS232 = ""
                        Exit Sub
                    End If
                    If buffer_att = cACK Then
                        RispostaRS232 = "ACK"
                        WaitRispostaRS232 = False
                        RXbufferRS232 = ""
                        Exit Sub
                    End If
                    RispostaRS232 = "ERR"
                    WaitRispostaRS232 = False
                    RXbufferRS232 = ""
                    Exit Sub
                End If
                ' attesa codice lungo
                If buffer_att.Substring(0, 1) = cACK Then ' ho ricevuto l'ACK ma sto aspettando un messaggio lungo
                    RispostaRS232 = "ACK"
                    WaitRispostaRS232 = False
                    If buffer_att.Length = 1 Then
                        RXbufferRS232 = "" ' pulisco il buffer perchè quel pox dell'ACK l'ho già riconosciuto
                    Else
                        RXbufferRS232 = RXbufferRS232.Substring(1) ' rimuovo il messaggio di ACK
                    End If
                Else
                    Exit Do
                End If
            Loop
            ' posso ricevere il NAK
            If buffer_att.Substring(0, 1) = cNAK Then
                RispostaRS232 = "NAK"
                WaitRispostaRS232 = False
                WaitRispostaComandoRS232 = False
                RXbufferRS232 = ""
            End If
            ' A long reply is complete only when its last character is ChrW(3); otherwise the
            ' buffer is kept for later events.
            If buffer_att.Substring(buffer_att.Length - 1, 1) = ChrW(3) Then
                ' sono in attesa del testo lungo
                ' è arrivato il testo che attendevo
                If buffer_att.Substring(0, 1) = cACK Then
                    RispostaRS232 = "ACK"
                    buffer_att = buffer_att.Substring(1)
                End If
                RispostaComandoRS232 = buffer_att
                RispostaComandoRS232 = RispostaComandoRS232.Substring(1)
                ' Drops the first character and the last three, e.g. a 10-character buffer yields
                ' its characters 2 to 7.
                RispostaComandoRS232 = RispostaComandoRS232.Substring(0, RispostaComandoRS232.Length - 3)
                RXbufferRS232 = ""
                WaitRispostaRS232 = False
                WaitRispostaComandoRS232 = False
            End If
        Catch ex As Exception
        End Try
    End Sub
    ' USB UDP related

    ' TCP related

    Private Sub ApriUDP()

        Try
            ' Binding fails if PortaUDP is already in use; the empty Catch then leaves the service
            ' flags unchanged.
            RXUdpClient = New UdpClient(PortaUDP)
            ServizioUDPattivo = True
            ChiudiServizioUDP = False
            ServerUDPbusy = False
            RXbufferUDP = ""
            ServerUDP.WorkerReportsProgress = True
            ServerUDP.WorkerSupportsCancellation = True
            ServerUDP.RunWorkerAsync()
        Catch ex As Exception
        End Try
    End Sub
    Private Sub ApriTCPIP()
        Dim ErroreTCP As Boolean = False
        Try
            ' The TCP connection reuses the PortaUDP number toward IPprint, and the constructor
            ' connects synchronously.
            client1 = New TcpClient(IPprint, PortaUDP)
            System.Threading.Thread.Sleep(300)
            If client1.Connected = False Then
                ErroreTCP = True
            Else
                netstream = client1.GetStream()
            End If
        Catch ex As Exception
            ErroreTCP = True
        End Try
        ' Reset first so the flag ends True only when both the connection and its stream were
        ' obtained.
        ServizioTCPattivo = False
        If ErroreTCP = False Then ServizioTCPattivo = True
    End Sub

End Class
