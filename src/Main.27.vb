' Checks whether the printer is in its inactive period and, if it is, closes that period before
' the regular command sequence is sent over the transport chosen by CommType. Newer firmware
' (ModelloNewFW) is queried with '?/' and judged by a hex byte in the reply, while older firmware
' is queried with 't/' and judged by the reply's first two characters. When the printer is
' inactive, ',/11/' is sent and must be answered "00", and then '?/' is polled until the printer
' reports "00" or the retries run out. Each path, including every failure, jumps to Esci2, so the
' matching InviaComandi routine still runs. Each send leaves its reply in RitornaCom, which the
' checks then read.
Imports System.Net.Sockets
Imports System.ServiceProcess
Imports System.Security.Cryptography
Imports System.Threading
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports iTextSharp.text.html
Imports System.Data.OleDb
Imports System.Drawing.Printing
Partial Public Class Main
    Inherits System.Windows.Forms.Form

#Region "Gestione Rotture Carta"

    ''' <summary>
    ''' Uses GoTo Esci2 as its single exit, so no early return skips the final command sequence.
    ''' </summary>
    Private Sub CheckPeriodoInattivo()

        '----------------------------------------------------------------------------------------
        ' CheckPeriodoInattivo : Questo sub serve per verificare tramite comando AT v5 '?/'  
        '                        stato seriale e verificare se stampante risponde con 7P 
        '                        (Bit ‘periodo inattivo’ a 1) 
        '                        Se a 1 allora eseguo invio comando LSTX001 ',/11/' e verifico 
        '                        che ritorni 00/ (modalita') e successivamente ripeto invio 
        '                        comando di richiesta stato '?/' finchè il comando ritorna senza 
        '                        PE.
        '----------------------------------------------------------------------------------------

        Dim funcReturn As Boolean = False
        Dim resultCom As String = ""
        Dim resultBit As String = ""
        Dim ValBit As Integer = 0

        ' Counts status replies that are neither "00" nor "1A"; it is set only once the close
        ' command has been acknowledged.
        Dim MaxRetry As Integer


        If ModelloNewFW = True Then
            ' Invio comando ?
            If CommType = CommTypeEnum.SERIALE Then
                ' If CommType matches none of the four branches, funcReturn stays False and the
                ' check is skipped.
                funcReturn = InviaUnoRS232("?/")
            ElseIf CommType = CommTypeEnum.UDP Then
                funcReturn = InviaUnoUDP("?/")
            ElseIf CommType = CommTypeEnum.TCP Then
                funcReturn = InviaUnoTCP("?/")
            ElseIf CommType = CommTypeEnum.TCP_DCR Then
                funcReturn = InviaUnoTCP_DCR("?/")
            End If
            '
            If funcReturn = False Then
                GoTo Esci2
            End If
            '
            resultBit = RitornaCom.Substring(6, 2)
            ' Reads reply characters 6 and 7 as a hex byte, so "0C" becomes 12; the reply must
            ' hold at least eight characters.
            ValBit = Convert.ToInt32(resultBit, 16)

            ' These four subtractions clear bits 7 to 4 and keep only the low nibble, so the test
            ' below sees bit 3 alone; for example "CA" = 202 becomes 74, then 10, and 10 >= 8
            ' means inactive.
            If ValBit >= 128 Then
                ' non mi interessa
                ValBit = ValBit - 128
            End If

            If ValBit >= 64 Then
                ' non mi interessa
                ValBit = ValBit - 64
            End If

            If ValBit >= 32 Then
                ' non mi interessa
                ValBit = ValBit - 32
            End If

            If ValBit >= 16 Then
                ' non mi interessa
                ValBit = ValBit - 16
            End If

            ' A value below 8 means bit 3 is clear, so the printer is not in the inactive period.
            If ValBit < 8 Then
                ' OK
                ' non sono in periodo INATTIVO
                GoTo Esci2
            End If
        Else
            ' Invio comando t
            If CommType = CommTypeEnum.SERIALE Then
                funcReturn = InviaUnoRS232("t/")
            ElseIf CommType = CommTypeEnum.UDP Then
                funcReturn = InviaUnoUDP("t/")
            ElseIf CommType = CommTypeEnum.TCP_DCR Then
                funcReturn = InviaUnoTCP_DCR("t/")
            Else
                ' Here every CommType other than serial, UDP and TCP_DCR falls through to TCP,
                ' unlike the other dispatch blocks.
                funcReturn = InviaUnoTCP("t/")
            End If
            '
            If funcReturn = False Then
                GoTo Esci2
            End If
            '
            resultCom = RitornaCom.Substring(0, 2)

            ' Only the codes "78" and "70" count as the inactive state on older firmware.
            If resultCom <> "78" And resultCom <> "70" Then
                ' OK
                ' non sono in periodo INATTIVO
                GoTo Esci2
            End If
        End If

        ' E' in periodo INATTIVO
        ' Invio comando ',/11/'
        If OrCompattoVerboso > 0 Then
            ScriviLog(1, "     Invio Comando ',/11/' per chiusura PERIODO INATTIVO", "", 0)
        End If

        If CommType = CommTypeEnum.SERIALE Then
            funcReturn = InviaUnoRS232(",/11/")
        ElseIf CommType = CommTypeEnum.UDP Then
            funcReturn = InviaUnoUDP(",/11/")
        ElseIf CommType = CommTypeEnum.TCP Then
            funcReturn = InviaUnoTCP(",/11/")
        ElseIf CommType = CommTypeEnum.TCP_DCR Then
            funcReturn = InviaUnoTCP_DCR(",/11/")
        End If

        If funcReturn = False Then
            If OrCompattoVerboso > 0 Then
                ScriviLog(1, "     Errore in invio Comando ',/11/' per chiusura PERIODO INATTIVO (Ret = False)", "", 0)
            End If
            GoTo Esci2
        End If

        resultCom = RitornaCom.Substring(0, 2)

        ' The close command is accepted only with "00"; any other code skips the wait loop.
        If resultCom <> "00" Then
            If OrCompattoVerboso > 0 Then
                ScriviLog(1, "     Errore in invio Comando ',/11/' per chiusura PERIODO INATTIVO (Reply = " & resultCom & ")", "", 0)
            End If
            GoTo Esci2
        End If
        '
        MaxRetry = 100
        Do
            ' Reset on each pass so that an unmatched CommType ends the loop through the failure
            ' branch rather than reusing the last result.
            funcReturn = False
            If CommType = CommTypeEnum.SERIALE Then
                funcReturn = InviaUnoRS232("?/")
            ElseIf CommType = CommTypeEnum.UDP Then
                funcReturn = InviaUnoUDP("?/")
            ElseIf CommType = CommTypeEnum.TCP Then
                funcReturn = InviaUnoTCP("?/")
            ElseIf CommType = CommTypeEnum.TCP_DCR Then
                funcReturn = InviaUnoTCP_DCR("?/")
            End If
            '
            If funcReturn = False Then
                If OrCompattoVerboso > 0 Then
                    ScriviLog(1, "     Errore in invio Comando '?/' per attesa TX dopo chiusura PERIODO INATTIVO (Ret = False)", "", 0)
                End If
                GoTo Esci2
            End If
            '
            resultCom = RitornaCom.Substring(0, 2)
            If resultCom = "00" Then
                If OrCompattoVerboso > 0 Then
                    ScriviLog(1, "     Stampante disponibile dopo invio Comando '?/' per attesa TX dopo chiusura PERIODO INATTIVO", "", 0)
                End If
                GoTo Esci2
            ElseIf resultCom = "1A" Then
                ' Attendo
                MaxRetry = 100
                ' "1A" refills the retry budget, so the loop keeps waiting for as long as the
                ' printer keeps answering "1A".
                Thread.Sleep(500)
            Else
                ' Giro ancora ...
                If MaxRetry <= 0 Then
                    ' Starting from 100, the 101st consecutive other reply reaches this exit,
                    ' after roughly five seconds of 50 ms sleeps.
                    Exit Do
                End If
                MaxRetry = MaxRetry - 1
                Thread.Sleep(50)
            End If
        Loop
        ' Reached only through Exit Do, and logs the last reply code received.
        If OrCompattoVerboso > 0 Then
            ScriviLog(1, "     Errore in invio Comando '?/' per attesa TX dopo chiusura PERIODO INATTIVO (Reply = " & resultCom & ")", "", 0)
        End If
' Both success and error paths arrive here, so the command sequence is sent either way.
Esci2:

        ' Connessione con incremento ProgrN$
        If CommType = CommTypeEnum.SERIALE Then
            InviaComandiRS232()
        ElseIf CommType = CommTypeEnum.UDP Then
            InviaComandiUDP()
        ElseIf CommType = CommTypeEnum.TCP Then
            InviaComandiTCP()
        ElseIf CommType = CommTypeEnum.TCP_DCR Then
            InviaComandiTCP_DCR()
        End If
    End Sub

#End Region


End Class
