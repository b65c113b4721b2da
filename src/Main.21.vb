' Parses the replies of a fiscal register into the form's shared TAG_CMD_* fields and arrays.
' ScriviInTAG receives a selector nsel that says which reply layout cRispo holds. The clock reply
' is cut by character position; every other reply is split on "/" and its fields are copied by
' fixed position. A branch that accepts its reply sets a TAG_CMD_* flag to 1, and selectors 15 and
' 16 share TAG_CMD_0_2. Some layouts depend on ModelloNewFW, which has to be set before the call,
' and every exception is swallowed, so a short reply can leave new and old values mixed.
Partial Public Class Main
    Inherits System.Windows.Forms.Form



#Region "Form & Threads"

    ''' <summary>
    ''' Selectors 1 to 20 each pick one layout, and any other value changes nothing. The method
    ''' returns nothing: results are seen only through the shared fields and their flags. No flag is
    ''' ever set back to 0 here, so telling a fresh reply from an old one depends on the flag being
    ''' cleared elsewhere before the call. Because parsing splits on "/", a "/" inside a text field
    ''' such as a description splits that field and shifts every later position by one.
    ''' </summary>
    Private Sub ScriviInTAG(ByVal nsel As Integer, ByVal cRispo As String)

        ' Each Split below replaces this array with a new one sized to the reply. Checks such as
        ' arispa.Length > 17 therefore count the fields that actually arrived, not the 41 slots
        ' declared here.
        Dim arispa(40) As String
        ' Used only by selector 15. Its 133 slots (0 to 132) match the new-firmware layout: the Z
        ' value plus 132 VAT values.
        Dim a2con(132) As String
        Dim ind As Integer
        ' Start position of the amount block in selector 16: 2 by default, or 3 when a tax field
        ' is present.
        Dim ijk As Integer

        ' A reply with fewer fields than a branch reads throws IndexOutOfRangeException, and the
        ' empty Catch absorbs it. Fields assigned before the failing index keep their new values,
        ' later ones keep their previous values, and the flag stays unset unless the branch raised
        ' it earlier.
        Try
            'trova i tag 
            For ind = 0 To 39
                arispa(ind) = ""
            Next

            ' Clock reply: no split is done; the date and the time are taken from fixed character
            ' positions.
            If nsel = 1 Then ' clock
                ' Replies shorter than 13 characters are ignored completely: the date, the time
                ' and TAG_CMD_t keep whatever they held before.
                If cRispo.Length >= 13 Then
                    TAG_CMD_t_data = cRispo.Substring(0, 6)
                    ' Characters 0–5 become the date and 7–12 the time. Character 6 is skipped as
                    ' a separator, so a 13-character reply is used in full.
                    TAG_CMD_t_ora = cRispo.Substring(7, 6)
                    TAG_CMD_t = 1
                End If
            ElseIf nsel = 2 Then
                ' Layout of 39 fields (0–38). Field 0 is nextZ, then five groups of four, then six
                ' groups of three totals.
                arispa = cRispo.Split("/"c)
                TAG_CMD_0_1_nextZ = arispa(0).Trim
                ' Group k (0–4) takes net, VAT, RM and ANN from positions 4k+1 to 4k+4. For
                ' example, group 4 reads 17–20.
                aTAG_CMD_0_1_NetAmount(0) = arispa(1).Trim
                aTAG_CMD_0_1_VatAmount(0) = arispa(2).Trim
                aTAG_CMD_0_1_NetAmountRM(0) = arispa(3).Trim
                aTAG_CMD_0_1_NetAmountANN(0) = arispa(4).Trim
                aTAG_CMD_0_1_NetAmount(1) = arispa(5).Trim
                aTAG_CMD_0_1_VatAmount(1) = arispa(6).Trim
                aTAG_CMD_0_1_NetAmountRM(1) = arispa(7).Trim
                aTAG_CMD_0_1_NetAmountANN(1) = arispa(8).Trim
                aTAG_CMD_0_1_NetAmount(2) = arispa(9).Trim
                aTAG_CMD_0_1_VatAmount(2) = arispa(10).Trim
                aTAG_CMD_0_1_NetAmountRM(2) = arispa(11).Trim
                aTAG_CMD_0_1_NetAmountANN(2) = arispa(12).Trim
                aTAG_CMD_0_1_NetAmount(3) = arispa(13).Trim
                aTAG_CMD_0_1_VatAmount(3) = arispa(14).Trim
                aTAG_CMD_0_1_NetAmountRM(3) = arispa(15).Trim
                aTAG_CMD_0_1_NetAmountANN(3) = arispa(16).Trim
                aTAG_CMD_0_1_NetAmount(4) = arispa(17).Trim
                aTAG_CMD_0_1_VatAmount(4) = arispa(18).Trim
                aTAG_CMD_0_1_NetAmountRM(4) = arispa(19).Trim
                aTAG_CMD_0_1_NetAmountANN(4) = arispa(20).Trim
                ' Total group k (0–5) reads sales, RM and ANN from positions 21+3k to 23+3k. Group
                ' 5 reads 36–38, so a complete reply needs 39 fields.
                aTAG_CMD_0_1_TotalSales(0) = arispa(21).Trim
                aTAG_CMD_0_1_TotalRM(0) = arispa(22).Trim
                aTAG_CMD_0_1_TotalANN(0) = arispa(23).Trim
                aTAG_CMD_0_1_TotalSales(1) = arispa(24).Trim
                aTAG_CMD_0_1_TotalRM(1) = arispa(25).Trim
                aTAG_CMD_0_1_TotalANN(1) = arispa(26).Trim
                aTAG_CMD_0_1_TotalSales(2) = arispa(27).Trim
                aTAG_CMD_0_1_TotalRM(2) = arispa(28).Trim
                aTAG_CMD_0_1_TotalANN(2) = arispa(29).Trim
                aTAG_CMD_0_1_TotalSales(3) = arispa(30).Trim
                aTAG_CMD_0_1_TotalRM(3) = arispa(31).Trim
                aTAG_CMD_0_1_TotalANN(3) = arispa(32).Trim
                aTAG_CMD_0_1_TotalSales(4) = arispa(33).Trim
                aTAG_CMD_0_1_TotalRM(4) = arispa(34).Trim
                aTAG_CMD_0_1_TotalANN(4) = arispa(35).Trim
                aTAG_CMD_0_1_TotalSales(5) = arispa(36).Trim
                aTAG_CMD_0_1_TotalRM(5) = arispa(37).Trim
                aTAG_CMD_0_1_TotalANN(5) = arispa(38).Trim
                ' Reached only after all 39 reads succeed, so the flag means the whole reply was
                ' stored.
                TAG_CMD_0_1 = 1
            ElseIf nsel = 3 Then
                ' Fields 0–15 are required. The first five hold the per-VAT values, and the rest
                ' are counters and totals for the day.
                arispa = cRispo.Split("/"c)
                aTAG_CMD_0_iva(0) = arispa(0).Trim
                aTAG_CMD_0_iva(1) = arispa(1).Trim
                aTAG_CMD_0_iva(2) = arispa(2).Trim
                aTAG_CMD_0_iva(3) = arispa(3).Trim
                aTAG_CMD_0_iva(4) = arispa(4).Trim
                TAG_CMD_0_totivagiorno = arispa(5).Trim
                TAG_CMD_0_numscontrino = arispa(6).Trim
                TAG_CMD_0_numscontrinoNF = arispa(7).Trim
                TAG_CMD_0_totalevuoti = arispa(8).Trim
                TAG_CMD_0_totalerimborsati = arispa(9).Trim
                TAG_CMD_0_totaleannullati = arispa(10).Trim
                TAG_CMD_0_totalescofiscali = arispa(11).Trim
                TAG_CMD_0_totalefatture = arispa(12).Trim
                TAG_CMD_0_totalenotecredito = arispa(13).Trim
                TAG_CMD_0_numfatture = arispa(14).Trim
                TAG_CMD_0_numnotecredito = arispa(15).Trim
                ' Length > 17 means at least 18 fields. A reply of exactly 17 fields ignores field
                ' 16, and both cancelled-document values keep their earlier contents.
                If arispa.Length > 17 Then
                    TAG_CMD_0_totdocannullo = arispa(16).Trim
                    TAG_CMD_0_numdocannullo = arispa(17).Trim
                End If
                TAG_CMD_0 = 1

            ElseIf nsel = 4 Then
                ' Base layout of 8 fields: five accumulated VAT values, then three totals.
                arispa = cRispo.Split("/"c)
                aTAG_CMD_9_acciva(0) = arispa(0).Trim
                aTAG_CMD_9_acciva(1) = arispa(1).Trim
                aTAG_CMD_9_acciva(2) = arispa(2).Trim
                aTAG_CMD_9_acciva(3) = arispa(3).Trim
                aTAG_CMD_9_acciva(4) = arispa(4).Trim
                TAG_CMD_9_numscontrino = arispa(5).Trim
                TAG_CMD_9_totaletransazioni = arispa(6).Trim
                TAG_CMD_9_totalenotacredito = arispa(7).Trim
                ' With ModelloNewFW, seven more values are read from positions 8–14, so the reply
                ' must then have 15 fields. Otherwise the read throws and TAG_CMD_9 is not set.
                If ModelloNewFW = True Then
                    aTAG_CMD_9_acciv(0) = arispa(8).Trim
                    aTAG_CMD_9_acciv(1) = arispa(9).Trim
                    aTAG_CMD_9_acciv(2) = arispa(10).Trim
                    aTAG_CMD_9_acciv(3) = arispa(11).Trim
                    aTAG_CMD_9_acciv(4) = arispa(12).Trim
                    aTAG_CMD_9_acciv(5) = arispa(13).Trim
                    aTAG_CMD_9_acciv(6) = arispa(14).Trim
                End If
                TAG_CMD_9 = 1

            ElseIf nsel = 5 Then
                ' Fields 0–5 are required. Fields 6 and 7 arrive only from some models.
                arispa = cRispo.Split("/"c)
                TAG_CMD_X_tipotransazione = arispa(0).Trim
                TAG_CMD_X_ultimonumscontrino = arispa(1).Trim
                TAG_CMD_X_ultimonumscontrinoNF = arispa(2).Trim
                TAG_CMD_X_ultimonumfattura = arispa(3).Trim
                TAG_CMD_X_ultimonumnotacredito = arispa(4).Trim
                TAG_CMD_X_suffissofattura = arispa(5).Trim

                ' Both optional values are cleared first. A reply without them therefore leaves
                ' them empty and does not carry over values from a previous reply.
                TAG_CMD_X_numdocumentilotteria = ""
                TAG_CMD_X_statoXMLlotteria = ""
                ''successivi 2 per new modello
                If arispa.Length > 6 AndAlso arispa(6).Trim.Length > 0 Then
                    TAG_CMD_X_numdocumentilotteria = arispa(6).Trim
                End If
                ' AndAlso checks the length before indexing, so a missing field is skipped instead
                ' of throwing. A field that is present but blank after Trim also leaves the value
                ' empty.
                If arispa.Length > 7 AndAlso arispa(7).Trim.Length > 0 Then
                    TAG_CMD_X_statoXMLlotteria = arispa(7).Trim
                End If

                TAG_CMD_X = 1

            ElseIf nsel = 6 Then
                arispa = cRispo.Split("/"c)
                ' Seven required fields (0–6) describe the last Z closure.
                TAG_CMD_i_zdata = arispa(0).Trim
                TAG_CMD_i_zora = arispa(1).Trim
                TAG_CMD_i_znumero = arispa(2).Trim
                TAG_CMD_i_ztotalescontrini = arispa(3).Trim
                TAG_CMD_i_zgrantotale = arispa(4).Trim
                TAG_CMD_i_ztotalefattura = arispa(5).Trim
                TAG_CMD_i_ztotalenotacredito = arispa(6).Trim
                TAG_CMD_i = 1
            ElseIf nsel = 7 Then
                arispa = cRispo.Split("/"c)
                ' Two required fields: register state and RT date.
                TAG_CMD_virgola_ECRstato = arispa(0).Trim
                TAG_CMD_virgola_ECRdataRT = arispa(1).Trim
                TAG_CMD_virgola = 1
            ElseIf nsel = 8 Then
                arispa = cRispo.Split("/"c)
                ' Reads positions 0, 1, 2 and 4 but never position 3, so the reply needs at least
                ' 5 fields even though only four are stored.
                TAG_CMD_a_ECRmatricola = arispa(0).Trim
                TAG_CMD_a_ECRnumero = arispa(1).Trim
                TAG_CMD_a_ECRcodicemodello = arispa(2).Trim
                ''cosa sarebbe su singer il codice 3 scritto?????
                TAG_CMD_a_ECRcodiceversione = arispa(4).Trim
                TAG_CMD_a = 1
            ElseIf nsel = 9 Then
                arispa = cRispo.Split("/"c)
                ' Reads positions 0–8, 10, 11 and 13, skipping 9 and 12. A reply therefore needs
                ' at least 14 fields before TAG_CMD_v is set.
                TAG_CMD_v_ECRversioneFW = arispa(0).Trim

                TAG_CMD_v_ECRversioneprotocollo = arispa(1).Trim ''non mi dice nemmeno cosa sia questo valore ???
                TAG_CMD_v_ECRmassimochiavi = arispa(2).Trim
                TAG_CMD_v_ECRmassimoplu = arispa(3).Trim
                TAG_CMD_v_ECRmassimoreparti = arispa(4).Trim
                TAG_CMD_v_ECRmassimopagamenti = arispa(5).Trim
                TAG_CMD_v_ECRmassimoclienti = arispa(6).Trim
                TAG_CMD_v_ECRmassimodiscmarkup = arispa(7).Trim
                TAG_CMD_v_ECRmassimoheaderline = arispa(8).Trim ''mi dice line invece che riga come faccio???
                TAG_CMD_v_ECRmassimocategorie = arispa(10).Trim
                TAG_CMD_v_ECRmassimocolonne = arispa(11).Trim ''3 colonne???
                TAG_CMD_v_ECRVersioneFWfiscale = arispa(13).Trim
                TAG_CMD_v = 1
            ElseIf nsel = 10 Then
                arispa = cRispo.Split("/"c)
                ' Department reply. Flags are at position 2, price at 3, category at 9 and second
                ' price at 10. Selector 11 carries the same values in a different order, so the
                ' two must not be swapped.
                TAG_CMD_d_DPTdescrizione = arispa(0).Trim
                TAG_CMD_d_DPTaliquotaiva = arispa(1).Trim

                TAG_CMD_d_DPTflagsetting = arispa(2).Trim

                TAG_CMD_d_DPTprezzo = arispa(3).Trim

                TAG_CMD_d_DPTmaxprezzo = arispa(4).Trim
                TAG_CMD_d_DPTqtavendutacorrente = arispa(5).Trim

                TAG_CMD_d_DPTtotalevendite = arispa(6).Trim

                TAG_CMD_d_DPTqtavendutaaccumulata = arispa(7).Trim

                TAG_CMD_d_DPTtotalevenditeaccumulato = arispa(8).Trim

                TAG_CMD_d_DPTcategoria = arispa(9).Trim

                TAG_CMD_d_DPTsecondoprezzo = arispa(10).Trim
                ' The flag is set before field 11 is read. A reply of exactly 11 fields still
                ' counts as received.
                TAG_CMD_d = 1

                ''nuovo tag su natura iva
                TAG_CMD_d_DPTnaturaesenzione = ""
                ' With only 11 fields, arispa(11) throws and the Catch absorbs it. The nature
                ' field stays at the "" assigned just before, and TAG_CMD_d is already 1.
                If arispa(11).Trim.Length > 0 Then '' potrebbe non arrivare
                    TAG_CMD_d_DPTnaturaesenzione = arispa(11).Trim
                End If
            ElseIf nsel = 11 Then
                arispa = cRispo.Split("/"c)

                ' Same department data as selector 10, but category is at position 2, second price
                ' at 5 and flags at 6. Sales counters follow at 7–10.
                TAG_CMD_2PUNTI_DPTdescrizione = arispa(0).Trim
                TAG_CMD_2PUNTI_DPTaliquotaiva = arispa(1).Trim
                TAG_CMD_2PUNTI_DPTcategoria = arispa(2).Trim
                TAG_CMD_2PUNTI_DPTprezzo = arispa(3).Trim
                TAG_CMD_2PUNTI_DPTmaxprezzo = arispa(4).Trim
                TAG_CMD_2PUNTI_DPTsecondoprezzo = arispa(5).Trim
                TAG_CMD_2PUNTI_DPTflagsetting = arispa(6).Trim
                TAG_CMD_2PUNTI_DPTqtavendutacorrente = arispa(7).Trim
                TAG_CMD_2PUNTI_DPTtotalevendite = arispa(8).Trim
                TAG_CMD_2PUNTI_DPTqtavendutaaccumulata = arispa(9).Trim
                TAG_CMD_2PUNTI_DPTtotalevenditeaccumulato = arispa(10).Trim
                TAG_CMD_2PUNTI = 1
                ''nuovo tag su natura iva
                TAG_CMD_2PUNTI_DPTnaturaesenzione = ""
                ' As in selector 10: an 11-field reply throws here after TAG_CMD_2PUNTI was set,
                ' and the nature field stays empty.
                If arispa(11).Trim.Length > 0 Then  '' potrebbe non arrivare
                    TAG_CMD_2PUNTI_DPTnaturaesenzione = arispa(11).Trim
                End If
            ElseIf nsel = 12 Then
                arispa = cRispo.Split("/"c)
                ' Eight required fields (0–7).
                TAG_CMD_GRAFFA_descrizione = arispa(0).Trim
                TAG_CMD_GRAFFA_descrizionebreve = arispa(1).Trim
                TAG_CMD_GRAFFA_commento = arispa(2).Trim
                TAG_CMD_GRAFFA_codicediscountmarkup = arispa(3).Trim
                TAG_CMD_GRAFFA_stato_tipo = arispa(4).Trim
                TAG_CMD_GRAFFA_commentoattivo = arispa(5).Trim
                TAG_CMD_GRAFFA_flags = arispa(6).Trim
                TAG_CMD_GRAFFA_totalepagamento = arispa(7).Trim
                TAG_CMD_GRAFFA = 1
            ElseIf nsel = 13 Then
                arispa = cRispo.Split("/"c)
                ' Four required fields (0–3).
                TAG_CMD_z2_numeroEJ = arispa(0).Trim
                TAG_CMD_z2_numeroscontrino = arispa(1).Trim
                TAG_CMD_z2_numerofattura = arispa(2).Trim
                TAG_CMD_z2_numeronotacredito = arispa(3).Trim
                TAG_CMD_z2 = 1
            ElseIf nsel = 14 Then
                arispa = cRispo.Split("/"c)
                ' Five required fields (0–4).
                TAG_CMD_z3_numeroazzeramento = arispa(0).Trim
                TAG_CMD_z3_dataazzeramento = arispa(1).Trim
                TAG_CMD_z3_statoazzeramento = arispa(2).Trim
                TAG_CMD_z3_datatrasmissione = arispa(3).Trim
                TAG_CMD_z3_IDtrasmissione = arispa(4).Trim
                TAG_CMD_z3 = 1
            ElseIf nsel = 15 Then
                ' Clears all 133 slots before the Split below replaces the array with one sized to
                ' the reply.
                For ind = 0 To 132
                    a2con(ind) = ""
                Next
                ''ora aTAG_CMD_0_2

                a2con = cRispo.Split("/"c)
                ' The flag is raised before any field is read. A reply cut short anywhere below
                ' still leaves TAG_CMD_0_2 at 1 with partly updated arrays.
                TAG_CMD_0_2 = 1
                TAG_CMD_0_2_Z = a2con(0).Trim
                ' Old-firmware layout. Groups 0–4 have 11 fields in the order tipo, imposta,
                ' ammontare and so on, with group k at positions 1+11k to 11+11k. Group 4
                ' therefore reads 45–55.
                If ModelloNewFW = False Then
                    aTAG_CMD_0_2_tipo(0) = a2con(1).Trim
                    aTAG_CMD_0_2_imposta(0) = a2con(2).Trim
                    aTAG_CMD_0_2_ammontare(0) = a2con(3).Trim
                    aTAG_CMD_0_2_importoparziale(0) = a2con(4).Trim
                    aTAG_CMD_0_2_totaleammontareresi(0) = a2con(5).Trim
                    aTAG_CMD_0_2_totaleammontareannulli(0) = a2con(6).Trim
                    aTAG_CMD_0_2_beniinsospeso(0) = a2con(7).Trim
                    aTAG_CMD_0_2_nonriscossoservizi(0) = a2con(8).Trim
                    aTAG_CMD_0_2_nonriscossofatture(0) = a2con(9).Trim
                    aTAG_CMD_0_2_nonriscossoDCRaSSN(0) = a2con(10).Trim
                    aTAG_CMD_0_2_nonriscossoomaggi(0) = a2con(11).Trim
                    aTAG_CMD_0_2_tipo(1) = a2con(12).Trim
                    aTAG_CMD_0_2_imposta(1) = a2con(13).Trim
                    aTAG_CMD_0_2_ammontare(1) = a2con(14).Trim
                    aTAG_CMD_0_2_importoparziale(1) = a2con(15).Trim
                    aTAG_CMD_0_2_totaleammontareresi(1) = a2con(16).Trim
                    aTAG_CMD_0_2_totaleammontareannulli(1) = a2con(17).Trim
                    aTAG_CMD_0_2_beniinsospeso(1) = a2con(18).Trim
                    aTAG_CMD_0_2_nonriscossoservizi(1) = a2con(19).Trim
                    aTAG_CMD_0_2_nonriscossofatture(1) = a2con(20).Trim
                    aTAG_CMD_0_2_nonriscossoDCRaSSN(1) = a2con(21).Trim
                    aTAG_CMD_0_2_nonriscossoomaggi(1) = a2con(22).Trim
                    aTAG_CMD_0_2_tipo(2) = a2con(23).Trim
                    aTAG_CMD_0_2_imposta(2) = a2con(24).Trim
                    aTAG_CMD_0_2_ammontare(2) = a2con(25).Trim
                    aTAG_CMD_0_2_importoparziale(2) = a2con(26).Trim
                    aTAG_CMD_0_2_totaleammontareresi(2) = a2con(27).Trim
                    aTAG_CMD_0_2_totaleammontareannulli(2) = a2con(28).Trim
                    aTAG_CMD_0_2_beniinsospeso(2) = a2con(29).Trim
                    aTAG_CMD_0_2_nonriscossoservizi(2) = a2con(30).Trim
                    aTAG_CMD_0_2_nonriscossofatture(2) = a2con(31).Trim
                    aTAG_CMD_0_2_nonriscossoDCRaSSN(2) = a2con(32).Trim
                    aTAG_CMD_0_2_nonriscossoomaggi(2) = a2con(33).Trim
                    aTAG_CMD_0_2_tipo(3) = a2con(34).Trim
                    aTAG_CMD_0_2_imposta(3) = a2con(35).Trim
                    aTAG_CMD_0_2_ammontare(3) = a2con(36).Trim
                    aTAG_CMD_0_2_importoparziale(3) = a2con(37).Trim
                    aTAG_CMD_0_2_totaleammontareresi(3) = a2con(38).Trim
                    aTAG_CMD_0_2_totaleammontareannulli(3) = a2con(39).Trim
                    aTAG_CMD_0_2_beniinsospeso(3) = a2con(40).Trim
                    aTAG_CMD_0_2_nonriscossoservizi(3) = a2con(41).Trim
                    aTAG_CMD_0_2_nonriscossofatture(3) = a2con(42).Trim
                    aTAG_CMD_0_2_nonriscossoDCRaSSN(3) = a2con(43).Trim
                    aTAG_CMD_0_2_nonriscossoomaggi(3) = a2con(44).Trim
                    aTAG_CMD_0_2_tipo(4) = a2con(45).Trim
                    aTAG_CMD_0_2_imposta(4) = a2con(46).Trim
                    aTAG_CMD_0_2_ammontare(4) = a2con(47).Trim
                    aTAG_CMD_0_2_importoparziale(4) = a2con(48).Trim
                    aTAG_CMD_0_2_totaleammontareresi(4) = a2con(49).Trim
                    aTAG_CMD_0_2_totaleammontareannulli(4) = a2con(50).Trim
                    aTAG_CMD_0_2_beniinsospeso(4) = a2con(51).Trim
                    aTAG_CMD_0_2_nonriscossoservizi(4) = a2con(52).Trim
                    aTAG_CMD_0_2_nonriscossofatture(4) = a2con(53).Trim
                    aTAG_CMD_0_2_nonriscossoDCRaSSN(4) = a2con(54).Trim
                    aTAG_CMD_0_2_nonriscossoomaggi(4) = a2con(55).Trim
                    ' From group 5 on there is no imposta field. Each group has 10 fields starting
                    ' at 56+10(k−5): group 5 reads 56–65 and group 10 reads 106–115.
                    ' aTAG_CMD_0_2_imposta(5) onward are not written and keep earlier values.
                    aTAG_CMD_0_2_tipo(5) = a2con(56).Trim
                    aTAG_CMD_0_2_ammontare(5) = a2con(57).Trim
                    aTAG_CMD_0_2_importoparziale(5) = a2con(58).Trim
                    aTAG_CMD_0_2_totaleammontareresi(5) = a2con(59).Trim
                    aTAG_CMD_0_2_totaleammontareannulli(5) = a2con(60).Trim
                    aTAG_CMD_0_2_beniinsospeso(5) = a2con(61).Trim
                    aTAG_CMD_0_2_nonriscossoservizi(5) = a2con(62).Trim
                    aTAG_CMD_0_2_nonriscossofatture(5) = a2con(63).Trim
                    aTAG_CMD_0_2_nonriscossoDCRaSSN(5) = a2con(64).Trim
                    aTAG_CMD_0_2_nonriscossoomaggi(5) = a2con(65).Trim
                    aTAG_CMD_0_2_tipo(6) = a2con(66).Trim
                    aTAG_CMD_0_2_ammontare(6) = a2con(67).Trim
                    aTAG_CMD_0_2_importoparziale(6) = a2con(68).Trim
                    aTAG_CMD_0_2_totaleammontareresi(6) = a2con(69).Trim
                    aTAG_CMD_0_2_totaleammontareannulli(6) = a2con(70).Trim
                    aTAG_CMD_0_2_beniinsospeso(6) = a2con(71).Trim
                    aTAG_CMD_0_2_nonriscossoservizi(6) = a2con(72).Trim
                    aTAG_CMD_0_2_nonriscossofatture(6) = a2con(73).Trim
                    aTAG_CMD_0_2_nonriscossoDCRaSSN(6) = a2con(74).Trim
                    aTAG_CMD_0_2_nonriscossoomaggi(6) = a2con(75).Trim
                    aTAG_CMD_0_2_tipo(7) = a2con(76).Trim
                    aTAG_CMD_0_2_ammontare(7) = a2con(77).Trim
                    aTAG_CMD_0_2_importoparziale(7) = a2con(78).Trim
                    aTAG_CMD_0_2_totaleammontareresi(7) = a2con(79).Trim
                    aTAG_CMD_0_2_totaleammontareannulli(7) = a2con(80).Trim
                    aTAG_CMD_0_2_beniinsospeso(7) = a2con(81).Trim
                    aTAG_CMD_0_2_nonriscossoservizi(7) = a2con(82).Trim
                    aTAG_CMD_0_2_nonriscossofatture(7) = a2con(83).Trim
                    aTAG_CMD_0_2_nonriscossoDCRaSSN(7) = a2con(84).Trim
                    aTAG_CMD_0_2_nonriscossoomaggi(7) = a2con(85).Trim
                    aTAG_CMD_0_2_tipo(8) = a2con(86).Trim
                    aTAG_CMD_0_2_ammontare(8) = a2con(87).Trim
                    aTAG_CMD_0_2_importoparziale(8) = a2con(88).Trim
                    aTAG_CMD_0_2_totaleammontareresi(8) = a2con(89).Trim
                    aTAG_CMD_0_2_totaleammontareannulli(8) = a2con(90).Trim
                    aTAG_CMD_0_2_beniinsospeso(8) = a2con(91).Trim
                    aTAG_CMD_0_2_nonriscossoservizi(8) = a2con(92).Trim
                    aTAG_CMD_0_2_nonriscossofatture(8) = a2con(93).Trim
                    aTAG_CMD_0_2_nonriscossoDCRaSSN(8) = a2con(94).Trim
                    aTAG_CMD_0_2_nonriscossoomaggi(8) = a2con(95).Trim
                    aTAG_CMD_0_2_tipo(9) = a2con(96).Trim
                    aTAG_CMD_0_2_ammontare(9) = a2con(97).Trim
                    aTAG_CMD_0_2_importoparziale(9) = a2con(98).Trim
                    aTAG_CMD_0_2_totaleammontareresi(9) = a2con(99).Trim
                    aTAG_CMD_0_2_totaleammontareannulli(9) = a2con(100).Trim
                    aTAG_CMD_0_2_beniinsospeso(9) = a2con(101).Trim
                    aTAG_CMD_0_2_nonriscossoservizi(9) = a2con(102).Trim
                    aTAG_CMD_0_2_nonriscossofatture(9) = a2con(103).Trim
                    aTAG_CMD_0_2_nonriscossoDCRaSSN(9) = a2con(104).Trim
                    aTAG_CMD_0_2_nonriscossoomaggi(9) = a2con(105).Trim
                    aTAG_CMD_0_2_tipo(10) = a2con(106).Trim
                    aTAG_CMD_0_2_ammontare(10) = a2con(107).Trim
                    aTAG_CMD_0_2_importoparziale(10) = a2con(108).Trim
                    aTAG_CMD_0_2_totaleammontareresi(10) = a2con(109).Trim
                    aTAG_CMD_0_2_totaleammontareannulli(10) = a2con(110).Trim
                    aTAG_CMD_0_2_beniinsospeso(10) = a2con(111).Trim
                    aTAG_CMD_0_2_nonriscossoservizi(10) = a2con(112).Trim
                    aTAG_CMD_0_2_nonriscossofatture(10) = a2con(113).Trim
                    aTAG_CMD_0_2_nonriscossoDCRaSSN(10) = a2con(114).Trim
                    aTAG_CMD_0_2_nonriscossoomaggi(10) = a2con(115).Trim
                    'il tipo serve per verificare che non sia l erroneo V+R nei modelli vecchi  
                    If a2con(116).Trim.ToUpper = "VE" Then '' V+R
                        ' Reached only when position 116, trimmed and upper-cased, equals "VE".
                        ' Group 11 then reads 116–125 in the same 10-field order. If the reply
                        ' stops at 115, the test itself throws, and group 11 keeps its previous
                        ' values instead of being blanked.
                        aTAG_CMD_0_2_tipo(11) = a2con(116).Trim
                        aTAG_CMD_0_2_ammontare(11) = a2con(117).Trim
                        aTAG_CMD_0_2_importoparziale(11) = a2con(118).Trim
                        aTAG_CMD_0_2_totaleammontareresi(11) = a2con(119).Trim
                        aTAG_CMD_0_2_totaleammontareannulli(11) = a2con(120).Trim
                        aTAG_CMD_0_2_beniinsospeso(11) = a2con(121).Trim
                        aTAG_CMD_0_2_nonriscossoservizi(11) = a2con(122).Trim
                        aTAG_CMD_0_2_nonriscossofatture(11) = a2con(123).Trim
                        aTAG_CMD_0_2_nonriscossoDCRaSSN(11) = a2con(124).Trim
                        aTAG_CMD_0_2_nonriscossoomaggi(11) = a2con(125).Trim
                    Else '' lo mette vuoto
                        ' Any other code at 116 blanks all ten group-11 values, so no stale group
                        ' survives.
                        aTAG_CMD_0_2_tipo(11) = ""
                        aTAG_CMD_0_2_ammontare(11) = ""
                        aTAG_CMD_0_2_importoparziale(11) = ""
                        aTAG_CMD_0_2_totaleammontareresi(11) = ""
                        aTAG_CMD_0_2_totaleammontareannulli(11) = ""
                        aTAG_CMD_0_2_beniinsospeso(11) = ""
                        aTAG_CMD_0_2_nonriscossoservizi(11) = ""
                        aTAG_CMD_0_2_nonriscossofatture(11) = ""
                        aTAG_CMD_0_2_nonriscossoDCRaSSN(11) = ""
                        aTAG_CMD_0_2_nonriscossoomaggi(11) = ""
                    End If
                Else
                    ' New firmware: fields 1–132 are copied into dati_Iva(0–131) without Trim,
                    ' with no per-group meaning applied here. The reply must have 133 fields; a
                    ' shorter one throws partway and leaves the tail of the array unchanged.
                    For ind = 0 To 131
                        aTAG_CMD_0_2_dati_Iva(ind) = a2con(ind + 1)
                    Next
                End If
            ElseIf nsel = 16 Then
                '' come 15 ma il tag V parte dal 2 pos.
                ''ora aTAG_CMD_0_2
                ijk = 2
                arispa = cRispo.Split("/"c)
                TAG_CMD_0_2 = 1
                ' Single-group form of selector 15: Z is at 0 and only index 0 of each array is
                ' written.
                TAG_CMD_0_2_Z = arispa(0).Trim
                aTAG_CMD_0_2_tipo(0) = arispa(1).Trim

                ' Case-sensitive match on the trimmed code. With "V1" to "V5", position 2 is the
                ' tax and the amounts start at 3. With any other code, the tax is blanked and the
                ' amounts start at 2.
                If aTAG_CMD_0_2_tipo(0) = "V1" Or aTAG_CMD_0_2_tipo(0) = "V2" Or aTAG_CMD_0_2_tipo(0) = "V3" Or _
              aTAG_CMD_0_2_tipo(0) = "V4" Or aTAG_CMD_0_2_tipo(0) = "V5" Then
                    aTAG_CMD_0_2_imposta(0) = arispa(2).Trim
                    ijk = 3
                Else
                    aTAG_CMD_0_2_imposta(0) = ""
                End If
                ' Nine amounts are read from ijk to ijk+8. The reply therefore needs 12 fields
                ' when a tax is present and 11 when it is not.
                aTAG_CMD_0_2_ammontare(0) = arispa(ijk).Trim
                aTAG_CMD_0_2_importoparziale(0) = arispa(ijk + 1).Trim
                aTAG_CMD_0_2_totaleammontareresi(0) = arispa(ijk + 2).Trim
                aTAG_CMD_0_2_totaleammontareannulli(0) = arispa(ijk + 3).Trim
                aTAG_CMD_0_2_beniinsospeso(0) = arispa(ijk + 4).Trim
                aTAG_CMD_0_2_nonriscossoservizi(0) = arispa(ijk + 5).Trim
                aTAG_CMD_0_2_nonriscossofatture(0) = arispa(ijk + 6).Trim
                aTAG_CMD_0_2_nonriscossoDCRaSSN(0) = arispa(ijk + 7).Trim
                aTAG_CMD_0_2_nonriscossoomaggi(0) = arispa(ijk + 8).Trim
            ElseIf nsel = 17 Then
                ' From here on, values are stored without Trim, so surrounding spaces are kept.
                arispa = cRispo.Split("/"c)
                If ModelloNewFW = False Then
                    ' Old firmware uses 22 fields. Positions 0–4 hold five per-VAT totals and 5–10
                    ' six per-nature totals. The same split repeats for gifts at 11–15 and 16–21.
                    aTAG_CMD_0_3_totaleivatoiva(0) = arispa(0) '' ???? ivato??
                    aTAG_CMD_0_3_totaleivatoiva(1) = arispa(1) '' ???? ivato??
                    aTAG_CMD_0_3_totaleivatoiva(2) = arispa(2) '' ???? ivato??
                    aTAG_CMD_0_3_totaleivatoiva(3) = arispa(3) '' ???? ivato??
                    aTAG_CMD_0_3_totaleivatoiva(4) = arispa(4) '' ???? ivato??
                    aTAG_CMD_0_3_totalenatura(0) = arispa(5)
                    aTAG_CMD_0_3_totalenatura(1) = arispa(6)
                    aTAG_CMD_0_3_totalenatura(2) = arispa(7)
                    aTAG_CMD_0_3_totalenatura(3) = arispa(8)
                    aTAG_CMD_0_3_totalenatura(4) = arispa(9)
                    aTAG_CMD_0_3_totalenatura(5) = arispa(10)

                    aTAG_CMD_0_3_totalenromaggiiva(0) = arispa(11) ''non sappiamo se sia stato assegnato fuori iva o ivato
                    aTAG_CMD_0_3_totalenromaggiiva(1) = arispa(12)
                    aTAG_CMD_0_3_totalenromaggiiva(2) = arispa(13)
                    aTAG_CMD_0_3_totalenromaggiiva(3) = arispa(14)
                    aTAG_CMD_0_3_totalenromaggiiva(4) = arispa(15)
                    aTAG_CMD_0_3_totalenromagginatura(0) = arispa(16)
                    aTAG_CMD_0_3_totalenromagginatura(1) = arispa(17)
                    aTAG_CMD_0_3_totalenromagginatura(2) = arispa(18)
                    aTAG_CMD_0_3_totalenromagginatura(3) = arispa(19)
                    aTAG_CMD_0_3_totalenromagginatura(4) = arispa(20)
                    aTAG_CMD_0_3_totalenromagginatura(5) = arispa(21)
                Else
                    ' New firmware uses 24 fields. Indices 0–10 of both arrays come from the
                    ' contiguous positions 0–10 and 11–21. Index 11 of each comes from the tail:
                    ' totaleiva(11) from 22 and totalenromaggi(11) from 23.
                    aTAG_CMD_0_3_totaleiva(0) = arispa(0) '' ???? ivato??
                    aTAG_CMD_0_3_totaleiva(1) = arispa(1) '' ???? ivato??
                    aTAG_CMD_0_3_totaleiva(2) = arispa(2) '' ???? ivato??
                    aTAG_CMD_0_3_totaleiva(3) = arispa(3) '' ???? ivato??
                    aTAG_CMD_0_3_totaleiva(4) = arispa(4) '' ???? ivato??
                    aTAG_CMD_0_3_totaleiva(5) = arispa(5)
                    aTAG_CMD_0_3_totaleiva(6) = arispa(6)
                    aTAG_CMD_0_3_totaleiva(7) = arispa(7)
                    aTAG_CMD_0_3_totaleiva(8) = arispa(8)
                    aTAG_CMD_0_3_totaleiva(9) = arispa(9)
                    aTAG_CMD_0_3_totaleiva(10) = arispa(10)
                    aTAG_CMD_0_3_totaleiva(11) = arispa(22)
                    aTAG_CMD_0_3_totalenromaggi(0) = arispa(11) ''non sappiamo se sia stato assegnato fuori iva o ivato
                    aTAG_CMD_0_3_totalenromaggi(1) = arispa(12)
                    aTAG_CMD_0_3_totalenromaggi(2) = arispa(13)
                    aTAG_CMD_0_3_totalenromaggi(3) = arispa(14)
                    aTAG_CMD_0_3_totalenromaggi(4) = arispa(15)
                    aTAG_CMD_0_3_totalenromaggi(5) = arispa(16)
                    aTAG_CMD_0_3_totalenromaggi(6) = arispa(17)
                    aTAG_CMD_0_3_totalenromaggi(7) = arispa(18)
                    aTAG_CMD_0_3_totalenromaggi(8) = arispa(19)
                    aTAG_CMD_0_3_totalenromaggi(9) = arispa(20)
                    aTAG_CMD_0_3_totalenromaggi(10) = arispa(21)

                    aTAG_CMD_0_3_totalenromaggi(11) = arispa(23)
                End If
                ' Set only when every read of the chosen layout succeeded.
                TAG_CMD_0_3 = 1
            ElseIf nsel = 18 Then '' ho inserito i codici ATECO
                ' Local array, and ATECO values are stored without Trim.
                Dim bTAG_CMD_ateco() As String

                bTAG_CMD_ateco = cRispo.Split("/"c)
                ' Fewer than 17 fields selects the short layout, which reads positions 0–14. A
                ' 16-field reply also lands here and its field 15 is ignored.
                If bTAG_CMD_ateco.Length < 17 Then
                    TAG_CMD_ateco_Codice1 = bTAG_CMD_ateco(0)
                    TAG_CMD_ateco_Descrizione1 = bTAG_CMD_ateco(1)
                    TAG_CMD_ateco_Codice2 = bTAG_CMD_ateco(2)
                    TAG_CMD_ateco_Descrizione2 = bTAG_CMD_ateco(3)
                    TAG_CMD_ateco_Codice3 = bTAG_CMD_ateco(4)
                    TAG_CMD_ateco_Descrizione3 = bTAG_CMD_ateco(5)
                    TAG_CMD_ateco_Codice4 = bTAG_CMD_ateco(6)
                    TAG_CMD_ateco_Descrizione4 = bTAG_CMD_ateco(7)
                    TAG_CMD_ateco_Codice5 = bTAG_CMD_ateco(8)
                    TAG_CMD_ateco_Descrizione5 = bTAG_CMD_ateco(9)
                    ' In the short layout the five VAT ATECO codes sit at 10–14. In the long
                    ' layout they sit at 24–28.
                    TAG_CMD_ateco_CodiceAteco_VAT_A = bTAG_CMD_ateco(10)
                    TAG_CMD_ateco_CodiceAteco_VAT_B = bTAG_CMD_ateco(11)
                    TAG_CMD_ateco_CodiceAteco_VAT_C = bTAG_CMD_ateco(12)
                    TAG_CMD_ateco_CodiceAteco_VAT_D = bTAG_CMD_ateco(13)
                    TAG_CMD_ateco_CodiceAteco_VAT_E = bTAG_CMD_ateco(14)
                    ' The short layout has no codes 6–12, so these get the placeholders "000000"
                    ' and "ATECO-n". After this branch every ATECO field holds a value.
                    TAG_CMD_ateco_Codice6 = "000000"
                    TAG_CMD_ateco_Descrizione6 = "ATECO-6"
                    TAG_CMD_ateco_Codice7 = "000000"
                    TAG_CMD_ateco_Descrizione7 = "ATECO-7"
                    TAG_CMD_ateco_Codice8 = "000000"
                    TAG_CMD_ateco_Descrizione8 = "ATECO-8"
                    TAG_CMD_ateco_Codice9 = "000000"
                    TAG_CMD_ateco_Descrizione9 = "ATECO-9"
                    TAG_CMD_ateco_Codice10 = "000000"
                    TAG_CMD_ateco_Descrizione10 = "ATECO-10"
                    TAG_CMD_ateco_Codice11 = "000000"
                    TAG_CMD_ateco_Descrizione11 = "ATECO-11"
                    TAG_CMD_ateco_Codice12 = "000000"
                    TAG_CMD_ateco_Descrizione12 = "ATECO-12"
                    ' Nature codes N1–N6 and the ventilation flag default to "0" when the short
                    ' layout is used.
                    TAG_CMD_ateco_CodiceAteco_N1 = "0"
                    TAG_CMD_ateco_CodiceAteco_N2 = "0"
                    TAG_CMD_ateco_CodiceAteco_N3 = "0"
                    TAG_CMD_ateco_CodiceAteco_N4 = "0"
                    TAG_CMD_ateco_CodiceAteco_N5 = "0"
                    TAG_CMD_ateco_CodiceAteco_N6 = "0"
                    TAG_CMD_ateco_CodiceAteco_Ventilazione = "0"


                Else
                    ' Long layout of 36 fields (0–35). A reply of 17 to 35 fields enters this
                    ' branch, throws at the first missing position, and TAG_CMD_ateco stays unset.
                    TAG_CMD_ateco_Codice1 = bTAG_CMD_ateco(0)
                    TAG_CMD_ateco_Descrizione1 = bTAG_CMD_ateco(1)
                    TAG_CMD_ateco_Codice2 = bTAG_CMD_ateco(2)
                    TAG_CMD_ateco_Descrizione2 = bTAG_CMD_ateco(3)
                    TAG_CMD_ateco_Codice3 = bTAG_CMD_ateco(4)
                    TAG_CMD_ateco_Descrizione3 = bTAG_CMD_ateco(5)
                    TAG_CMD_ateco_Codice4 = bTAG_CMD_ateco(6)
                    TAG_CMD_ateco_Descrizione4 = bTAG_CMD_ateco(7)
                    TAG_CMD_ateco_Codice5 = bTAG_CMD_ateco(8)
                    TAG_CMD_ateco_Descrizione5 = bTAG_CMD_ateco(9)
                    ' VAT A–E codes are read after the twelve code/description pairs, from
                    ' positions 24–28.
                    TAG_CMD_ateco_CodiceAteco_VAT_A = bTAG_CMD_ateco(24)
                    TAG_CMD_ateco_CodiceAteco_VAT_B = bTAG_CMD_ateco(25)
                    TAG_CMD_ateco_CodiceAteco_VAT_C = bTAG_CMD_ateco(26)
                    TAG_CMD_ateco_CodiceAteco_VAT_D = bTAG_CMD_ateco(27)
                    TAG_CMD_ateco_CodiceAteco_VAT_E = bTAG_CMD_ateco(28)
                    ' Code n is at position 2(n−1) and its description right after it. For
                    ' example, code 6 is at 10/11 and code 12 at 22/23, matching codes 1–5 above.
                    TAG_CMD_ateco_Codice6 = bTAG_CMD_ateco(10)
                    TAG_CMD_ateco_Descrizione6 = bTAG_CMD_ateco(11)
                    TAG_CMD_ateco_Codice7 = bTAG_CMD_ateco(12)
                    TAG_CMD_ateco_Descrizione7 = bTAG_CMD_ateco(13)
                    TAG_CMD_ateco_Codice8 = bTAG_CMD_ateco(14)
                    TAG_CMD_ateco_Descrizione8 = bTAG_CMD_ateco(15)
                    TAG_CMD_ateco_Codice9 = bTAG_CMD_ateco(16)
                    TAG_CMD_ateco_Descrizione9 = bTAG_CMD_ateco(17)
                    TAG_CMD_ateco_Codice10 = bTAG_CMD_ateco(18)
                    TAG_CMD_ateco_Descrizione10 = bTAG_CMD_ateco(19)
                    TAG_CMD_ateco_Codice11 = bTAG_CMD_ateco(20)
                    TAG_CMD_ateco_Descrizione11 = bTAG_CMD_ateco(21)
                    TAG_CMD_ateco_Codice12 = bTAG_CMD_ateco(22)
                    TAG_CMD_ateco_Descrizione12 = bTAG_CMD_ateco(23)
                    ' N1–N6 are at positions 29–34 and the ventilation flag at 35, the last field
                    ' of the long layout.
                    TAG_CMD_ateco_CodiceAteco_N1 = bTAG_CMD_ateco(29)
                    TAG_CMD_ateco_CodiceAteco_N2 = bTAG_CMD_ateco(30)
                    TAG_CMD_ateco_CodiceAteco_N3 = bTAG_CMD_ateco(31)
                    TAG_CMD_ateco_CodiceAteco_N4 = bTAG_CMD_ateco(32)
                    TAG_CMD_ateco_CodiceAteco_N5 = bTAG_CMD_ateco(33)
                    TAG_CMD_ateco_CodiceAteco_N6 = bTAG_CMD_ateco(34)
                    TAG_CMD_ateco_CodiceAteco_Ventilazione = bTAG_CMD_ateco(35)
                End If


                ' Shared by both layouts, and reached only if the chosen branch read all its
                ' positions.
                TAG_CMD_ateco = 1

            ElseIf nsel = 19 Then
                arispa = cRispo.Split("/"c)
                ' Five required fields (0–4), one per VAT letter, stored untrimmed.
                TAG_CMD_e_VAT_A = arispa(0)
                TAG_CMD_e_VAT_B = arispa(1)
                TAG_CMD_e_VAT_C = arispa(2)
                TAG_CMD_e_VAT_D = arispa(3)
                TAG_CMD_e_VAT_E = arispa(4)
                TAG_CMD_e = 1
            ElseIf nsel = 20 Then
                arispa = cRispo.Split("/"c)
                ' Layout of 31 fields (0–30). The two codes are at 0–1, ivato total k (0–11) at
                ' 2+k and services total k at 14+k. Five payment totals follow at 26–30.
                TAG_CMD_0_4_CodiceLotteria = arispa(0)
                TAG_CMD_0_4_CodiceElettronico = arispa(1)
                aTAG_CMD_0_4_totaleivato(0) = arispa(2)
                aTAG_CMD_0_4_totaleivato(1) = arispa(3)
                aTAG_CMD_0_4_totaleivato(2) = arispa(4)
                aTAG_CMD_0_4_totaleivato(3) = arispa(5)
                aTAG_CMD_0_4_totaleivato(4) = arispa(6)
                aTAG_CMD_0_4_totaleivato(5) = arispa(7)
                aTAG_CMD_0_4_totaleivato(6) = arispa(8)
                aTAG_CMD_0_4_totaleivato(7) = arispa(9)
                aTAG_CMD_0_4_totaleivato(8) = arispa(10)
                aTAG_CMD_0_4_totaleivato(9) = arispa(11)
                aTAG_CMD_0_4_totaleivato(10) = arispa(12)
                aTAG_CMD_0_4_totaleivato(11) = arispa(13)
                ' Services totals start at 14, so index 11 reads position 25.
                aTAG_CMD_0_4_totaleivaservizi(0) = arispa(14)
                aTAG_CMD_0_4_totaleivaservizi(1) = arispa(15)
                aTAG_CMD_0_4_totaleivaservizi(2) = arispa(16)
                aTAG_CMD_0_4_totaleivaservizi(3) = arispa(17)
                aTAG_CMD_0_4_totaleivaservizi(4) = arispa(18)
                aTAG_CMD_0_4_totaleivaservizi(5) = arispa(19)
                aTAG_CMD_0_4_totaleivaservizi(6) = arispa(20)
                aTAG_CMD_0_4_totaleivaservizi(7) = arispa(21)
                aTAG_CMD_0_4_totaleivaservizi(8) = arispa(22)
                aTAG_CMD_0_4_totaleivaservizi(9) = arispa(23)
                aTAG_CMD_0_4_totaleivaservizi(10) = arispa(24)
                aTAG_CMD_0_4_totaleivaservizi(11) = arispa(25)
                ' Payment totals occupy positions 26–30, the end of the reply.
                TAG_CMD_0_4_totalecontanti = arispa(26)
                TAG_CMD_0_4_totaleelettronico = arispa(27)
                TAG_CMD_0_4_totalenonriscosso = arispa(28)
                TAG_CMD_0_4_totalescontoapagare = arispa(29)
                TAG_CMD_0_4_totaleticket = arispa(30)
                ' Set only when all 31 positions were present.
                TAG_CMD_0_4 = 1
            End If

        Catch ex As Exception
        End Try
    End Sub

#End Region

End Class
