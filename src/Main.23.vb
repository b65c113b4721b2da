' Writes timestamped diagnostic lines to a daily log file and resets the form's tag fields to
' empty values. ScriviLog builds one line from the current clock, a short command code and a
' message, filters it by verbosity, and appends it to a file in the log folder named after today's
' date, optionally framed by separator lines. InitTAG sets every scalar tag to "" or 0 and every
' tag array to "" over fixed index ranges, so no value set before the call remains afterwards.
' Both methods work only on fields of the Main class that are declared outside this file.
Imports System.Math
Imports System.IO
Imports System.IO.Ports
Imports Microsoft.Win32
Imports Microsoft.VisualBasic
Imports iTextSharp.text
Imports iTextSharp.text.pdf

Partial Public Class Main
    Inherits System.Windows.Forms.Form

#Region "Variabili globali "

#End Region

#Region "Proprietà "

    ''' <summary>
    ''' Appends one log entry. VerboseLevel is compared with LOGverbose, Cmd fills a two-character
    ''' column and Stringa is the text. nRigt chooses the separator lines: 1 writes one before the
    ''' entry, 2 one after, 3 both, and any other value none.
    ''' </summary>
    Private Sub ScriviLog(ByVal VerboseLevel As Integer, ByVal Stringa As String, ByVal Cmd As String, ByVal nRigt As Integer)
        Dim RigaLog As String
        Dim RigaStr As String
        Dim StrCmd As String
        Dim StrRiga As String
        Dim StrEvento As String
        Dim StrNomeFileLog As String
        Dim Separatore As String
        Dim streamwriter1 As StreamWriter

        ' With LOGverbose at 0, only levels of 1 or less pass, so a level 2 entry is dropped. With
        ' any other LOGverbose value, every level is written.
        If (LOGverbose = 0) And (VerboseLevel > 1) Then
            Exit Sub
        End If

        ' Fixed row of equals signs, used for the framing lines that nRigt selects.
        Separatore = "============================================================================================================================================"

        RigaStr = ""

        ' The file name follows "FPID yyyyMMdd.log" with month and day zero-padded to two digits,
        ' so each calendar day gets its own file; a month of 3 becomes "03".
        StrNomeFileLog = "FPID " + System.DateTime.Now.Year.ToString().Trim() & System.DateTime.Now.Month.ToString().Trim().PadLeft(2, "0") & System.DateTime.Now.Day.ToString().Trim().PadLeft(2, "0") + ".log"
        ' The timestamp is "yyyy-MM-dd HH.mm.ss.fff", with dots between the time parts and
        ' milliseconds padded to three digits, so 7 ms becomes "007". Each part reads DateTime.Now
        ' separately.
        StrRiga = System.DateTime.Now.Year.ToString().Trim() & "-" & System.DateTime.Now.Month.ToString().Trim().PadLeft(2, "0") & "-" & System.DateTime.Now.Day.ToString().Trim().PadLeft(2, "0") & " " & _
                          System.DateTime.Now.Hour.ToString().Trim().PadLeft(2, "0") & "." & System.DateTime.Now.Minute.ToString().Trim().PadLeft(2, "0") & "." & System.DateTime.Now.Second.ToString().Trim().PadLeft(2, "0") & "." & System.DateTime.Now.Millisecond.ToString().Trim().PadLeft(3, "0")

        ' PadRight only lengthens. "X" becomes "X " so the columns align, while a code of three or
        ' more characters keeps its full length and shifts the rest of the line.
        StrCmd = Cmd.PadRight(2)
        ' The message is padded to 150 characters with trailing spaces; longer text is written
        ' whole, not cut.
        StrEvento = Stringa.PadRight(150)

        ' Nothing separates the timestamp from the command, so a code "X" gives "...123X  -
        ' message".
        RigaLog = StrRiga & StrCmd & " - " & StrEvento

        ' Any exception is caught and discarded, such as a missing folder or a file locked by
        ' another process. The caller continues and the entry is lost.
        Try
            ' With append mode True, the file is created when missing and otherwise written at its
            ' end. The path joins CartellaLOG and the name with a backslash.
            streamwriter1 = New StreamWriter(CartellaLOG & "\" & StrNomeFileLog, True)
            Using streamwriter1
                ' The separator line puts Space(2) where the command goes, so its " - " lines up
                ' with the entry line's.
                If (nRigt = 1) Or (nRigt = 3) Then
                    RigaStr = StrRiga & Space(2) & " - " & Separatore
                    streamwriter1.WriteLine(RigaStr)
                End If

                streamwriter1.WriteLine(RigaLog)

                ' With nRigt 3, both this separator and the earlier one are written, framing the
                ' entry.
                If (nRigt = 2) Or (nRigt = 3) Then
                    RigaStr = StrRiga & Space(2) & " - " & Separatore
                    streamwriter1.WriteLine(RigaStr)
                End If
                streamwriter1.Close()
            End Using
        Catch ex As System.Exception
        End Try
    End Sub
#End Region


    ''' <summary>
    ''' Returns all tag fields to their empty state: strings to "" and numeric fields to 0. Each
    ''' loop bound sets the smallest size its arrays need, because a smaller array would raise
    ''' IndexOutOfRangeException here.
    ''' </summary>
    Private Sub InitTAG()
        Dim ii As Integer = 0

        TAG_esito = ""
        TAG_reply = ""
        TAG_devicestatus = ""
        TAG_fiscalstatus = ""
        ' Ten slots, indexes 0 to 9, are cleared in each of the aTAG_Ecc arrays.
        For ii = 0 To 9
            aTAG_Ecc(ii) = 0
            aTAG_Eccnumriga(ii) = 0
            aTAG_Ecccom(ii) = ""
            aTAG_Eccreply(ii) = ""
            aTAG_Eccdevstatus(ii) = ""
            aTAG_Eccfiscalstatus(ii) = ""
            aTAG_Eccdescerr(ii) = ""
            aTAG_Eccazione(ii) = ""
        Next
        ' Set back to 0 together with the ten slots cleared above.
        TAG_Ecc_pnt = 0

        TAG_CMD_t = 0
        TAG_CMD_t_data = ""
        TAG_CMD_t_ora = ""

        ' aTAG_CMD_0_iva and aTAG_CMD_9_acciva share five slots (0 to 4), while aTAG_CMD_9_acciv
        ' below has seven (0 to 6).
        For ii = 0 To 4
            aTAG_CMD_0_iva(ii) = ""
            aTAG_CMD_9_acciva(ii) = ""
        Next
        For ii = 0 To 6
            aTAG_CMD_9_acciv(ii) = ""
        Next
        TAG_CMD_0 = 0
        TAG_CMD_0_totivagiorno = ""
        TAG_CMD_0_numscontrino = ""
        TAG_CMD_0_numscontrinoNF = ""
        TAG_CMD_0_totalevuoti = ""
        TAG_CMD_0_totalerimborsati = ""
        TAG_CMD_0_totaleannullati = ""
        TAG_CMD_0_totalescofiscali = ""
        TAG_CMD_0_totalefatture = ""
        TAG_CMD_0_totalenotecredito = ""
        TAG_CMD_0_numfatture = ""
        TAG_CMD_0_numnotecredito = ""
        TAG_CMD_0_totdocannullo = ""
        TAG_CMD_0_numdocannullo = ""

        TAG_CMD_9 = 0
        TAG_CMD_9_numscontrino = ""
        TAG_CMD_9_totaletransazioni = ""
        TAG_CMD_9_totalenotacredito = ""

        TAG_CMD_X = 0
        TAG_CMD_X_tipotransazione = ""
        TAG_CMD_X_ultimonumscontrino = ""
        TAG_CMD_X_ultimonumscontrinoNF = ""
        TAG_CMD_X_ultimonumfattura = ""
        TAG_CMD_X_ultimonumnotacredito = ""
        TAG_CMD_X_suffissofattura = ""
        TAG_CMD_X_numdocumentilotteria = ""
        TAG_CMD_X_statoXMLlotteria = ""

        TAG_CMD_i = 0
        TAG_CMD_i_zdata = ""
        TAG_CMD_i_zora = ""
        TAG_CMD_i_znumero = ""
        TAG_CMD_i_ztotalescontrini = ""
        TAG_CMD_i_zgrantotale = ""
        TAG_CMD_i_ztotalefattura = ""
        TAG_CMD_i_ztotalenotacredito = ""

        TAG_CMD_a = 0
        TAG_CMD_a_ECRmatricola = ""
        TAG_CMD_a_ECRnumero = ""
        TAG_CMD_a_ECRcodicemodello = ""
        TAG_CMD_a_ECRcodiceversione = ""

        TAG_CMD_v = 0
        TAG_CMD_v_ECRversioneFW = ""
        TAG_CMD_v_ECRversioneprotocollo = ""
        TAG_CMD_v_ECRmassimochiavi = ""
        TAG_CMD_v_ECRmassimoplu = ""
        TAG_CMD_v_ECRmassimoreparti = ""
        TAG_CMD_v_ECRmassimopagamenti = ""
        TAG_CMD_v_ECRmassimoclienti = ""
        TAG_CMD_v_ECRmassimodiscmarkup = ""
        TAG_CMD_v_ECRmassimoheaderline = ""
        TAG_CMD_v_ECRmassimocategorie = ""
        TAG_CMD_v_ECRmassimocolonne = ""
        TAG_CMD_v_ECRVersioneFWfiscale = ""

        TAG_CMD_d = 0
        TAG_CMD_d_DPTnumero = ""
        TAG_CMD_d_DPTdescrizione = ""
        TAG_CMD_d_DPTaliquotaiva = ""
        TAG_CMD_d_DPTflagsetting = ""
        TAG_CMD_d_DPTprezzo = ""
        TAG_CMD_d_DPTmaxprezzo = ""
        TAG_CMD_d_DPTqtavendutacorrente = ""
        TAG_CMD_d_DPTtotalevendite = ""
        TAG_CMD_d_DPTqtavendutaaccumulata = ""
        TAG_CMD_d_DPTtotalevenditeaccumulato = ""
        TAG_CMD_d_DPTcategoria = ""
        TAG_CMD_d_DPTsecondoprezzo = ""
        TAG_CMD_d_DPTnaturaesenzione = ""

        TAG_CMD_2PUNTI = 0
        TAG_CMD_2PUNTI_DPTnumero = ""
        TAG_CMD_2PUNTI_DPTdescrizione = ""
        TAG_CMD_2PUNTI_DPTaliquotaiva = ""
        TAG_CMD_2PUNTI_DPTcategoria = ""
        TAG_CMD_2PUNTI_DPTprezzo = ""
        TAG_CMD_2PUNTI_DPTmaxprezzo = ""
        TAG_CMD_2PUNTI_DPTsecondoprezzo = ""
        TAG_CMD_2PUNTI_DPTflagsetting = ""
        TAG_CMD_2PUNTI_DPTqtavendutacorrente = ""
        TAG_CMD_2PUNTI_DPTtotalevendite = ""
        TAG_CMD_2PUNTI_DPTqtavendutaaccumulata = ""
        TAG_CMD_2PUNTI_DPTtotalevenditeaccumulato = ""
        TAG_CMD_2PUNTI_DPTnaturaesenzione = ""

        TAG_CMD_virgola = 0
        TAG_CMD_virgola_ECRstato = ""
        TAG_CMD_virgola_ECRdataRT = ""

        TAG_CMD_GRAFFA = 0
        TAG_CMD_GRAFFA_numero = ""
        TAG_CMD_GRAFFA_descrizione = ""
        TAG_CMD_GRAFFA_descrizionebreve = ""
        TAG_CMD_GRAFFA_commento = ""
        TAG_CMD_GRAFFA_codicediscountmarkup = ""
        TAG_CMD_GRAFFA_stato_tipo = ""
        TAG_CMD_GRAFFA_commentoattivo = ""
        TAG_CMD_GRAFFA_flags = ""
        TAG_CMD_GRAFFA_totalepagamento = ""
        'TAG_CMD_z2
        TAG_CMD_z2 = 0
        TAG_CMD_z2_numeroEJ = ""
        TAG_CMD_z2_numeroscontrino = ""
        TAG_CMD_z2_numerofattura = ""
        TAG_CMD_z2_numeronotacredito = ""

        TAG_CMD_z3 = 0
        TAG_CMD_z3_numeroazzeramento = ""
        TAG_CMD_z3_dataazzeramento = ""
        TAG_CMD_z3_statoazzeramento = ""
        TAG_CMD_z3_datatrasmissione = ""
        TAG_CMD_z3_IDtrasmissione = ""

        TAG_CMD_0_1 = 0
        TAG_CMD_0_1_nextZ = ""
        ' The ranges differ within this group: the four amount arrays have five slots and the
        ' three total arrays have six.
        For ii = 0 To 4
            aTAG_CMD_0_1_NetAmount(ii) = ""
            aTAG_CMD_0_1_VatAmount(ii) = ""
            aTAG_CMD_0_1_NetAmountRM(ii) = ""
            aTAG_CMD_0_1_NetAmountANN(ii) = ""
        Next
        For ii = 0 To 5
            aTAG_CMD_0_1_TotalSales(ii) = ""
            aTAG_CMD_0_1_TotalRM(ii) = ""
            aTAG_CMD_0_1_TotalANN(ii) = ""
        Next

        TAG_CMD_0_2 = 0
        TAG_CMD_0_2_Z = ""
        ' Twelve slots, 0 to 11, are cleared in each of these ten arrays.
        For ii = 0 To 11
            aTAG_CMD_0_2_tipo(ii) = ""
            aTAG_CMD_0_2_ammontare(ii) = ""
            aTAG_CMD_0_2_beniinsospeso(ii) = ""
            aTAG_CMD_0_2_importoparziale(ii) = ""
            aTAG_CMD_0_2_nonriscossoDCRaSSN(ii) = ""
            aTAG_CMD_0_2_nonriscossofatture(ii) = ""
            aTAG_CMD_0_2_nonriscossoomaggi(ii) = ""
            aTAG_CMD_0_2_nonriscossoservizi(ii) = ""
            aTAG_CMD_0_2_totaleammontareannulli(ii) = ""
            aTAG_CMD_0_2_totaleammontareresi(ii) = ""
        Next
        For ii = 0 To 4
            aTAG_CMD_0_2_imposta(ii) = ""
        Next
        ' 132 slots, indexes 0 to 131.
        For ii = 0 To 131
            aTAG_CMD_0_2_dati_Iva(ii) = ""
        Next

        TAG_CMD_0_3 = 0
        For ii = 0 To 4
            aTAG_CMD_0_3_totaleivatoiva(ii) = ""
            aTAG_CMD_0_3_totalenromaggiiva(ii) = ""
        Next
        For ii = 0 To 5
            aTAG_CMD_0_3_totalenatura(ii) = ""
            aTAG_CMD_0_3_totalenromagginatura(ii) = ""
        Next
        For ii = 0 To 11
            aTAG_CMD_0_3_totaleiva(ii) = ""
            aTAG_CMD_0_3_totalenromaggi(ii) = ""
        Next

        ' The twelve code and description pairs and the other code fields of this group are
        ' blanked one by one rather than in a loop.
        TAG_CMD_ateco = 0
        TAG_CMD_ateco_Codice1 = ""
        TAG_CMD_ateco_Descrizione1 = ""
        TAG_CMD_ateco_Codice2 = ""
        TAG_CMD_ateco_Descrizione2 = ""
        TAG_CMD_ateco_Codice3 = ""
        TAG_CMD_ateco_Descrizione3 = ""
        TAG_CMD_ateco_Codice4 = ""
        TAG_CMD_ateco_Descrizione4 = ""
        TAG_CMD_ateco_Codice5 = ""
        TAG_CMD_ateco_Descrizione5 = ""
        TAG_CMD_ateco_CodiceAteco_VAT_A = ""
        TAG_CMD_ateco_CodiceAteco_VAT_B = ""
        TAG_CMD_ateco_CodiceAteco_VAT_C = ""
        TAG_CMD_ateco_CodiceAteco_VAT_D = ""
        TAG_CMD_ateco_CodiceAteco_VAT_E = ""
        TAG_CMD_ateco_Codice6 = ""
        TAG_CMD_ateco_Descrizione6 = ""
        TAG_CMD_ateco_Codice7 = ""
        TAG_CMD_ateco_Descrizione7 = ""
        TAG_CMD_ateco_Codice8 = ""
        TAG_CMD_ateco_Descrizione8 = ""
        TAG_CMD_ateco_Codice9 = ""
        TAG_CMD_ateco_Descrizione9 = ""
        TAG_CMD_ateco_Codice10 = ""
        TAG_CMD_ateco_Descrizione10 = ""
        TAG_CMD_ateco_Codice11 = ""
        TAG_CMD_ateco_Descrizione11 = ""
        TAG_CMD_ateco_Codice12 = ""
        TAG_CMD_ateco_Descrizione12 = ""
        TAG_CMD_ateco_CodiceAteco_N1 = ""
        TAG_CMD_ateco_CodiceAteco_N2 = ""
        TAG_CMD_ateco_CodiceAteco_N3 = ""
        TAG_CMD_ateco_CodiceAteco_N4 = ""
        TAG_CMD_ateco_CodiceAteco_N5 = ""
        TAG_CMD_ateco_CodiceAteco_N6 = ""
        TAG_CMD_ateco_CodiceAteco_Ventilazione = ""

        TAG_CMD_e = 0
        TAG_CMD_e_VAT_A = ""
        TAG_CMD_e_VAT_B = ""
        TAG_CMD_e_VAT_C = ""
        TAG_CMD_e_VAT_D = ""
        TAG_CMD_e_VAT_E = ""

        ' Twelve slots per array, followed by the scalar totals of the same group.
        TAG_CMD_0_4 = 0
        For ii = 0 To 11
            aTAG_CMD_0_4_totaleivato(ii) = ""
            aTAG_CMD_0_4_totaleivaservizi(ii) = ""
        Next
        TAG_CMD_0_4_CodiceLotteria = ""
        TAG_CMD_0_4_CodiceElettronico = ""
        TAG_CMD_0_4_totalecontanti = ""
        TAG_CMD_0_4_totaleelettronico = ""
        TAG_CMD_0_4_totalenonriscosso = ""
        TAG_CMD_0_4_totalescontoapagare = ""
        TAG_CMD_0_4_totaleticket = ""
    End Sub

End Class
