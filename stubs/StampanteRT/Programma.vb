' STAND-IN for the RT fiscal printer (a device these machines lack), not the real device.
' Transports of telreRio on one port: TCP on --tcp-ip (raw = CommType 3, or STX..CK..ETX framed =
' CommType 4 "TCP_DCR", told apart by the first byte) and UDP on --udp-ip (CommType 2, ENQ/ACK).
' Usage: mono StampanteRT.exe [--porta N] [--fw new|old] [--tcp-ip A] [--udp-ip B] [--inattiva]
'        defaults: 9101, new, 127.0.0.1, 127.0.0.2. Runs until killed; one log line per command.
'        --fw new reports firmware "OV01.11G", --fw old "F069.30" (Hydra "TN" without G/Z).
'        --inattiva starts in the RT inactive period (FF bit 08 on new fw, t/ -> 78 on old fw) until ,/11/.
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading

Module Programma
    ReadOnly Enc As Encoding = Encoding.UTF8      ' telreRio uses Encoding.Default (UTF-8 on Mono)
    ReadOnly Blocco As New Object
    ReadOnly AckUDP As New ManualResetEvent(False)

    Sub Main(args() As String)
        Dim porta = 9101, ipTcp = "127.0.0.1", ipUdp = "127.0.0.2"
        Inattiva = args.Contains("--inattiva") : args = args.Where(Function(a) a <> "--inattiva").ToArray()
        For i = 0 To args.Length - 2 Step 2
            Select Case args(i)
                Case "--porta" : porta = CInt(args(i + 1))
                Case "--fw" : NuovoFW = (args(i + 1) <> "old")
                Case "--tcp-ip" : ipTcp = args(i + 1)
                Case "--udp-ip" : ipUdp = args(i + 1)
            End Select
        Next
        Semina()
        Dim u As New UdpClient()
        u.Client.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReuseAddress, True)
        u.Client.Bind(New IPEndPoint(IPAddress.Parse(ipUdp), porta))
        Dim l As New TcpListener(IPAddress.Parse(ipTcp), porta)
        l.Server.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReuseAddress, True)
        l.Start()
        Log($"StampanteRT stand-in: TCP {ipTcp}:{porta}, UDP {ipUdp}:{porta}, firmware {VersioneFW()}, matricola {Matricola()}{If(Inattiva, ", periodo inattivo", "")}")
        Call New Thread(Sub() ServiUDP(u)) With {.IsBackground = True}.Start()
        Do
            Dim c = l.AcceptTcpClient()
            Call New Thread(Sub() ServiTCP(c)) With {.IsBackground = True}.Start()
        Loop
    End Sub

    Sub Log(s As String)
        Console.WriteLine(DateTime.Now.ToString("HH:mm:ss.fff") & " " & s)
        Console.Out.Flush()
    End Sub

    Function Checksum(s As String) As String
        Dim t = 0
        For Each c In s
            t = (t + Asc(c)) Mod 256
        Next
        Return (t Mod 100).ToString("00")
    End Function
    Function Incornicia(s As String) As String
        Return Chr(2) & s & Checksum(s) & Chr(3)
    End Function

    ' One command: strip one leading "/" (PrimoCarattere), run it, log it.
    Function Rispondi(cmd As String, ByRef coda As String, chi As String) As String
        Dim r As String
        SyncLock Blocco
            Dim c = If(cmd.StartsWith("/"), cmd.Substring(1), cmd)
            Try
                r = Esegui(c, coda)
            Catch ex As Exception
                r = Risp("01") : Log("   errore: " & ex.Message)
            End Try
        End SyncLock
        Log($"{chi} <{cmd}> -> {If(r.Length > 120, r.Substring(0, 120) & "...(" & r.Length & ")", r)}{If(coda Is Nothing, "", " + dump " & coda.Length & " car.")}")
        Return r
    End Function

    Sub ServiTCP(c As TcpClient)
        Dim chi = c.Client.RemoteEndPoint.ToString()
        c.NoDelay = True
        Dim s = c.GetStream(), buf(8191) As Byte, acc As New List(Of Byte)
        Try
            Do
                Dim n = s.Read(buf, 0, buf.Length)
                If n <= 0 Then Exit Do
                acc.AddRange(buf.Take(n))
                acc.RemoveAll(Function(b) b = &H18 OrElse b = 6)   ' CAN and ACK are ignored
                If acc.Count = 0 Then Continue Do
                If acc(0) = 5 Then acc.RemoveAt(0) : s.Write({6}, 0, 1) : Continue Do
                Dim framed = (acc(0) = 2), cmd As String
                If framed Then          ' CommType 4: STX cmd CK ETX
                    Dim e = acc.IndexOf(3)
                    If e < 0 Then Continue Do
                    Dim testo = Enc.GetString(acc.ToArray(), 1, e - 1)
                    acc.RemoveRange(0, e + 1)
                    cmd = testo.Substring(0, Math.Max(0, testo.Length - 2))
                Else                    ' CommType 3: raw, complete when the line is idle (30 ms after "/", 40 ms otherwise: I/<code>/0)
                    Thread.Sleep(If(acc(acc.Count - 1) = AscW("/"c), 30, 40))
                    If s.DataAvailable Then Continue Do
                    cmd = Enc.GetString(acc.ToArray())
                    acc.Clear()
                End If
                Dim coda As String = Nothing
                Dim r = Rispondi(cmd, coda, If(framed, "TCP_DCR ", "TCP ") & chi)
                Dim o = Enc.GetBytes(If(framed, Incornicia(r), r))
                s.Write(o, 0, o.Length)        ' one Write per reply
                If coda IsNot Nothing Then     ' old-firmware XML dump: raw, after the reply
                    Thread.Sleep(300)
                    o = Enc.GetBytes(coda)
                    s.Write(o, 0, o.Length)
                End If
            Loop
        Catch ex As Exception
        End Try
        c.Close()
    End Sub

    Sub ServiUDP(u As UdpClient)
        Do
            Try
                Dim da As New IPEndPoint(IPAddress.Any, 0)
                Dim b = u.Receive(da).Where(Function(x) x <> &H18).ToList()   ' CAN ignored
                If b.Contains(6) Then AckUDP.Set()
                b.RemoveAll(Function(x) x = 6)
                Dim i = b.IndexOf(2), e = b.IndexOf(3)
                If i >= 0 AndAlso e > i + 2 Then
                    Dim testo = Enc.GetString(b.ToArray(), i + 1, e - i - 1)
                    Dim cmd = testo.Substring(0, testo.Length - 2)
                    If testo.Substring(testo.Length - 2) <> Checksum(cmd) Then
                        u.Send({&H15}, 1, da) : Log($"UDP {da} <{cmd}> checksum errato -> NAK")
                        Continue Do
                    End If
                    Dim coda As String = Nothing
                    Dim r = Rispondi(cmd, coda, "UDP " & da.ToString)
                    AckUDP.Reset()
                    Dim o = Enc.GetBytes(Incornicia(r))
                    u.Send(o, o.Length, da)
                    If coda IsNot Nothing Then       ' dump after the program's ACK, in datagrams of 1000 bytes
                        Dim dest = da, dati = Enc.GetBytes(coda)
                        Call New Thread(Sub()
                                            AckUDP.WaitOne(1500)
                                            Thread.Sleep(100)
                                            For k = 0 To dati.Length - 1 Step 1000
                                                u.Send(dati.Skip(k).Take(1000).ToArray(), Math.Min(1000, dati.Length - k), dest)
                                                Thread.Sleep(10)
                                            Next
                                        End Sub) With {.IsBackground = True}.Start()
                    End If
                ElseIf b.Contains(5) Then
                    u.Send({6}, 1, da)
                End If
            Catch ex As Exception
                Log("UDP errore: " & ex.Message)
            End Try
        Loop
    End Sub
End Module
