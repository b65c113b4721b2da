Partial Public Class Main
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Builds the whole reply as one XML string from form fields set elsewhere, then writes it to
    ''' PathNomeResponse. The fixed header elements always appear. Each later section appears only
    ''' when its flag equals exactly 1, and the sections always come in the order written here,
    ''' whatever order the commands ran in. Several sections can appear in the same reply. Values
    ''' are concatenated as they are, with no escaping, so each one must already be text that is
    ''' legal inside an XML element.
    ''' </summary>
    Private Sub ScriviResponse()

        ' The empty start value is replaced on the next assignment, so it never reaches the file.
        ' Every later step appends with &, which builds a new string holding the whole reply so
        ' far. Nothing is written to disk until the string is complete, after the root element has
        ' been closed.
        Dim STR_RESPONSE As String = ""

        ' The declaration says utf-8 and standalone. The writer below produces UTF-8, so the
        ' declared encoding matches the file bytes.
        STR_RESPONSE = "<?xml version=""1.0"" encoding=""utf-8"" standalone=""yes""?>" & ControlChars.NewLine

        ' The root element opened here wraps every tag below. Top-level children are indented
        ' three spaces and the children of a container six, so the indentation alone shows which
        ' tags sit inside ECCEZIONE, CMD_0_IVA_GIORNO or CMD_9_ACCUMULATORI_IVA. The spacing means
        ' nothing to an XML parser, but it keeps the file readable by eye.
        STR_RESPONSE = STR_RESPONSE & "<RESPONSE>" & ControlChars.NewLine

        ' ESITO, REPLY, DEVICE_STATUS and FISCAL_STATUS are written in every reply. A value of
        ' Nothing concatenates as an empty string, so the element is written empty rather than
        ' failing.
        STR_RESPONSE = STR_RESPONSE & "   <ESITO>" & TAG_esito & "</ESITO>" & ControlChars.NewLine
        ' REPLY always follows ESITO. A reader that walks the root's children in document order
        ' therefore meets the outcome first and then the reply, and the two can be located by
        ' position as well as by name.
        STR_RESPONSE = STR_RESPONSE & "   <REPLY>" & TAG_reply & "</REPLY>" & ControlChars.NewLine
        ' DEVICE_STATUS and FISCAL_STATUS keep this fixed order in every reply, whichever command
        ' sections follow. Their values are copied unchanged from TAG_devicestatus and
        ' TAG_fiscalstatus, with no formatting or padding added here.
        STR_RESPONSE = STR_RESPONSE & "   <DEVICE_STATUS>" & TAG_devicestatus & "</DEVICE_STATUS>" & ControlChars.NewLine

        ' FISCAL_STATUS is the last header tag that is always written, and everything after it
        ' depends on a flag. If a command set no flags, the reply holds just these four tags
        ' inside RESPONSE, and the root is closed right after them.
        STR_RESPONSE = STR_RESPONSE & "   <FISCAL_STATUS>" & TAG_fiscalstatus & "</FISCAL_STATUS>" & ControlChars.NewLine

        ' The ECCEZIONE element, and every entry in it, depends on aTAG_Ecc(0) being 1. If slot 0
        ' is not 1, slots 1 to 9 are never written, even when their own flag is 1.
        If (aTAG_Ecc(0) = 1) Then
            ' The container opens at three spaces of indent and its entries sit at six. Slot 0 is
            ' written straight after it with no test of its own beyond the outer check, so an open
            ' ECCEZIONE element always holds at least one entry, the one at index 0.
            STR_RESPONSE = STR_RESPONSE & "   <ECCEZIONE>" & ControlChars.NewLine
            ' Up to ten entries, indices 0 to 9, are written as repeated seven-tag runs inside a
            ' single ECCEZIONE element, with no wrapper around each entry. A reader pairs the
            ' fields of one entry by position, starting at each NUMERO_RIGA_ECCEZIONE. Every
            ' aTAG_Ecc array needs ten elements, because indices up to 9 are read.
            STR_RESPONSE = STR_RESPONSE & "      <NUMERO_RIGA_ECCEZIONE>" & aTAG_Eccnumriga(0).ToString().Trim() & "</NUMERO_RIGA_ECCEZIONE>" & ControlChars.NewLine
            ' The row number above is the only entry field that goes through ToString and Trim.
            ' The other six are concatenated directly, so any padding they carry reaches the
            ' output unchanged. If aTAG_Eccnumriga holds references, a Nothing element throws at
            ' ToString. A Nothing in the other six arrays only gives an empty element.
            STR_RESPONSE = STR_RESPONSE & "      <COMANDO_ECCEZIONE>" & aTAG_Ecccom(0) & "</COMANDO_ECCEZIONE>" & ControlChars.NewLine
            ' Within an entry the fields always run in this order: row number, command, reply,
            ' device status, fiscal status, error description, action. Every later slot repeats
            ' exactly this order, and a reader depends on it to split the flat run of tags back
            ' into entries.
            STR_RESPONSE = STR_RESPONSE & "      <REPLY_ECCEZIONE>" & aTAG_Eccreply(0) & "</REPLY_ECCEZIONE>" & ControlChars.NewLine
            ' The device and fiscal status fields have the same names as the two header tags, plus
            ' an _ECCEZIONE suffix. They hold the values stored for this entry, so one reply can
            ' carry one pair of header statuses and a different pair for each exception entry.
            STR_RESPONSE = STR_RESPONSE & "      <DEVICE_STATUS_ECCEZIONE>" & aTAG_Eccdevstatus(0) & "</DEVICE_STATUS_ECCEZIONE>" & ControlChars.NewLine
            STR_RESPONSE = STR_RESPONSE & "      <FISCAL_STATUS_ECCEZIONE>" & aTAG_Eccfiscalstatus(0) & "</FISCAL_STATUS_ECCEZIONE>" & ControlChars.NewLine
            ' DESC_ERRORE and AZIONE close each entry. The tag after AZIONE_ECCEZIONE is either
            ' another NUMERO_RIGA_ECCEZIONE, starting the next written slot, or the closing
            ' ECCEZIONE tag. A reader can use either one as the end marker of an entry.
            STR_RESPONSE = STR_RESPONSE & "      <DESC_ERRORE_ECCEZIONE>" & aTAG_Eccdescerr(0) & "</DESC_ERRORE_ECCEZIONE>" & ControlChars.NewLine
            STR_RESPONSE = STR_RESPONSE & "      <AZIONE_ECCEZIONE>" & aTAG_Eccazione(0) & "</AZIONE_ECCEZIONE>" & ControlChars.NewLine

            ' Slots 1 to 9 repeat the slot 0 block with the index raised by one. An entry is
            ' skipped only when its own flag is not 1. Later slots are still checked after a gap,
            ' so the entries written can have missing indices.
            If (aTAG_Ecc(1) = 1) Then
                ' Slot 1 reads index 1 from all seven field arrays. Within a block every index
                ' must match the slot number, because a single wrong index would write a field
                ' from another entry, and nothing in the XML would show it.
                STR_RESPONSE = STR_RESPONSE & "      <NUMERO_RIGA_ECCEZIONE>" & aTAG_Eccnumriga(1).ToString().Trim() & "</NUMERO_RIGA_ECCEZIONE>" & ControlChars.NewLine
                STR_RESPONSE = STR_RESPONSE & "      <COMANDO_ECCEZIONE>" & aTAG_Ecccom(1) & "</COMANDO_ECCEZIONE>" & ControlChars.NewLine
                STR_RESPONSE = STR_RESPONSE & "      <REPLY_ECCEZIONE>" & aTAG_Eccreply(1) & "</REPLY_ECCEZIONE>" & ControlChars.NewLine
                STR_RESPONSE = STR_RESPONSE & "      <DEVICE_STATUS_ECCEZIONE>" & aTAG_Eccdevstatus(1) & "</DEVICE_STATUS_ECCEZIONE>" & ControlChars.NewLine
                STR_RESPONSE = STR_RESPONSE & "      <FISCAL_STATUS_ECCEZIONE>" & aTAG_Eccfiscalstatus(1) & "</FISCAL_STATUS_ECCEZIONE>" & ControlChars.NewLine
                STR_RESPONSE = STR_RESPONSE & "      <DESC_ERRORE_ECCEZIONE>" & aTAG_Eccdescerr(1) & "</DESC_ERRORE_ECCEZIONE>" & ControlChars.NewLine
                STR_RESPONSE = STR_RESPONSE & "      <AZIONE_ECCEZIONE>" & aTAG_Eccazione(1) & "</AZIONE_ECCEZIONE>" & ControlChars.NewLine
            End If
            ' For example, with the flags for slots 0, 2 and 5 set to 1 and the rest 0, the
            ' container holds three entries in the order 0, 2, 5. Nothing in the output marks the
            ' skipped slots 1, 3 and 4; only the NUMERO_RIGA_ECCEZIONE values tell the entries
            ' apart.
            If (aTAG_Ecc(2) = 1) Then
                STR_RESPONSE = STR_RESPONSE & "      <NUMERO_RIGA_ECCEZIONE>" & aTAG_Eccnumriga(2).ToString().Trim() & "</NUMERO_RIGA_ECCEZIONE>" & ControlChars.NewLine
                STR_RESPONSE = STR_RESPONSE & "      <COMANDO_ECCEZIONE>" & aTAG_Ecccom(2) & "</COMANDO_ECCEZIONE>" & ControlChars.NewLine
                STR_RESPONSE = STR_RESPONSE & "      <REPLY_ECCEZIONE>" & aTAG_Eccreply(2) & "</REPLY_ECCEZIONE>" & ControlChars.NewLine
                STR_RESPONSE = STR_RESPONSE & "      <DEVICE_STATUS_ECCEZIONE>" & aTAG_Eccdevstatus(2) & "</DEVICE_STATUS_ECCEZIONE>" & ControlChars.NewLine
                STR_RESPONSE = STR_RESPONSE & "      <FISCAL_STATUS_ECCEZIONE>" & aTAG_Eccfiscalstatus(2) & "</FISCAL_STATUS_ECCEZIONE>" & ControlChars.NewLine
                STR_RESPONSE = STR_RESPONSE & "      <DESC_ERRORE_ECCEZIONE>" & aTAG_Eccdescerr(2) & "</DESC_ERRORE_ECCEZIONE>" & ControlChars.NewLine
                STR_RESPONSE = STR_RESPONSE & "      <AZIONE_ECCEZIONE>" & aTAG_Eccazione(2) & "</AZIONE_ECCEZIONE>" & ControlChars.NewLine
            End If
            ' The seven field arrays are read at an index only when that slot's flag is 1, so
            ' their contents at unset slots never matter. The flag array itself is read at every
            ' index from 1 to 9 as soon as slot 0 is 1.
            If (aTAG_Ecc(3) = 1) Then
                STR_RESPONSE = STR_RESPONSE & "      <NUMERO_RIGA_ECCEZIONE>" & aTAG_Eccnumriga(3).ToString().Trim() & "</NUMERO_RIGA_ECCEZIONE>" & ControlChars.NewLine
                STR_RESPONSE = STR_RESPONSE & "      <COMANDO_ECCEZIONE>" & aTAG_Ecccom(3) & "</COMANDO_ECCEZIONE>" & ControlChars.NewLine
                STR_RESPONSE = STR_RESPONSE & "      <REPLY_ECCEZIONE>" & aTAG_Eccreply(3) & "</REPLY_ECCEZIONE>" & ControlChars.NewLine
                STR_RESPONSE = STR_RESPONSE & "      <DEVICE_STATUS_ECCEZIONE>" & aTAG_Eccdevstatus(3) & "</DEVICE_STATUS_ECCEZIONE>" & ControlChars.NewLine
                STR_RESPONSE = STR_RESPONSE & "      <FISCAL_STATUS_ECCEZIONE>" & aTAG_Eccfiscalstatus(3) & "</FISCAL_STATUS_ECCEZIONE>" & ControlChars.NewLine
                STR_RESPONSE = STR_RESPONSE & "      <DESC_ERRORE_ECCEZIONE>" & aTAG_Eccdescerr(3) & "</DESC_ERRORE_ECCEZIONE>" & ControlChars.NewLine
                STR_RESPONSE = STR_RESPONSE & "      <AZIONE_ECCEZIONE>" & aTAG_Eccazione(3) & "</AZIONE_ECCEZIONE>" & ControlChars.NewLine
            End If
            ' With all ten flags set, the container holds 10 × 7 = 70 field tags. Every entry has
            ' exactly seven fields, so the number of tags inside ECCEZIONE is always a multiple of
            ' seven.
            If (aTAG_Ecc(4) = 1) Then
                STR_RESPONSE = STR_RESPONSE & "      <NUMERO_RIGA_ECCEZIONE>" & aTAG_Eccnumriga(4).ToString().Trim() & "</NUMERO_RIGA_ECCEZIONE>" & ControlChars.NewLine
                STR_RESPONSE = STR_RESPONSE & "      <COMANDO_ECCEZIONE>" & aTAG_Ecccom(4) & "</COMANDO_ECCEZIONE>" & ControlChars.NewLine
                STR_RESPONSE = STR_RESPONSE & "      <REPLY_ECCEZIONE>" & aTAG_Eccreply(4) & "</REPLY_ECCEZIONE>" & ControlChars.NewLine
                STR_RESPONSE = STR_RESPONSE & "      <DEVICE_STATUS_ECCEZIONE>" & aTAG_Eccdevstatus(4) & "</DEVICE_STATUS_ECCEZIONE>" & ControlChars.NewLine
                STR_RESPONSE = STR_RESPONSE & "      <FISCAL_STATUS_ECCEZIONE>" & aTAG_Eccfiscalstatus(4) & "</FISCAL_STATUS_ECCEZIONE>" & ControlChars.NewLine
                STR_RESPONSE = STR_RESPONSE & "      <DESC_ERRORE_ECCEZIONE>" & aTAG_Eccdescerr(4) & "</DESC_ERRORE_ECCEZIONE>" & ControlChars.NewLine
                STR_RESPONSE = STR_RESPONSE & "      <AZIONE_ECCEZIONE>" & aTAG_Eccazione(4) & "</AZIONE_ECCEZIONE>" & ControlChars.NewLine
            End If
            ' Slot 5 behaves like the slots before it: when its flag is 1, its seven fields are
            ' appended after whatever the earlier slots wrote. Entries are never reordered or
            ' sorted by row number.
            If (aTAG_Ecc(5) = 1) Then
                STR_RESPONSE = STR_RESPONSE & "      <NUMERO_RIGA_ECCEZIONE>" & aTAG_Eccnumriga(5).ToString().Trim() & "</NUMERO_RIGA_ECCEZIONE>" & ControlChars.NewLine
                STR_RESPONSE = STR_RESPONSE & "      <COMANDO_ECCEZIONE>" & aTAG_Ecccom(5) & "</COMANDO_ECCEZIONE>" & ControlChars.NewLine
                STR_RESPONSE = STR_RESPONSE & "      <REPLY_ECCEZIONE>" & aTAG_Eccreply(5) & "</REPLY_ECCEZIONE>" & ControlChars.NewLine
                STR_RESPONSE = STR_RESPONSE & "      <DEVICE_STATUS_ECCEZIONE>" & aTAG_Eccdevstatus(5) & "</DEVICE_STATUS_ECCEZIONE>" & ControlChars.NewLine
                STR_RESPONSE = STR_RESPONSE & "      <FISCAL_STATUS_ECCEZIONE>" & aTAG_Eccfiscalstatus(5) & "</FISCAL_STATUS_ECCEZIONE>" & ControlChars.NewLine
                STR_RESPONSE = STR_RESPONSE & "      <DESC_ERRORE_ECCEZIONE>" & aTAG_Eccdescerr(5) & "</DESC_ERRORE_ECCEZIONE>" & ControlChars.NewLine
                STR_RESPONSE = STR_RESPONSE & "      <AZIONE_ECCEZIONE>" & aTAG_Eccazione(5) & "</AZIONE_ECCEZIONE>" & ControlChars.NewLine
            End If
            ' Slot 6 reads index 6 from the same seven arrays. The entries share no state, so
            ' setting or clearing this flag changes only this block of the output.
            If (aTAG_Ecc(6) = 1) Then
                STR_RESPONSE = STR_RESPONSE & "      <NUMERO_RIGA_ECCEZIONE>" & aTAG_Eccnumriga(6).ToString().Trim() & "</NUMERO_RIGA_ECCEZIONE>" & ControlChars.NewLine
                STR_RESPONSE = STR_RESPONSE & "      <COMANDO_ECCEZIONE>" & aTAG_Ecccom(6) & "</COMANDO_ECCEZIONE>" & ControlChars.NewLine
                STR_RESPONSE = STR_RESPONSE & "      <REPLY_ECCEZIONE>" & aTAG_Eccreply(6) & "</REPLY_ECCEZIONE>" & ControlChars.NewLine
                STR_RESPONSE = STR_RESPONSE & "      <DEVICE_STATUS_ECCEZIONE>" & aTAG_Eccdevstatus(6) & "</DEVICE_STATUS_ECCEZIONE>" & ControlChars.NewLine
                STR_RESPONSE = STR_RESPONSE & "      <FISCAL_STATUS_ECCEZIONE>" & aTAG_Eccfiscalstatus(6) & "</FISCAL_STATUS_ECCEZIONE>" & ControlChars.NewLine
                STR_RESPONSE = STR_RESPONSE & "      <DESC_ERRORE_ECCEZIONE>" & aTAG_Eccdescerr(6) & "</DESC_ERRORE_ECCEZIONE>" & ControlChars.NewLine
                STR_RESPONSE = STR_RESPONSE & "      <AZIONE_ECCEZIONE>" & aTAG_Eccazione(6) & "</AZIONE_ECCEZIONE>" & ControlChars.NewLine
            End If
            ' Slot 7, like every slot after slot 0, has a block identical to the others except for
            ' its index. When a field is added to the entry format, it has to be added to all ten
            ' blocks in the same position.
            If (aTAG_Ecc(7) = 1) Then
                STR_RESPONSE = STR_RESPONSE & "      <NUMERO_RIGA_ECCEZIONE>" & aTAG_Eccnumriga(7).ToString().Trim() & "</NUMERO_RIGA_ECCEZIONE>" & ControlChars.NewLine
                STR_RESPONSE = STR_RESPONSE & "      <COMANDO_ECCEZIONE>" & aTAG_Ecccom(7) & "</COMANDO_ECCEZIONE>" & ControlChars.NewLine
                STR_RESPONSE = STR_RESPONSE & "      <REPLY_ECCEZIONE>" & aTAG_Eccreply(7) & "</REPLY_ECCEZIONE>" & ControlChars.NewLine
                STR_RESPONSE = STR_RESPONSE & "      <DEVICE_STATUS_ECCEZIONE>" & aTAG_Eccdevstatus(7) & "</DEVICE_STATUS_ECCEZIONE>" & ControlChars.NewLine
                STR_RESPONSE = STR_RESPONSE & "      <FISCAL_STATUS_ECCEZIONE>" & aTAG_Eccfiscalstatus(7) & "</FISCAL_STATUS_ECCEZIONE>" & ControlChars.NewLine
                STR_RESPONSE = STR_RESPONSE & "      <DESC_ERRORE_ECCEZIONE>" & aTAG_Eccdescerr(7) & "</DESC_ERRORE_ECCEZIONE>" & ControlChars.NewLine
                STR_RESPONSE = STR_RESPONSE & "      <AZIONE_ECCEZIONE>" & aTAG_Eccazione(7) & "</AZIONE_ECCEZIONE>" & ControlChars.NewLine
            End If
            ' A slot whose flag is not 1 writes nothing at all, not even an empty placeholder
            ' entry. The number of entries a reader sees can therefore be anything from one to
            ' ten.
            If (aTAG_Ecc(8) = 1) Then
                STR_RESPONSE = STR_RESPONSE & "      <NUMERO_RIGA_ECCEZIONE>" & aTAG_Eccnumriga(8).ToString().Trim() & "</NUMERO_RIGA_ECCEZIONE>" & ControlChars.NewLine
                STR_RESPONSE = STR_RESPONSE & "      <COMANDO_ECCEZIONE>" & aTAG_Ecccom(8) & "</COMANDO_ECCEZIONE>" & ControlChars.NewLine
                STR_RESPONSE = STR_RESPONSE & "      <REPLY_ECCEZIONE>" & aTAG_Eccreply(8) & "</REPLY_ECCEZIONE>" & ControlChars.NewLine
                STR_RESPONSE = STR_RESPONSE & "      <DEVICE_STATUS_ECCEZIONE>" & aTAG_Eccdevstatus(8) & "</DEVICE_STATUS_ECCEZIONE>" & ControlChars.NewLine
                STR_RESPONSE = STR_RESPONSE & "      <FISCAL_STATUS_ECCEZIONE>" & aTAG_Eccfiscalstatus(8) & "</FISCAL_STATUS_ECCEZIONE>" & ControlChars.NewLine
                STR_RESPONSE = STR_RESPONSE & "      <DESC_ERRORE_ECCEZIONE>" & aTAG_Eccdescerr(8) & "</DESC_ERRORE_ECCEZIONE>" & ControlChars.NewLine
                STR_RESPONSE = STR_RESPONSE & "      <AZIONE_ECCEZIONE>" & aTAG_Eccazione(8) & "</AZIONE_ECCEZIONE>" & ControlChars.NewLine
            End If
            ' Slot 9 is the highest index this method reads. An exception stored at index 10 or
            ' beyond would never reach the reply, even with its flag set.
            If (aTAG_Ecc(9) = 1) Then
                STR_RESPONSE = STR_RESPONSE & "      <NUMERO_RIGA_ECCEZIONE>" & aTAG_Eccnumriga(9).ToString().Trim() & "</NUMERO_RIGA_ECCEZIONE>" & ControlChars.NewLine
                STR_RESPONSE = STR_RESPONSE & "      <COMANDO_ECCEZIONE>" & aTAG_Ecccom(9) & "</COMANDO_ECCEZIONE>" & ControlChars.NewLine
                STR_RESPONSE = STR_RESPONSE & "      <REPLY_ECCEZIONE>" & aTAG_Eccreply(9) & "</REPLY_ECCEZIONE>" & ControlChars.NewLine
                STR_RESPONSE = STR_RESPONSE & "      <DEVICE_STATUS_ECCEZIONE>" & aTAG_Eccdevstatus(9) & "</DEVICE_STATUS_ECCEZIONE>" & ControlChars.NewLine
                STR_RESPONSE = STR_RESPONSE & "      <FISCAL_STATUS_ECCEZIONE>" & aTAG_Eccfiscalstatus(9) & "</FISCAL_STATUS_ECCEZIONE>" & ControlChars.NewLine
                STR_RESPONSE = STR_RESPONSE & "      <DESC_ERRORE_ECCEZIONE>" & aTAG_Eccdescerr(9) & "</DESC_ERRORE_ECCEZIONE>" & ControlChars.NewLine
                STR_RESPONSE = STR_RESPONSE & "      <AZIONE_ECCEZIONE>" & aTAG_Eccazione(9) & "</AZIONE_ECCEZIONE>" & ControlChars.NewLine
            End If
            ' This closes the single exception container. It is written only when slot 0 opened
            ' it.
            STR_RESPONSE = STR_RESPONSE & "   </ECCEZIONE>" & ControlChars.NewLine
        End If

        ' Each section flag is compared with 1. Any other value, including 0, leaves the whole
        ' section out, with no empty placeholder.
        If (TAG_CMD_t = 1) Then
            ' The date and time are written as the stored strings. No date parsing or formatting
            ' happens here, so the text format in the reply is whatever TAG_CMD_t_data and
            ' TAG_CMD_t_ora already hold.
            STR_RESPONSE = STR_RESPONSE & "   <CMD_t_DATA>" & TAG_CMD_t_data & "</CMD_t_DATA>" & ControlChars.NewLine
            ' The time always comes straight after the date, and the section ends after these two
            ' tags. No container element wraps them, so they sit as plain children of RESPONSE.
            STR_RESPONSE = STR_RESPONSE & "   <CMD_t_ORA>" & TAG_CMD_t_ora & "</CMD_t_ORA>" & ControlChars.NewLine
        End If

        ' The CMD_0 daily section has no firmware branch and always writes five rates.
        If (TAG_CMD_0 = 1) Then

            ' The five daily VAT values are numbered by index + 1, so IVA_5 uses
            ' aTAG_CMD_0_iva(4).
            STR_RESPONSE = STR_RESPONSE & "   <CMD_0_IVA_GIORNO>" & ControlChars.NewLine
            ' The daily VAT values are the only CMD_0 data wrapped in their own container. A
            ' reader finds them under CMD_0_IVA_GIORNO, not as direct children of RESPONSE.
            STR_RESPONSE = STR_RESPONSE & "      <IVA_1>" & aTAG_CMD_0_iva(0) & "</IVA_1>" & ControlChars.NewLine
            STR_RESPONSE = STR_RESPONSE & "      <IVA_2>" & aTAG_CMD_0_iva(1) & "</IVA_2>" & ControlChars.NewLine
            STR_RESPONSE = STR_RESPONSE & "      <IVA_3>" & aTAG_CMD_0_iva(2) & "</IVA_3>" & ControlChars.NewLine
            STR_RESPONSE = STR_RESPONSE & "      <IVA_4>" & aTAG_CMD_0_iva(3) & "</IVA_4>" & ControlChars.NewLine
            ' IVA_5 is the last value read from aTAG_CMD_0_iva. The array needs at least five
            ' elements, and any element past index 4 is never written.
            STR_RESPONSE = STR_RESPONSE & "      <IVA_5>" & aTAG_CMD_0_iva(4) & "</IVA_5>" & ControlChars.NewLine
            ' The daily VAT container closes here, before the thirteen scalar CMD_0 totals and
            ' counts are appended as direct children of RESPONSE.
            STR_RESPONSE = STR_RESPONSE & "   </CMD_0_IVA_GIORNO>" & ControlChars.NewLine

            ' From here the CMD_0 values are single tags outside the IVA container.
            STR_RESPONSE = STR_RESPONSE & "   <CMD_0_TOTALE_IVA_GIORNO>" & TAG_CMD_0_totivagiorno & "</CMD_0_TOTALE_IVA_GIORNO>" & ControlChars.NewLine
            ' The fiscal receipt number comes first, and its NF counterpart follows at once. Both
            ' are copied as stored, with no arithmetic or formatting.
            STR_RESPONSE = STR_RESPONSE & "   <CMD_0_NUMERO_SCONTRINO>" & TAG_CMD_0_numscontrino & "</CMD_0_NUMERO_SCONTRINO>" & ControlChars.NewLine
            STR_RESPONSE = STR_RESPONSE & "   <CMD_0_NUMERO_SCONTRINO_NF>" & TAG_CMD_0_numscontrinoNF & "</CMD_0_NUMERO_SCONTRINO_NF>" & ControlChars.NewLine
            ' The totals for empties, refunds and cancellations follow the receipt numbers as
            ' three plain tags, in that order.
            STR_RESPONSE = STR_RESPONSE & "   <CMD_0_TOTALE_VUOTI>" & TAG_CMD_0_totalevuoti & "</CMD_0_TOTALE_VUOTI>" & ControlChars.NewLine
            STR_RESPONSE = STR_RESPONSE & "   <CMD_0_TOTALE_RIMBORSATI>" & TAG_CMD_0_totalerimborsati & "</CMD_0_TOTALE_RIMBORSATI>" & ControlChars.NewLine
            STR_RESPONSE = STR_RESPONSE & "   <CMD_0_TOTALE_ANNULLATI>" & TAG_CMD_0_totaleannullati & "</CMD_0_TOTALE_ANNULLATI>" & ControlChars.NewLine
            ' Receipt, invoice and credit note totals come before their counts. The invoice and
            ' credit note counts follow later, so a value and its count are not next to each
            ' other.
            STR_RESPONSE = STR_RESPONSE & "   <CMD_0_TOTALE_SCONTRINI_FISCALI>" & TAG_CMD_0_totalescofiscali & "</CMD_0_TOTALE_SCONTRINI_FISCALI>" & ControlChars.NewLine
            STR_RESPONSE = STR_RESPONSE & "   <CMD_0_TOTALE_FATTURE>" & TAG_CMD_0_totalefatture & "</CMD_0_TOTALE_FATTURE>" & ControlChars.NewLine
            STR_RESPONSE = STR_RESPONSE & "   <CMD_0_TOTALE_NOTE_CREDITO>" & TAG_CMD_0_totalenotecredito & "</CMD_0_TOTALE_NOTE_CREDITO>" & ControlChars.NewLine
            ' The invoice and credit note counts appear only after all three document totals, in
            ' the same invoice-then-credit-note order as those totals.
            STR_RESPONSE = STR_RESPONSE & "   <CMD_0_NUMERO_FATTURE>" & TAG_CMD_0_numfatture & "</CMD_0_NUMERO_FATTURE>" & ControlChars.NewLine
            STR_RESPONSE = STR_RESPONSE & "   <CMD_0_NUMERO_NOTE_CREDITO>" & TAG_CMD_0_numnotecredito & "</CMD_0_NUMERO_NOTE_CREDITO>" & ControlChars.NewLine
            ' The daily cancellation document total and count close the CMD_0 section, total
            ' first. Together with the five rates, the section writes 5 + 13 = 18 value tags.
            STR_RESPONSE = STR_RESPONSE & "   <CMD_0_TOTALE_DOC_ANNULLO_GIORNALIERO>" & TAG_CMD_0_totdocannullo & "</CMD_0_TOTALE_DOC_ANNULLO_GIORNALIERO>" & ControlChars.NewLine
            STR_RESPONSE = STR_RESPONSE & "   <CMD_0_NUMERO_DOC_ANNULLO_GIORNALIERO>" & TAG_CMD_0_numdocannullo & "</CMD_0_NUMERO_DOC_ANNULLO_GIORNALIERO>" & ControlChars.NewLine

        End If

        ' The accumulator container always holds the first five rates, from aTAG_CMD_9_acciva
        ' indices 0 to 4.
        If (TAG_CMD_9 = 1) Then

            ' The container opens before the firmware test, so both firmware layouts share one
            ' wrapper. Only the number of ACC_IVA children differs.
            STR_RESPONSE = STR_RESPONSE & "   <CMD_9_ACCUMULATORI_IVA>" & ControlChars.NewLine
            STR_RESPONSE = STR_RESPONSE & "      <ACC_IVA_1>" & aTAG_CMD_9_acciva(0) & "</ACC_IVA_1>" & ControlChars.NewLine
            STR_RESPONSE = STR_RESPONSE & "      <ACC_IVA_2>" & aTAG_CMD_9_acciva(1) & "</ACC_IVA_2>" & ControlChars.NewLine
            STR_RESPONSE = STR_RESPONSE & "      <ACC_IVA_3>" & aTAG_CMD_9_acciva(2) & "</ACC_IVA_3>" & ControlChars.NewLine
            STR_RESPONSE = STR_RESPONSE & "      <ACC_IVA_4>" & aTAG_CMD_9_acciva(3) & "</ACC_IVA_4>" & ControlChars.NewLine
            ' ACC_IVA_5 is the last accumulator written on every firmware. On old firmware the
            ' container closes right after it, and aTAG_CMD_9_acciva is never read past index 4.
            STR_RESPONSE = STR_RESPONSE & "      <ACC_IVA_5>" & aTAG_CMD_9_acciva(4) & "</ACC_IVA_5>" & ControlChars.NewLine

            ' On new firmware seven more accumulators follow the first five. They come from a
            ' separate array, aTAG_CMD_9_acciv, so tag number = index + 6. For example, ACC_IVA_6
            ' is acciv(0) and ACC_IVA_12 is acciv(6).
            If (ModelloNewFW) Then

                ' aTAG_CMD_9_acciv needs at least seven elements when ModelloNewFW is set. On old
                ' firmware it is not read at all.
                STR_RESPONSE = STR_RESPONSE & "      <ACC_IVA_6>" & aTAG_CMD_9_acciv(0) & "</ACC_IVA_6>" & ControlChars.NewLine
                ' ACC_IVA_7 reads acciv(1), following the same index + 6 rule. Numbering continues
                ' from the first five without a gap, so a reader sees ACC_IVA_1 to ACC_IVA_12 in
                ' order.
                STR_RESPONSE = STR_RESPONSE & "      <ACC_IVA_7>" & aTAG_CMD_9_acciv(1) & "</ACC_IVA_7>" & ControlChars.NewLine
                STR_RESPONSE = STR_RESPONSE & "      <ACC_IVA_8>" & aTAG_CMD_9_acciv(2) & "</ACC_IVA_8>" & ControlChars.NewLine
                STR_RESPONSE = STR_RESPONSE & "      <ACC_IVA_9>" & aTAG_CMD_9_acciv(3) & "</ACC_IVA_9>" & ControlChars.NewLine
                ' ACC_IVA_10 reads acciv(4). Tags 6 to 12 all come from acciv, and acciva is never
                ' read past index 4 on either firmware.
                STR_RESPONSE = STR_RESPONSE & "      <ACC_IVA_10>" & aTAG_CMD_9_acciv(4) & "</ACC_IVA_10>" & ControlChars.NewLine
                STR_RESPONSE = STR_RESPONSE & "      <ACC_IVA_11>" & aTAG_CMD_9_acciv(5) & "</ACC_IVA_11>" & ControlChars.NewLine
                ' ACC_IVA_12 reads acciv(6), the highest index read from that array. Any element
                ' beyond it is ignored.
                STR_RESPONSE = STR_RESPONSE & "      <ACC_IVA_12>" & aTAG_CMD_9_acciv(6) & "</ACC_IVA_12>" & ControlChars.NewLine

            End If

            ' The container closes after the optional seven tags. On either firmware it then holds
            ' 5 or 12 accumulators.
            STR_RESPONSE = STR_RESPONSE & "   </CMD_9_ACCUMULATORI_IVA>" & ControlChars.NewLine

            ' After the container closes, the receipt number and the transaction total are written
            ' as direct children of RESPONSE. They are written on both firmwares, after the
            ' accumulators.
            STR_RESPONSE = STR_RESPONSE & "   <CMD_9_NUMERO_SCONTRINO>" & TAG_CMD_9_numscontrino & "</CMD_9_NUMERO_SCONTRINO>" & ControlChars.NewLine
            ' The transaction total is copied as stored and comes between the receipt number and
            ' the returns total. CMD_9 always closes with these three scalar tags.
            STR_RESPONSE = STR_RESPONSE & "   <CMD_9_TOTALE_TRANSAZIONI>" & TAG_CMD_9_totaletransazioni & "</CMD_9_TOTALE_TRANSAZIONI>" & ControlChars.NewLine
            ' The CMD_9_TOTALE_RESI tag takes its value from TAG_CMD_9_totalenotacredito.
            STR_RESPONSE = STR_RESPONSE & "   <CMD_9_TOTALE_RESI>" & TAG_CMD_9_totalenotacredito & "</CMD_9_TOTALE_RESI>" & ControlChars.NewLine

        End If

        ' Lottery file count and XML state are part of the CMD_X section, not a separate one.
        If (TAG_CMD_X = 1) Then
            ' The transaction type opens the CMD_X section. Every CMD_X tag is a plain child of
            ' RESPONSE with no container, and all eight are written whenever the flag is 1.
            STR_RESPONSE = STR_RESPONSE & "   <CMD_X_TIPO_TRANSAZIONE>" & TAG_CMD_X_tipotransazione & "</CMD_X_TIPO_TRANSAZIONE>" & ControlChars.NewLine
            ' The last receipt number comes first, then its NF variant. This is the same order as
            ' the two receipt numbers in CMD_0.
            STR_RESPONSE = STR_RESPONSE & "   <CMD_X_ULTIMO_NUMERO_SCONTRINO>" & TAG_CMD_X_ultimonumscontrino & "</CMD_X_ULTIMO_NUMERO_SCONTRINO>" & ControlChars.NewLine
            STR_RESPONSE = STR_RESPONSE & "   <CMD_X_ULTIMO_NUMERO_SCONTRINO_NF>" & TAG_CMD_X_ultimonumscontrinoNF & "</CMD_X_ULTIMO_NUMERO_SCONTRINO_NF>" & ControlChars.NewLine
            ' The last invoice number and the last credit note number follow the receipt numbers,
            ' invoice first. This is the same order as the invoice and credit note values
            ' elsewhere in this method.
            STR_RESPONSE = STR_RESPONSE & "   <CMD_X_ULTIMO_NUMERO_FATTURA>" & TAG_CMD_X_ultimonumfattura & "</CMD_X_ULTIMO_NUMERO_FATTURA>" & ControlChars.NewLine
            STR_RESPONSE = STR_RESPONSE & "   <CMD_X_ULTIMO_NUMERO_NOTA_CREDITO>" & TAG_CMD_X_ultimonumnotacredito & "</CMD_X_ULTIMO_NUMERO_NOTA_CREDITO>" & ControlChars.NewLine
            ' The invoice suffix is written after both last numbers rather than next to the
            ' invoice number. A reader that pairs them by position has to skip one tag.
            STR_RESPONSE = STR_RESPONSE & "   <CMD_X_SUFFISSO_FATTURA>" & TAG_CMD_X_suffissofattura & "</CMD_X_SUFFISSO_FATTURA>" & ControlChars.NewLine
            ' The CMD_X_NUMERO_FILE_LOTTERIA tag takes its value from
            ' TAG_CMD_X_numdocumentilotteria.
            STR_RESPONSE = STR_RESPONSE & "   <CMD_X_NUMERO_FILE_LOTTERIA>" & TAG_CMD_X_numdocumentilotteria & "</CMD_X_NUMERO_FILE_LOTTERIA>" & ControlChars.NewLine
            ' The lottery XML state is the last CMD_X tag and comes straight after the lottery
            ' file count.
            STR_RESPONSE = STR_RESPONSE & "   <CMD_X_STATO_XML_LOTTERIA>" & TAG_CMD_X_statoXMLlotteria & "</CMD_X_STATO_XML_LOTTERIA>" & ControlChars.NewLine
        End If

        ' These seven tags all describe the Z closure and appear together.
        If (TAG_CMD_i = 1) Then
            ' The Z closure date and time come first, then its number. All seven values are copied
            ' as stored, with no conversion.
            STR_RESPONSE = STR_RESPONSE & "   <CMD_i_Z_DATA>" & TAG_CMD_i_zdata & "</CMD_i_Z_DATA>" & ControlChars.NewLine
            STR_RESPONSE = STR_RESPONSE & "   <CMD_i_Z_ORA>" & TAG_CMD_i_zora & "</CMD_i_Z_ORA>" & ControlChars.NewLine
            ' The Z number sits between the time and the totals. It is written as stored, so any
            ' leading zeros in TAG_CMD_i_znumero are kept.
            STR_RESPONSE = STR_RESPONSE & "   <CMD_i_Z_NUMERO>" & TAG_CMD_i_znumero & "</CMD_i_Z_NUMERO>" & ControlChars.NewLine
            STR_RESPONSE = STR_RESPONSE & "   <CMD_i_Z_TOTALESCONTRINI>" & TAG_CMD_i_ztotalescontrini & "</CMD_i_Z_TOTALESCONTRINI>" & ControlChars.NewLine
            ' The grand total follows the receipts total and comes before the invoice and credit
            ' note totals.
            STR_RESPONSE = STR_RESPONSE & "   <CMD_i_Z_GRANTOTALE>" & TAG_CMD_i_zgrantotale & "</CMD_i_Z_GRANTOTALE>" & ControlChars.NewLine
            ' The tag name ends in the plural FATTURE while the field is TAG_CMD_i_ztotalefattura.
            ' A rename on either side has to keep this pairing.
            STR_RESPONSE = STR_RESPONSE & "   <CMD_i_Z_TOTALEFATTURE>" & TAG_CMD_i_ztotalefattura & "</CMD_i_Z_TOTALEFATTURE>" & ControlChars.NewLine
            ' The credit note total closes CMD_i. The tag name and the field name both use the
            ' singular NOTACREDITO.
            STR_RESPONSE = STR_RESPONSE & "   <CMD_i_Z_TOTALENOTACREDITO>" & TAG_CMD_i_ztotalenotacredito & "</CMD_i_Z_TOTALENOTACREDITO>" & ControlChars.NewLine
        End If

        ' Only the two ECR fields appear in this section.
        If (TAG_CMD_virgola = 1) Then
            ' The ECR state comes first, and the RT date follows as the second and last tag of the
            ' section.
            STR_RESPONSE = STR_RESPONSE & "   <CMD_virgola_ECR_STATO>" & TAG_CMD_virgola_ECRstato & "</CMD_virgola_ECR_STATO>" & ControlChars.NewLine
            ' The date is written as the stored string, with no date formatting applied in this
            ' method.
            STR_RESPONSE = STR_RESPONSE & "   <CMD_virgola_ECR_DATART>" & TAG_CMD_virgola_ECRdataRT & "</CMD_virgola_ECR_DATART>" & ControlChars.NewLine
        End If

        ' Four identification fields are written.
        If (TAG_CMD_a = 1) Then

            ' The serial number opens CMD_a, followed by the number, the model code and the
            ' version code, always all four together.
            STR_RESPONSE = STR_RESPONSE & "   <CMD_a_ECR_MATRICOLA>" & TAG_CMD_a_ECRmatricola & "</CMD_a_ECR_MATRICOLA>" & ControlChars.NewLine
            STR_RESPONSE = STR_RESPONSE & "   <CMD_a_ECR_NUMERO>" & TAG_CMD_a_ECRnumero & "</CMD_a_ECR_NUMERO>" & ControlChars.NewLine
            ' Model code and version code come last, in that order. Each is a plain child of
            ' RESPONSE.
            STR_RESPONSE = STR_RESPONSE & "   <CMD_a_ECR_CODICEMODELLO>" & TAG_CMD_a_ECRcodicemodello & "</CMD_a_ECR_CODICEMODELLO>" & ControlChars.NewLine
            STR_RESPONSE = STR_RESPONSE & "   <CMD_a_ECR_CODICEVERSIONE>" & TAG_CMD_a_ECRcodiceversione & "</CMD_a_ECR_CODICEVERSIONE>" & ControlChars.NewLine

        End If

        ' Firmware, protocol and capacity limits appear together under CMD_v.
        If (TAG_CMD_v = 1) Then
            ' The firmware and protocol versions come first in CMD_v, and the nine capacity limits
            ' follow them.
            STR_RESPONSE = STR_RESPONSE & "   <CMD_v_ECR_VERSIONEFW>" & TAG_CMD_v_ECRversioneFW & "</CMD_v_ECR_VERSIONEFW>" & ControlChars.NewLine
            STR_RESPONSE = STR_RESPONSE & "   <CMD_v_ECR_VERSIONEPROTOCOLLO>" & TAG_CMD_v_ECRversioneprotocollo & "</CMD_v_ECR_VERSIONEPROTOCOLLO>" & ControlChars.NewLine
            ' The limits run keys, PLU, departments, payments, customers, discount/markup, header
            ' lines, categories and columns. A reader matching by position has to keep this order.
            STR_RESPONSE = STR_RESPONSE & "   <CMD_v_ECR_MASSIMOCHIAVI>" & TAG_CMD_v_ECRmassimochiavi & "</CMD_v_ECR_MASSIMOCHIAVI>" & ControlChars.NewLine
            STR_RESPONSE = STR_RESPONSE & "   <CMD_v_ECR_MASSIMOPLU>" & TAG_CMD_v_ECRmassimoplu & "</CMD_v_ECR_MASSIMOPLU>" & ControlChars.NewLine
            STR_RESPONSE = STR_RESPONSE & "   <CMD_v_ECR_MASSIMOREPARTI>" & TAG_CMD_v_ECRmassimoreparti & "</CMD_v_ECR_MASSIMOREPARTI>" & ControlChars.NewLine
            STR_RESPONSE = STR_RESPONSE & "   <CMD_v_ECR_MASSIMOPAGAMENTI>" & TAG_CMD_v_ECRmassimopagamenti & "</CMD_v_ECR_MASSIMOPAGAMENTI>" & ControlChars.NewLine
            STR_RESPONSE = STR_RESPONSE & "   <CMD_v_ECR_MASSIMOCLIENTI>" & TAG_CMD_v_ECRmassimoclienti & "</CMD_v_ECR_MASSIMOCLIENTI>" & ControlChars.NewLine
            STR_RESPONSE = STR_RESPONSE & "   <CMD_v_ECR_MASSIMODISCMARKUP>" & TAG_CMD_v_ECRmassimodiscmarkup & "</CMD_v_ECR_MASSIMODISCMARKUP>" & ControlChars.NewLine
            ' The tag name is MASSIMOHEADERLINEE while the field is
            ' TAG_CMD_v_ECRmassimoheaderline. A rename on either side has to keep this pairing.
            STR_RESPONSE = STR_RESPONSE & "   <CMD_v_ECR_MASSIMOHEADERLINEE>" & TAG_CMD_v_ECRmassimoheaderline & "</CMD_v_ECR_MASSIMOHEADERLINEE>" & ControlChars.NewLine
            STR_RESPONSE = STR_RESPONSE & "   <CMD_v_ECR_MASSIMOCATEGORIE>" & TAG_CMD_v_ECRmassimocategorie & "</CMD_v_ECR_MASSIMOCATEGORIE>" & ControlChars.NewLine
            STR_RESPONSE = STR_RESPONSE & "   <CMD_v_ECR_MASSIMOCOLONNE>" & TAG_CMD_v_ECRmassimocolonne & "</CMD_v_ECR_MASSIMOCOLONNE>" & ControlChars.NewLine
            ' The fiscal firmware version is written last, after all nine limits, rather than next
            ' to the other two versions at the top of the section. CMD_v writes twelve tags in
            ' all.
            STR_RESPONSE = STR_RESPONSE & "   <CMD_v_ECR_VERSIONEFWFISCALE>" & TAG_CMD_v_ECRVersioneFWfiscale & "</CMD_v_ECR_VERSIONEFWFISCALE>" & ControlChars.NewLine
        End If

        ' The department fields here come in a different order from the CMD_2PUNTI section below.
        ' In this section CATEGORIA comes after the accumulated totals.
        If (TAG_CMD_d = 1) Then
            ' The number, description and VAT rate open the department record, the same three
            ' positions as in CMD_2PUNTI.
            STR_RESPONSE = STR_RESPONSE & "   <CMD_d_DPT_NUMERO>" & TAG_CMD_d_DPTnumero & "</CMD_d_DPT_NUMERO>" & ControlChars.NewLine
            STR_RESPONSE = STR_RESPONSE & "   <CMD_d_DPT_DESCRIZIONE>" & TAG_CMD_d_DPTdescrizione & "</CMD_d_DPT_DESCRIZIONE>" & ControlChars.NewLine
            STR_RESPONSE = STR_RESPONSE & "   <CMD_d_DPT_ALIQUOTAIVA>" & TAG_CMD_d_DPTaliquotaiva & "</CMD_d_DPT_ALIQUOTAIVA>" & ControlChars.NewLine
            ' In this section the flags come right after the VAT rate, before any price. In
            ' CMD_2PUNTI they come only after all three prices.
            STR_RESPONSE = STR_RESPONSE & "   <CMD_d_DPT_FLAGSETTING>" & TAG_CMD_d_DPTflagsetting & "</CMD_d_DPT_FLAGSETTING>" & ControlChars.NewLine
            STR_RESPONSE = STR_RESPONSE & "   <CMD_d_DPT_PREZZO>" & TAG_CMD_d_DPTprezzo & "</CMD_d_DPT_PREZZO>" & ControlChars.NewLine
            STR_RESPONSE = STR_RESPONSE & "   <CMD_d_DPT_MAXPREZZO>" & TAG_CMD_d_DPTmaxprezzo & "</CMD_d_DPT_MAXPREZZO>" & ControlChars.NewLine
            ' The four sales fields, current quantity, sales total, accumulated quantity and
            ' accumulated total, keep this relative order in both department sections. Here they
            ' take positions 7 to 10.
            STR_RESPONSE = STR_RESPONSE & "   <CMD_d_DPT_QTAVENDUTACORRENTE>" & TAG_CMD_d_DPTqtavendutacorrente & "</CMD_d_DPT_QTAVENDUTACORRENTE>" & ControlChars.NewLine
            STR_RESPONSE = STR_RESPONSE & "   <CMD_d_DPT_TOTALEVENDITE>" & TAG_CMD_d_DPTtotalevendite & "</CMD_d_DPT_TOTALEVENDITE>" & ControlChars.NewLine
            STR_RESPONSE = STR_RESPONSE & "   <CMD_d_DPT_QTAVENDUTAACCUMULATA>" & TAG_CMD_d_DPTqtavendutaaccumulata & "</CMD_d_DPT_QTAVENDUTAACCUMULATA>" & ControlChars.NewLine
            STR_RESPONSE = STR_RESPONSE & "   <CMD_d_DPT_TOTALEVENDITEACCUMULATO>" & TAG_CMD_d_DPTtotalevenditeaccumulato & "</CMD_d_DPT_TOTALEVENDITEACCUMULATO>" & ControlChars.NewLine
            STR_RESPONSE = STR_RESPONSE & "   <CMD_d_DPT_CATEGORIA>" & TAG_CMD_d_DPTcategoria & "</CMD_d_DPT_CATEGORIA>" & ControlChars.NewLine
            ' The second price comes only near the end here, after the category. In CMD_2PUNTI it
            ' sits between the maximum price and the flags.
            STR_RESPONSE = STR_RESPONSE & "   <CMD_d_DPT_SECONDOPREZZO>" & TAG_CMD_d_DPTsecondoprezzo & "</CMD_d_DPT_SECONDOPREZZO>" & ControlChars.NewLine
            ' The exemption nature closes the record in both department sections, which gives a
            ' section thirteen tags in all.
            STR_RESPONSE = STR_RESPONSE & "   <CMD_d_DPT_NATURAESENZIONE>" & TAG_CMD_d_DPTnaturaesenzione & "</CMD_d_DPT_NATURAESENZIONE>" & ControlChars.NewLine
        End If

        ' The same department fields are written under the CMD_2PUNTI prefix in their own order.
        ' CATEGORIA comes right after the VAT rate, and the second price comes before the flags.
        ' Each section's order has to be kept on its own.
        If (TAG_CMD_2PUNTI = 1) Then
            ' CMD_2PUNTI reads its own TAG_CMD_2PUNTI fields, separate from the CMD_d ones. Both
            ' sections can appear in one reply, each with its own values.
            STR_RESPONSE = STR_RESPONSE & "   <CMD_2PUNTI_DPT_NUMERO>" & TAG_CMD_2PUNTI_DPTnumero & "</CMD_2PUNTI_DPT_NUMERO>" & ControlChars.NewLine
            STR_RESPONSE = STR_RESPONSE & "   <CMD_2PUNTI_DPT_DESCRIZIONE>" & TAG_CMD_2PUNTI_DPTdescrizione & "</CMD_2PUNTI_DPT_DESCRIZIONE>" & ControlChars.NewLine
            STR_RESPONSE = STR_RESPONSE & "   <CMD_2PUNTI_DPT_ALIQUOTAIVA>" & TAG_CMD_2PUNTI_DPTaliquotaiva & "</CMD_2PUNTI_DPT_ALIQUOTAIVA>" & ControlChars.NewLine
            STR_RESPONSE = STR_RESPONSE & "   <CMD_2PUNTI_DPT_CATEGORIA>" & TAG_CMD_2PUNTI_DPTcategoria & "</CMD_2PUNTI_DPT_CATEGORIA>" & ControlChars.NewLine
            ' Price and maximum price sit at positions 5 and 6 in both department sections, even
            ' though the tags around them differ.
            STR_RESPONSE = STR_RESPONSE & "   <CMD_2PUNTI_DPT_PREZZO>" & TAG_CMD_2PUNTI_DPTprezzo & "</CMD_2PUNTI_DPT_PREZZO>" & ControlChars.NewLine
            STR_RESPONSE = STR_RESPONSE & "   <CMD_2PUNTI_DPT_MAXPREZZO>" & TAG_CMD_2PUNTI_DPTmaxprezzo & "</CMD_2PUNTI_DPT_MAXPREZZO>" & ControlChars.NewLine
            STR_RESPONSE = STR_RESPONSE & "   <CMD_2PUNTI_DPT_SECONDOPREZZO>" & TAG_CMD_2PUNTI_DPTsecondoprezzo & "</CMD_2PUNTI_DPT_SECONDOPREZZO>" & ControlChars.NewLine
            STR_RESPONSE = STR_RESPONSE & "   <CMD_2PUNTI_DPT_FLAGSETTING>" & TAG_CMD_2PUNTI_DPTflagsetting & "</CMD_2PUNTI_DPT_FLAGSETTING>" & ControlChars.NewLine
            ' The four sales fields keep their CMD_d order but sit two places later here, at
            ' positions 9 to 12, because the category and second price come earlier.
            STR_RESPONSE = STR_RESPONSE & "   <CMD_2PUNTI_DPT_QTAVENDUTACORRENTE>" & TAG_CMD_2PUNTI_DPTqtavendutacorrente & "</CMD_2PUNTI_DPT_QTAVENDUTACORRENTE>" & ControlChars.NewLine
            STR_RESPONSE = STR_RESPONSE & "   <CMD_2PUNTI_DPT_TOTALEVENDITE>" & TAG_CMD_2PUNTI_DPTtotalevendite & "</CMD_2PUNTI_DPT_TOTALEVENDITE>" & ControlChars.NewLine
            STR_RESPONSE = STR_RESPONSE & "   <CMD_2PUNTI_DPT_QTAVENDUTAACCUMULATA>" & TAG_CMD_2PUNTI_DPTqtavendutaaccumulata & "</CMD_2PUNTI_DPT_QTAVENDUTAACCUMULATA>" & ControlChars.NewLine
            STR_RESPONSE = STR_RESPONSE & "   <CMD_2PUNTI_DPT_TOTALEVENDITEACCUMULATO>" & TAG_CMD_2PUNTI_DPTtotalevenditeaccumulato & "</CMD_2PUNTI_DPT_TOTALEVENDITEACCUMULATO>" & ControlChars.NewLine
            ' The exemption nature is the last tag, matching CMD_d. Apart from positions 1 to 3,
            ' this last position and positions 5 and 6 are the only ones the two layouts share.
            STR_RESPONSE = STR_RESPONSE & "   <CMD_2PUNTI_DPT_NATURAESENZIONE>" & TAG_CMD_2PUNTI_DPTnaturaesenzione & "</CMD_2PUNTI_DPT_NATURAESENZIONE>" & ControlChars.NewLine
        End If

        ' The payment record is written as nine plain tags, with no container. Its order is code,
        ' descriptions, comment, discount/markup code, state/type, active comment, flags and
        ' total.
        If (TAG_CMD_GRAFFA = 1) Then
            ' The payment code tag takes its value from TAG_CMD_GRAFFA_numero.
            STR_RESPONSE = STR_RESPONSE & "   <CMD_GRAFFA_CODICEPAGAMENTO>" & TAG_CMD_GRAFFA_numero & "</CMD_GRAFFA_CODICEPAGAMENTO>" & ControlChars.NewLine
            ' The long description comes before the short one, and the free comment follows both.
            STR_RESPONSE = STR_RESPONSE & "   <CMD_GRAFFA_DESCRIZIONE>" & TAG_CMD_GRAFFA_descrizione & "</CMD_GRAFFA_DESCRIZIONE>" & ControlChars.NewLine
            STR_RESPONSE = STR_RESPONSE & "   <CMD_GRAFFA_DESCRIZIONEBREVE>" & TAG_CMD_GRAFFA_descrizionebreve & "</CMD_GRAFFA_DESCRIZIONEBREVE>" & ControlChars.NewLine
            STR_RESPONSE = STR_RESPONSE & "   <CMD_GRAFFA_COMMENTO>" & TAG_CMD_GRAFFA_commento & "</CMD_GRAFFA_COMMENTO>" & ControlChars.NewLine
            ' The discount/markup code and the state/type tag sit between the comment and the
            ' active-comment value.
            STR_RESPONSE = STR_RESPONSE & "   <CMD_GRAFFA_CODICEDISCOUNTMARKUP>" & TAG_CMD_GRAFFA_codicediscountmarkup & "</CMD_GRAFFA_CODICEDISCOUNTMARKUP>" & ControlChars.NewLine
            STR_RESPONSE = STR_RESPONSE & "   <CMD_GRAFFA_STATO_TIPO>" & TAG_CMD_GRAFFA_stato_tipo & "</CMD_GRAFFA_STATO_TIPO>" & ControlChars.NewLine
            STR_RESPONSE = STR_RESPONSE & "   <CMD_GRAFFA_COMMENTOATTIVO>" & TAG_CMD_GRAFFA_commentoattivo & "</CMD_GRAFFA_COMMENTOATTIVO>" & ControlChars.NewLine
            ' The flags come just before the payment total, and the total is always the last
            ' GRAFFA tag.
            STR_RESPONSE = STR_RESPONSE & "   <CMD_GRAFFA_FLAGS>" & TAG_CMD_GRAFFA_flags & "</CMD_GRAFFA_FLAGS>" & ControlChars.NewLine
            STR_RESPONSE = STR_RESPONSE & "   <CMD_GRAFFA_TOTALEPAGAMENTO>" & TAG_CMD_GRAFFA_totalepagamento & "</CMD_GRAFFA_TOTALEPAGAMENTO>" & ControlChars.NewLine
        End If

        ' Each of the four counters becomes one tag.
        If (TAG_CMD_z2 = 1) Then
            ' The EJ number opens CMD_z2, followed by the receipt, invoice and credit note
            ' numbers, always all four.
            STR_RESPONSE = STR_RESPONSE & "   <CMD_z2_NUMEROEJ>" & TAG_CMD_z2_numeroEJ & "</CMD_z2_NUMEROEJ>" & ControlChars.NewLine
            STR_RESPONSE = STR_RESPONSE & "   <CMD_z2_NUMEROSCONTRINO>" & TAG_CMD_z2_numeroscontrino & "</CMD_z2_NUMEROSCONTRINO>" & ControlChars.NewLine
            STR_RESPONSE = STR_RESPONSE & "   <CMD_z2_NUMEROFATTURA>" & TAG_CMD_z2_numerofattura & "</CMD_z2_NUMEROFATTURA>" & ControlChars.NewLine
            ' The credit note number is last, so the invoice number always comes directly before
            ' it.
            STR_RESPONSE = STR_RESPONSE & "   <CMD_z2_NUMERONOTACREDITO>" & TAG_CMD_z2_numeronotacredito & "</CMD_z2_NUMERONOTACREDITO>" & ControlChars.NewLine
        End If

        ' All five tags come from one closure record.
        If (TAG_CMD_z3 = 1) Then
            ' The reset number opens CMD_z3, followed by its date and state, then the transmission
            ' date and transmission ID.
            STR_RESPONSE = STR_RESPONSE & "   <CMD_z3_NUMEROAZZERAMENTO>" & TAG_CMD_z3_numeroazzeramento & "</CMD_z3_NUMEROAZZERAMENTO>" & ControlChars.NewLine
            STR_RESPONSE = STR_RESPONSE & "   <CMD_z3_DATAAZZERAMENTO>" & TAG_CMD_z3_dataazzeramento & "</CMD_z3_DATAAZZERAMENTO>" & ControlChars.NewLine
            STR_RESPONSE = STR_RESPONSE & "   <CMD_z3_STATOAZZERAMENTO>" & TAG_CMD_z3_statoazzeramento & "</CMD_z3_STATOAZZERAMENTO>" & ControlChars.NewLine
            ' The transmission date and ID come after the reset's own date and state. The ID
            ' closes the section.
            STR_RESPONSE = STR_RESPONSE & "   <CMD_z3_DATATRASMISSIONE>" & TAG_CMD_z3_datatrasmissione & "</CMD_z3_DATATRASMISSIONE>" & ControlChars.NewLine
            STR_RESPONSE = STR_RESPONSE & "   <CMD_z3_IDTRASMISSIONE>" & TAG_CMD_z3_IDtrasmissione & "</CMD_z3_IDTRASMISSIONE>" & ControlChars.NewLine
        End If

        ' The section starts with the next Z number, then the five VAT rates, then the six
        ' exemption totals.
        If (TAG_CMD_0_1 = 1) Then
            ' The next Z number is written once, before any per-rate tag. It comes from
            ' TAG_CMD_0_1_nextZ, not from any array.
            STR_RESPONSE = STR_RESPONSE & "   <CMD_0_1_PROSSIMOAZZERAMENTO>" & TAG_CMD_0_1_nextZ & "</CMD_0_1_PROSSIMOAZZERAMENTO>" & ControlChars.NewLine

            ' The five rates are interleaved. Each rate writes net sales, VAT on sales, net RM and
            ' net ANN before the next rate begins. Tag rate number = array index + 1, so VAT3 uses
            ' index 2. Only the sales line has a VAT amount tag.
            STR_RESPONSE = STR_RESPONSE & "   <CMD_0_1_NET_AMOUNT_VAT1_SALES>" & aTAG_CMD_0_1_NetAmount(0) & "</CMD_0_1_NET_AMOUNT_VAT1_SALES>" & ControlChars.NewLine
            STR_RESPONSE = STR_RESPONSE & "   <CMD_0_1_VAT_AMOUNT_VAT1_SALES>" & aTAG_CMD_0_1_VatAmount(0) & "</CMD_0_1_VAT_AMOUNT_VAT1_SALES>" & ControlChars.NewLine
            STR_RESPONSE = STR_RESPONSE & "   <CMD_0_1_NET_AMOUNT_VAT1_RM>" & aTAG_CMD_0_1_NetAmountRM(0) & "</CMD_0_1_NET_AMOUNT_VAT1_RM>" & ControlChars.NewLine
            STR_RESPONSE = STR_RESPONSE & "   <CMD_0_1_NET_AMOUNT_VAT1_ANN>" & aTAG_CMD_0_1_NetAmountANN(0) & "</CMD_0_1_NET_AMOUNT_VAT1_ANN>" & ControlChars.NewLine
            ' The VAT2 block begins here. Each rate writes four tags, so the five rates give 5 × 4
            ' = 20 tags.
            STR_RESPONSE = STR_RESPONSE & "   <CMD_0_1_NET_AMOUNT_VAT2_SALES>" & aTAG_CMD_0_1_NetAmount(1) & "</CMD_0_1_NET_AMOUNT_VAT2_SALES>" & ControlChars.NewLine
            STR_RESPONSE = STR_RESPONSE & "   <CMD_0_1_VAT_AMOUNT_VAT2_SALES>" & aTAG_CMD_0_1_VatAmount(1) & "</CMD_0_1_VAT_AMOUNT_VAT2_SALES>" & ControlChars.NewLine
            STR_RESPONSE = STR_RESPONSE & "   <CMD_0_1_NET_AMOUNT_VAT2_RM>" & aTAG_CMD_0_1_NetAmountRM(1) & "</CMD_0_1_NET_AMOUNT_VAT2_RM>" & ControlChars.NewLine
            STR_RESPONSE = STR_RESPONSE & "   <CMD_0_1_NET_AMOUNT_VAT2_ANN>" & aTAG_CMD_0_1_NetAmountANN(1) & "</CMD_0_1_NET_AMOUNT_VAT2_ANN>" & ControlChars.NewLine
            ' VAT3 reads index 2 from each of the four arrays. A mismatched index in a single tag
            ' would mix values from two rates, and nothing in the output would show it.
            STR_RESPONSE = STR_RESPONSE & "   <CMD_0_1_NET_AMOUNT_VAT3_SALES>" & aTAG_CMD_0_1_NetAmount(2) & "</CMD_0_1_NET_AMOUNT_VAT3_SALES>" & ControlChars.NewLine
            STR_RESPONSE = STR_RESPONSE & "   <CMD_0_1_VAT_AMOUNT_VAT3_SALES>" & aTAG_CMD_0_1_VatAmount(2) & "</CMD_0_1_VAT_AMOUNT_VAT3_SALES>" & ControlChars.NewLine
            STR_RESPONSE = STR_RESPONSE & "   <CMD_0_1_NET_AMOUNT_VAT3_RM>" & aTAG_CMD_0_1_NetAmountRM(2) & "</CMD_0_1_NET_AMOUNT_VAT3_RM>" & ControlChars.NewLine
            STR_RESPONSE = STR_RESPONSE & "   <CMD_0_1_NET_AMOUNT_VAT3_ANN>" & aTAG_CMD_0_1_NetAmountANN(2) & "</CMD_0_1_NET_AMOUNT_VAT3_ANN>" & ControlChars.NewLine
            ' VAT4 reads index 3 of NetAmount, VatAmount, NetAmountRM and NetAmountANN, in the
            ' same four-tag order as every other rate.
            STR_RESPONSE = STR_RESPONSE & "   <CMD_0_1_NET_AMOUNT_VAT4_SALES>" & aTAG_CMD_0_1_NetAmount(3) & "</CMD_0_1_NET_AMOUNT_VAT4_SALES>" & ControlChars.NewLine
            STR_RESPONSE = STR_RESPONSE & "   <CMD_0_1_VAT_AMOUNT_VAT4_SALES>" & aTAG_CMD_0_1_VatAmount(3) & "</CMD_0_1_VAT_AMOUNT_VAT4_SALES>" & ControlChars.NewLine
            STR_RESPONSE = STR_RESPONSE & "   <CMD_0_1_NET_AMOUNT_VAT4_RM>" & aTAG_CMD_0_1_NetAmountRM(3) & "</CMD_0_1_NET_AMOUNT_VAT4_RM>" & ControlChars.NewLine
            STR_RESPONSE = STR_RESPONSE & "   <CMD_0_1_NET_AMOUNT_VAT4_ANN>" & aTAG_CMD_0_1_NetAmountANN(3) & "</CMD_0_1_NET_AMOUNT_VAT4_ANN>" & ControlChars.NewLine
            STR_RESPONSE = STR_RESPONSE & "   <CMD_0_1_NET_AMOUNT_VAT5_SALES>" & aTAG_CMD_0_1_NetAmount(4) & "</CMD_0_1_NET_AMOUNT_VAT5_SALES>" & ControlChars.NewLine
            STR_RESPONSE = STR_RESPONSE & "   <CMD_0_1_VAT_AMOUNT_VAT5_SALES>" & aTAG_CMD_0_1_VatAmount(4) & "</CMD_0_1_VAT_AMOUNT_VAT5_SALES>" & ControlChars.NewLine
            STR_RESPONSE = STR_RESPONSE & "   <CMD_0_1_NET_AMOUNT_VAT5_RM>" & aTAG_CMD_0_1_NetAmountRM(4) & "</CMD_0_1_NET_AMOUNT_VAT5_RM>" & ControlChars.NewLine
            ' VAT5 ANN is the last per-rate tag, and the exemption trios follow directly after it.
            STR_RESPONSE = STR_RESPONSE & "   <CMD_0_1_NET_AMOUNT_VAT5_ANN>" & aTAG_CMD_0_1_NetAmountANN(4) & "</CMD_0_1_NET_AMOUNT_VAT5_ANN>" & ControlChars.NewLine

            ' After the VAT rates come six exemption totals, N1 to N6, from indices 0 to 5. The
            ' TotalSales, TotalRM and TotalANN arrays each need six elements, while the NetAmount
            ' arrays need only five.
            STR_RESPONSE = STR_RESPONSE & "   <CMD_0_1_TOTAL_N1_SALES>" & aTAG_CMD_0_1_TotalSales(0) & "</CMD_0_1_TOTAL_N1_SALES>" & ControlChars.NewLine
            ' Each exemption writes SALES, RM and ANN in that order, from the same index in three
            ' arrays, so N1 reads index 0 of all three.
            STR_RESPONSE = STR_RESPONSE & "   <CMD_0_1_TOTAL_N1_RM>" & aTAG_CMD_0_1_TotalRM(0) & "</CMD_0_1_TOTAL_N1_RM>" & ControlChars.NewLine
            STR_RESPONSE = STR_RESPONSE & "   <CMD_0_1_TOTAL_N1_ANN>" & aTAG_CMD_0_1_TotalANN(0) & "</CMD_0_1_TOTAL_N1_ANN>" & ControlChars.NewLine

            ' N2 reads index 1 of TotalSales, TotalRM and TotalANN. The blank lines in the code
            ' separate the trios but add nothing to the output.
            STR_RESPONSE = STR_RESPONSE & "   <CMD_0_1_TOTAL_N2_SALES>" & aTAG_CMD_0_1_TotalSales(1) & "</CMD_0_1_TOTAL_N2_SALES>" & ControlChars.NewLine
            STR_RESPONSE = STR_RESPONSE & "   <CMD_0_1_TOTAL_N2_RM>" & aTAG_CMD_0_1_TotalRM(1) & "</CMD_0_1_TOTAL_N2_RM>" & ControlChars.NewLine
            STR_RESPONSE = STR_RESPONSE & "   <CMD_0_1_TOTAL_N2_ANN>" & aTAG_CMD_0_1_TotalANN(1) & "</CMD_0_1_TOTAL_N2_ANN>" & ControlChars.NewLine

            ' N3 reads index 2 of all three arrays.
            STR_RESPONSE = STR_RESPONSE & "   <CMD_0_1_TOTAL_N3_SALES>" & aTAG_CMD_0_1_TotalSales(2) & "</CMD_0_1_TOTAL_N3_SALES>" & ControlChars.NewLine
            STR_RESPONSE = STR_RESPONSE & "   <CMD_0_1_TOTAL_N3_RM>" & aTAG_CMD_0_1_TotalRM(2) & "</CMD_0_1_TOTAL_N3_RM>" & ControlChars.NewLine
            STR_RESPONSE = STR_RESPONSE & "   <CMD_0_1_TOTAL_N3_ANN>" & aTAG_CMD_0_1_TotalANN(2) & "</CMD_0_1_TOTAL_N3_ANN>" & ControlChars.NewLine

            ' N4 reads index 3. Exemption numbers are index + 1 here, the same rule as for the VAT
            ' rates above.
            STR_RESPONSE = STR_RESPONSE & "   <CMD_0_1_TOTAL_N4_SALES>" & aTAG_CMD_0_1_TotalSales(3) & "</CMD_0_1_TOTAL_N4_SALES>" & ControlChars.NewLine
            STR_RESPONSE = STR_RESPONSE & "   <CMD_0_1_TOTAL_N4_RM>" & aTAG_CMD_0_1_TotalRM(3) & "</CMD_0_1_TOTAL_N4_RM>" & ControlChars.NewLine
            STR_RESPONSE = STR_RESPONSE & "   <CMD_0_1_TOTAL_N4_ANN>" & aTAG_CMD_0_1_TotalANN(3) & "</CMD_0_1_TOTAL_N4_ANN>" & ControlChars.NewLine

            ' N5 reads index 4 of all three arrays.
            STR_RESPONSE = STR_RESPONSE & "   <CMD_0_1_TOTAL_N5_SALES>" & aTAG_CMD_0_1_TotalSales(4) & "</CMD_0_1_TOTAL_N5_SALES>" & ControlChars.NewLine
            STR_RESPONSE = STR_RESPONSE & "   <CMD_0_1_TOTAL_N5_RM>" & aTAG_CMD_0_1_TotalRM(4) & "</CMD_0_1_TOTAL_N5_RM>" & ControlChars.NewLine
            STR_RESPONSE = STR_RESPONSE & "   <CMD_0_1_TOTAL_N5_ANN>" & aTAG_CMD_0_1_TotalANN(4) & "</CMD_0_1_TOTAL_N5_ANN>" & ControlChars.NewLine

            ' N6 reads index 5, the highest index in this section. CMD_0_1 writes 1 + 20 + 18 = 39
            ' tags in all.
            STR_RESPONSE = STR_RESPONSE & "   <CMD_0_1_TOTAL_N6_SALES>" & aTAG_CMD_0_1_TotalSales(5) & "</CMD_0_1_TOTAL_N6_SALES>" & ControlChars.NewLine
            STR_RESPONSE = STR_RESPONSE & "   <CMD_0_1_TOTAL_N6_RM>" & aTAG_CMD_0_1_TotalRM(5) & "</CMD_0_1_TOTAL_N6_RM>" & ControlChars.NewLine
            STR_RESPONSE = STR_RESPONSE & "   <CMD_0_1_TOTAL_N6_ANN>" & aTAG_CMD_0_1_TotalANN(5) & "</CMD_0_1_TOTAL_N6_ANN>" & ControlChars.NewLine

        End If

        ' Old and new firmware give different layouts. Old firmware writes a variable list of
        ' typed entries. New firmware writes 12 fixed, numbered rate blocks.
        If (TAG_CMD_0_2 = 1) Then

            ' ModelloNewFW is tested in three sections: CMD_9, CMD_0_2 and CMD_0_3. Here and in
            ' CMD_0_3 it is negated, so old firmware takes the first branch.
            If (Not (ModelloNewFW)) Then

                ' AZZERAMENTO is written in both firmware branches, so it is the one CMD_0_2 tag a
                ' reader can count on either way.
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_AZZERAMENTO>" & TAG_CMD_0_2_Z & "</CMD_0_2_AZZERAMENTO>" & ControlChars.NewLine

                ' Slot 0 is compared against every label the firmware can return. Trim and ToUpper
                ' make the match ignore case and surrounding spaces, so " v1 " matches V1, and the
                ' tag always gets the upper-case literal. Trim throws if the element is Nothing,
                ' and that exception is raised outside the Try below. Each aTAG_CMD_0_2_tipo
                ' element from 0 to 11 must therefore hold a string.
                If aTAG_CMD_0_2_tipo(0).Trim.ToUpper = "V1" Then
                    ' Only the V1 to V5 labels carry an IMPOSTA tag. N1 to N6 and VE write the
                    ' type alone.
                    STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_TIPO>V1</CMD_0_2_TIPO>" & ControlChars.NewLine
                    ' IMPOSTA for slot 0 always reads aTAG_CMD_0_2_imposta(0), whichever V label
                    ' matched. The five V branches differ only in the literal written into TIPO.
                    STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IMPOSTA>" & aTAG_CMD_0_2_imposta(0) & "</CMD_0_2_IMPOSTA>" & ControlChars.NewLine
                ElseIf aTAG_CMD_0_2_tipo(0).Trim.ToUpper = "V2" Then
                    STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_TIPO>V2</CMD_0_2_TIPO>" & ControlChars.NewLine
                    ' The V2 branch for slot 0 writes the same tags as V1. Only the TIPO text
                    ' changes, and the label always comes out in upper case whatever case it was
                    ' stored in.
                    STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IMPOSTA>" & aTAG_CMD_0_2_imposta(0) & "</CMD_0_2_IMPOSTA>" & ControlChars.NewLine
                ElseIf aTAG_CMD_0_2_tipo(0).Trim.ToUpper = "V3" Then
                    STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_TIPO>V3</CMD_0_2_TIPO>" & ControlChars.NewLine
                    STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IMPOSTA>" & aTAG_CMD_0_2_imposta(0) & "</CMD_0_2_IMPOSTA>" & ControlChars.NewLine
                ElseIf aTAG_CMD_0_2_tipo(0).Trim.ToUpper = "V4" Then
                    STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_TIPO>V4</CMD_0_2_TIPO>" & ControlChars.NewLine
                    STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IMPOSTA>" & aTAG_CMD_0_2_imposta(0) & "</CMD_0_2_IMPOSTA>" & ControlChars.NewLine
                ElseIf aTAG_CMD_0_2_tipo(0).Trim.ToUpper = "V5" Then
                    STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_TIPO>V5</CMD_0_2_TIPO>" & ControlChars.NewLine
                    STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IMPOSTA>" & aTAG_CMD_0_2_imposta(0) & "</CMD_0_2_IMPOSTA>" & ControlChars.NewLine
                ElseIf aTAG_CMD_0_2_tipo(0).Trim.ToUpper = "N1" Then
                    ' An N label writes only TIPO here, and the amount tags after the chain still
                    ' follow for slot 0.
                    STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_TIPO>N1</CMD_0_2_TIPO>" & ControlChars.NewLine
                ElseIf aTAG_CMD_0_2_tipo(0).Trim.ToUpper = "N2" Then
                    STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_TIPO>N2</CMD_0_2_TIPO>" & ControlChars.NewLine
                ElseIf aTAG_CMD_0_2_tipo(0).Trim.ToUpper = "N3" Then
                    STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_TIPO>N3</CMD_0_2_TIPO>" & ControlChars.NewLine
                ElseIf aTAG_CMD_0_2_tipo(0).Trim.ToUpper = "N4" Then
                    STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_TIPO>N4</CMD_0_2_TIPO>" & ControlChars.NewLine
                ElseIf aTAG_CMD_0_2_tipo(0).Trim.ToUpper = "N5" Then
                    STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_TIPO>N5</CMD_0_2_TIPO>" & ControlChars.NewLine
                ElseIf aTAG_CMD_0_2_tipo(0).Trim.ToUpper = "N6" Then
                    STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_TIPO>N6</CMD_0_2_TIPO>" & ControlChars.NewLine
                ElseIf aTAG_CMD_0_2_tipo(0).Trim.ToUpper = "VE" Then
                    ' VE is the last label tested. If the slot 0 label matches none of the eleven
                    ' codes, no TIPO tag is written, but the nine amount tags below are still
                    ' written. A reader then finds slot 0's amounts with no type in front of them.
                    STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_TIPO>VE</CMD_0_2_TIPO>" & ControlChars.NewLine
                End If
                ' The amount fields of slot 0 are written whatever label slot 0 had. The reader
                ' has to take their type from the TIPO tag just before them.
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_AMMONTARE>" & aTAG_CMD_0_2_ammontare(0) & "</CMD_0_2_AMMONTARE>" & ControlChars.NewLine
                ' Slot 0's nine amount tags all read index 0. Together with TIPO, and IMPOSTA for
                ' V labels, a V entry has 11 tags and an N or VE entry 10.
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IMPORTO_PARZIALE>" & aTAG_CMD_0_2_importoparziale(0) & "</CMD_0_2_IMPORTO_PARZIALE>" & ControlChars.NewLine
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_TOTALE_AMMONTARE_RESI>" & aTAG_CMD_0_2_totaleammontareresi(0) & "</CMD_0_2_TOTALE_AMMONTARE_RESI>" & ControlChars.NewLine
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_TOTALE_AMMONTARE_ANNULLI>" & aTAG_CMD_0_2_totaleammontareannulli(0) & "</CMD_0_2_TOTALE_AMMONTARE_ANNULLI>" & ControlChars.NewLine
                ' The suspended-goods value comes before the four uncollected amounts in every
                ' entry, on both firmwares.
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_BENI_IN_SOSPESO>" & aTAG_CMD_0_2_beniinsospeso(0) & "</CMD_0_2_BENI_IN_SOSPESO>" & ControlChars.NewLine
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_NON_RISCOSSO_SERVIZI>" & aTAG_CMD_0_2_nonriscossoservizi(0) & "</CMD_0_2_NON_RISCOSSO_SERVIZI>" & ControlChars.NewLine
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_NON_RISCOSSO_FATTURE>" & aTAG_CMD_0_2_nonriscossofatture(0) & "</CMD_0_2_NON_RISCOSSO_FATTURE>" & ControlChars.NewLine
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_NON_RISCOSSO_DCR_A_SSN>" & aTAG_CMD_0_2_nonriscossoDCRaSSN(0) & "</CMD_0_2_NON_RISCOSSO_DCR_A_SSN>" & ControlChars.NewLine
                ' OMAGGI closes the slot 0 entry. The next CMD_0_2_TIPO, if there is one, starts
                ' another entry, because no wrapper element marks where an entry ends.
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_NON_RISCOSSO_OMAGGI>" & aTAG_CMD_0_2_nonriscossoomaggi(0) & "</CMD_0_2_NON_RISCOSSO_OMAGGI>" & ControlChars.NewLine

                ' Slots 1 to 11 each have a fixed expected label, and a slot is written only when
                ' its label equals that value. The mapping is 1=V2, 2=V3, 3=V4, 4=V5, 5=N1, 6=N2,
                ' 7=N3, 8=N4, 9=N5, 10=N6, 11=VE. If slot 0 holds one of these same labels and
                ' that slot also matches, the label appears twice in the output.
                If aTAG_CMD_0_2_tipo(1).Trim.ToUpper = "V2" Then
                    ' Unlike slot 0, slot 1 writes TIPO, IMPOSTA and all nine amounts inside one
                    ' If. A label that does not match writes nothing from index 1.
                    STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_TIPO>V2</CMD_0_2_TIPO>" & ControlChars.NewLine
                    STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IMPOSTA>" & aTAG_CMD_0_2_imposta(1) & "</CMD_0_2_IMPOSTA>" & ControlChars.NewLine
                    STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_AMMONTARE>" & aTAG_CMD_0_2_ammontare(1) & "</CMD_0_2_AMMONTARE>" & ControlChars.NewLine
                    STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IMPORTO_PARZIALE>" & aTAG_CMD_0_2_importoparziale(1) & "</CMD_0_2_IMPORTO_PARZIALE>" & ControlChars.NewLine
                    STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_TOTALE_AMMONTARE_RESI>" & aTAG_CMD_0_2_totaleammontareresi(1) & "</CMD_0_2_TOTALE_AMMONTARE_RESI>" & ControlChars.NewLine
                    STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_TOTALE_AMMONTARE_ANNULLI>" & aTAG_CMD_0_2_totaleammontareannulli(1) & "</CMD_0_2_TOTALE_AMMONTARE_ANNULLI>" & ControlChars.NewLine
                    STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_BENI_IN_SOSPESO>" & aTAG_CMD_0_2_beniinsospeso(1) & "</CMD_0_2_BENI_IN_SOSPESO>" & ControlChars.NewLine
                    STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_NON_RISCOSSO_SERVIZI>" & aTAG_CMD_0_2_nonriscossoservizi(1) & "</CMD_0_2_NON_RISCOSSO_SERVIZI>" & ControlChars.NewLine
                    STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_NON_RISCOSSO_FATTURE>" & aTAG_CMD_0_2_nonriscossofatture(1) & "</CMD_0_2_NON_RISCOSSO_FATTURE>" & ControlChars.NewLine
                    STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_NON_RISCOSSO_DCR_A_SSN>" & aTAG_CMD_0_2_nonriscossoDCRaSSN(1) & "</CMD_0_2_NON_RISCOSSO_DCR_A_SSN>" & ControlChars.NewLine
                    STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_NON_RISCOSSO_OMAGGI>" & aTAG_CMD_0_2_nonriscossoomaggi(1) & "</CMD_0_2_NON_RISCOSSO_OMAGGI>" & ControlChars.NewLine
                End If
                ' For example, a slot 2 label of " v3" passes Trim and ToUpper and writes V3. A
                ' slot 2 label of "V2" writes nothing, because each slot is compared only with its
                ' own expected code.
                If aTAG_CMD_0_2_tipo(2).Trim.ToUpper = "V3" Then
                    STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_TIPO>V3</CMD_0_2_TIPO>" & ControlChars.NewLine
                    STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IMPOSTA>" & aTAG_CMD_0_2_imposta(2) & "</CMD_0_2_IMPOSTA>" & ControlChars.NewLine
                    STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_AMMONTARE>" & aTAG_CMD_0_2_ammontare(2) & "</CMD_0_2_AMMONTARE>" & ControlChars.NewLine
                    STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IMPORTO_PARZIALE>" & aTAG_CMD_0_2_importoparziale(2) & "</CMD_0_2_IMPORTO_PARZIALE>" & ControlChars.NewLine
                    STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_TOTALE_AMMONTARE_RESI>" & aTAG_CMD_0_2_totaleammontareresi(2) & "</CMD_0_2_TOTALE_AMMONTARE_RESI>" & ControlChars.NewLine
                    STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_TOTALE_AMMONTARE_ANNULLI>" & aTAG_CMD_0_2_totaleammontareannulli(2) & "</CMD_0_2_TOTALE_AMMONTARE_ANNULLI>" & ControlChars.NewLine
                    STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_BENI_IN_SOSPESO>" & aTAG_CMD_0_2_beniinsospeso(2) & "</CMD_0_2_BENI_IN_SOSPESO>" & ControlChars.NewLine
                    STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_NON_RISCOSSO_SERVIZI>" & aTAG_CMD_0_2_nonriscossoservizi(2) & "</CMD_0_2_NON_RISCOSSO_SERVIZI>" & ControlChars.NewLine
                    STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_NON_RISCOSSO_FATTURE>" & aTAG_CMD_0_2_nonriscossofatture(2) & "</CMD_0_2_NON_RISCOSSO_FATTURE>" & ControlChars.NewLine
                    STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_NON_RISCOSSO_DCR_A_SSN>" & aTAG_CMD_0_2_nonriscossoDCRaSSN(2) & "</CMD_0_2_NON_RISCOSSO_DCR_A_SSN>" & ControlChars.NewLine
                    STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_NON_RISCOSSO_OMAGGI>" & aTAG_CMD_0_2_nonriscossoomaggi(2) & "</CMD_0_2_NON_RISCOSSO_OMAGGI>" & ControlChars.NewLine
                End If
                ' Slot 3 is written only for V4 and reads index 3 of the imposta array and of all
                ' nine amount arrays.
                If aTAG_CMD_0_2_tipo(3).Trim.ToUpper = "V4" Then
                    STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_TIPO>V4</CMD_0_2_TIPO>" & ControlChars.NewLine
                    STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IMPOSTA>" & aTAG_CMD_0_2_imposta(3) & "</CMD_0_2_IMPOSTA>" & ControlChars.NewLine
                    STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_AMMONTARE>" & aTAG_CMD_0_2_ammontare(3) & "</CMD_0_2_AMMONTARE>" & ControlChars.NewLine
                    STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IMPORTO_PARZIALE>" & aTAG_CMD_0_2_importoparziale(3) & "</CMD_0_2_IMPORTO_PARZIALE>" & ControlChars.NewLine
                    STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_TOTALE_AMMONTARE_RESI>" & aTAG_CMD_0_2_totaleammontareresi(3) & "</CMD_0_2_TOTALE_AMMONTARE_RESI>" & ControlChars.NewLine
                    STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_TOTALE_AMMONTARE_ANNULLI>" & aTAG_CMD_0_2_totaleammontareannulli(3) & "</CMD_0_2_TOTALE_AMMONTARE_ANNULLI>" & ControlChars.NewLine
                    STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_BENI_IN_SOSPESO>" & aTAG_CMD_0_2_beniinsospeso(3) & "</CMD_0_2_BENI_IN_SOSPESO>" & ControlChars.NewLine
                    STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_NON_RISCOSSO_SERVIZI>" & aTAG_CMD_0_2_nonriscossoservizi(3) & "</CMD_0_2_NON_RISCOSSO_SERVIZI>" & ControlChars.NewLine
                    STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_NON_RISCOSSO_FATTURE>" & aTAG_CMD_0_2_nonriscossofatture(3) & "</CMD_0_2_NON_RISCOSSO_FATTURE>" & ControlChars.NewLine
                    STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_NON_RISCOSSO_DCR_A_SSN>" & aTAG_CMD_0_2_nonriscossoDCRaSSN(3) & "</CMD_0_2_NON_RISCOSSO_DCR_A_SSN>" & ControlChars.NewLine
                    STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_NON_RISCOSSO_OMAGGI>" & aTAG_CMD_0_2_nonriscossoomaggi(3) & "</CMD_0_2_NON_RISCOSSO_OMAGGI>" & ControlChars.NewLine
                End If
                ' Slot 4 (V5) is the last slot that reads aTAG_CMD_0_2_imposta. The array is read
                ' only at indices 0 to 4.
                If aTAG_CMD_0_2_tipo(4).Trim.ToUpper = "V5" Then
                    STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_TIPO>V5</CMD_0_2_TIPO>" & ControlChars.NewLine
                    STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IMPOSTA>" & aTAG_CMD_0_2_imposta(4) & "</CMD_0_2_IMPOSTA>" & ControlChars.NewLine
                    STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_AMMONTARE>" & aTAG_CMD_0_2_ammontare(4) & "</CMD_0_2_AMMONTARE>" & ControlChars.NewLine
                    STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IMPORTO_PARZIALE>" & aTAG_CMD_0_2_importoparziale(4) & "</CMD_0_2_IMPORTO_PARZIALE>" & ControlChars.NewLine
                    STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_TOTALE_AMMONTARE_RESI>" & aTAG_CMD_0_2_totaleammontareresi(4) & "</CMD_0_2_TOTALE_AMMONTARE_RESI>" & ControlChars.NewLine
                    STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_TOTALE_AMMONTARE_ANNULLI>" & aTAG_CMD_0_2_totaleammontareannulli(4) & "</CMD_0_2_TOTALE_AMMONTARE_ANNULLI>" & ControlChars.NewLine
                    STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_BENI_IN_SOSPESO>" & aTAG_CMD_0_2_beniinsospeso(4) & "</CMD_0_2_BENI_IN_SOSPESO>" & ControlChars.NewLine
                    STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_NON_RISCOSSO_SERVIZI>" & aTAG_CMD_0_2_nonriscossoservizi(4) & "</CMD_0_2_NON_RISCOSSO_SERVIZI>" & ControlChars.NewLine
                    STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_NON_RISCOSSO_FATTURE>" & aTAG_CMD_0_2_nonriscossofatture(4) & "</CMD_0_2_NON_RISCOSSO_FATTURE>" & ControlChars.NewLine
                    STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_NON_RISCOSSO_DCR_A_SSN>" & aTAG_CMD_0_2_nonriscossoDCRaSSN(4) & "</CMD_0_2_NON_RISCOSSO_DCR_A_SSN>" & ControlChars.NewLine
                    STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_NON_RISCOSSO_OMAGGI>" & aTAG_CMD_0_2_nonriscossoomaggi(4) & "</CMD_0_2_NON_RISCOSSO_OMAGGI>" & ControlChars.NewLine
                End If
                ' From slot 5 onward the labels are N codes, which carry no IMPOSTA tag. Each of
                ' these entries is therefore one tag shorter than a V entry.
                If aTAG_CMD_0_2_tipo(5).Trim.ToUpper = "N1" Then
                    ' Slot 5 reads index 5 of the nine amount arrays but not imposta. A stored
                    ' imposta value at index 5 or above is never written.
                    STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_TIPO>N1</CMD_0_2_TIPO>" & ControlChars.NewLine
                    STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_AMMONTARE>" & aTAG_CMD_0_2_ammontare(5) & "</CMD_0_2_AMMONTARE>" & ControlChars.NewLine
                    STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IMPORTO_PARZIALE>" & aTAG_CMD_0_2_importoparziale(5) & "</CMD_0_2_IMPORTO_PARZIALE>" & ControlChars.NewLine
                    STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_TOTALE_AMMONTARE_RESI>" & aTAG_CMD_0_2_totaleammontareresi(5) & "</CMD_0_2_TOTALE_AMMONTARE_RESI>" & ControlChars.NewLine
                    STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_TOTALE_AMMONTARE_ANNULLI>" & aTAG_CMD_0_2_totaleammontareannulli(5) & "</CMD_0_2_TOTALE_AMMONTARE_ANNULLI>" & ControlChars.NewLine
                    STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_BENI_IN_SOSPESO>" & aTAG_CMD_0_2_beniinsospeso(5) & "</CMD_0_2_BENI_IN_SOSPESO>" & ControlChars.NewLine
                    STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_NON_RISCOSSO_SERVIZI>" & aTAG_CMD_0_2_nonriscossoservizi(5) & "</CMD_0_2_NON_RISCOSSO_SERVIZI>" & ControlChars.NewLine
                    STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_NON_RISCOSSO_FATTURE>" & aTAG_CMD_0_2_nonriscossofatture(5) & "</CMD_0_2_NON_RISCOSSO_FATTURE>" & ControlChars.NewLine
                    STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_NON_RISCOSSO_DCR_A_SSN>" & aTAG_CMD_0_2_nonriscossoDCRaSSN(5) & "</CMD_0_2_NON_RISCOSSO_DCR_A_SSN>" & ControlChars.NewLine
                    STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_NON_RISCOSSO_OMAGGI>" & aTAG_CMD_0_2_nonriscossoomaggi(5) & "</CMD_0_2_NON_RISCOSSO_OMAGGI>" & ControlChars.NewLine
                End If
                ' Slot 6 is written only for N2, with ten tags from index 6.
                If aTAG_CMD_0_2_tipo(6).Trim.ToUpper = "N2" Then
                    STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_TIPO>N2</CMD_0_2_TIPO>" & ControlChars.NewLine
                    STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_AMMONTARE>" & aTAG_CMD_0_2_ammontare(6) & "</CMD_0_2_AMMONTARE>" & ControlChars.NewLine
                    STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IMPORTO_PARZIALE>" & aTAG_CMD_0_2_importoparziale(6) & "</CMD_0_2_IMPORTO_PARZIALE>" & ControlChars.NewLine
                    STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_TOTALE_AMMONTARE_RESI>" & aTAG_CMD_0_2_totaleammontareresi(6) & "</CMD_0_2_TOTALE_AMMONTARE_RESI>" & ControlChars.NewLine
                    STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_TOTALE_AMMONTARE_ANNULLI>" & aTAG_CMD_0_2_totaleammontareannulli(6) & "</CMD_0_2_TOTALE_AMMONTARE_ANNULLI>" & ControlChars.NewLine
                    STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_BENI_IN_SOSPESO>" & aTAG_CMD_0_2_beniinsospeso(6) & "</CMD_0_2_BENI_IN_SOSPESO>" & ControlChars.NewLine
                    STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_NON_RISCOSSO_SERVIZI>" & aTAG_CMD_0_2_nonriscossoservizi(6) & "</CMD_0_2_NON_RISCOSSO_SERVIZI>" & ControlChars.NewLine
                    STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_NON_RISCOSSO_FATTURE>" & aTAG_CMD_0_2_nonriscossofatture(6) & "</CMD_0_2_NON_RISCOSSO_FATTURE>" & ControlChars.NewLine
                    STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_NON_RISCOSSO_DCR_A_SSN>" & aTAG_CMD_0_2_nonriscossoDCRaSSN(6) & "</CMD_0_2_NON_RISCOSSO_DCR_A_SSN>" & ControlChars.NewLine
                    STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_NON_RISCOSSO_OMAGGI>" & aTAG_CMD_0_2_nonriscossoomaggi(6) & "</CMD_0_2_NON_RISCOSSO_OMAGGI>" & ControlChars.NewLine
                End If
                ' Slot 7 matches N3 only. An N3 label stored at any other slot from 1 to 11 is not
                ' written by its own slot.
                If aTAG_CMD_0_2_tipo(7).Trim.ToUpper = "N3" Then
                    STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_TIPO>N3</CMD_0_2_TIPO>" & ControlChars.NewLine
                    STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_AMMONTARE>" & aTAG_CMD_0_2_ammontare(7) & "</CMD_0_2_AMMONTARE>" & ControlChars.NewLine
                    STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IMPORTO_PARZIALE>" & aTAG_CMD_0_2_importoparziale(7) & "</CMD_0_2_IMPORTO_PARZIALE>" & ControlChars.NewLine
                    STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_TOTALE_AMMONTARE_RESI>" & aTAG_CMD_0_2_totaleammontareresi(7) & "</CMD_0_2_TOTALE_AMMONTARE_RESI>" & ControlChars.NewLine
                    STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_TOTALE_AMMONTARE_ANNULLI>" & aTAG_CMD_0_2_totaleammontareannulli(7) & "</CMD_0_2_TOTALE_AMMONTARE_ANNULLI>" & ControlChars.NewLine
                    STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_BENI_IN_SOSPESO>" & aTAG_CMD_0_2_beniinsospeso(7) & "</CMD_0_2_BENI_IN_SOSPESO>" & ControlChars.NewLine
                    STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_NON_RISCOSSO_SERVIZI>" & aTAG_CMD_0_2_nonriscossoservizi(7) & "</CMD_0_2_NON_RISCOSSO_SERVIZI>" & ControlChars.NewLine
                    STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_NON_RISCOSSO_FATTURE>" & aTAG_CMD_0_2_nonriscossofatture(7) & "</CMD_0_2_NON_RISCOSSO_FATTURE>" & ControlChars.NewLine
                    STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_NON_RISCOSSO_DCR_A_SSN>" & aTAG_CMD_0_2_nonriscossoDCRaSSN(7) & "</CMD_0_2_NON_RISCOSSO_DCR_A_SSN>" & ControlChars.NewLine
                    STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_NON_RISCOSSO_OMAGGI>" & aTAG_CMD_0_2_nonriscossoomaggi(7) & "</CMD_0_2_NON_RISCOSSO_OMAGGI>" & ControlChars.NewLine
                End If
                ' Slot 8 is written for N4, from index 8 of each amount array.
                If aTAG_CMD_0_2_tipo(8).Trim.ToUpper = "N4" Then
                    STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_TIPO>N4</CMD_0_2_TIPO>" & ControlChars.NewLine
                    STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_AMMONTARE>" & aTAG_CMD_0_2_ammontare(8) & "</CMD_0_2_AMMONTARE>" & ControlChars.NewLine
                    STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IMPORTO_PARZIALE>" & aTAG_CMD_0_2_importoparziale(8) & "</CMD_0_2_IMPORTO_PARZIALE>" & ControlChars.NewLine
                    STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_TOTALE_AMMONTARE_RESI>" & aTAG_CMD_0_2_totaleammontareresi(8) & "</CMD_0_2_TOTALE_AMMONTARE_RESI>" & ControlChars.NewLine
                    STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_TOTALE_AMMONTARE_ANNULLI>" & aTAG_CMD_0_2_totaleammontareannulli(8) & "</CMD_0_2_TOTALE_AMMONTARE_ANNULLI>" & ControlChars.NewLine
                    STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_BENI_IN_SOSPESO>" & aTAG_CMD_0_2_beniinsospeso(8) & "</CMD_0_2_BENI_IN_SOSPESO>" & ControlChars.NewLine
                    STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_NON_RISCOSSO_SERVIZI>" & aTAG_CMD_0_2_nonriscossoservizi(8) & "</CMD_0_2_NON_RISCOSSO_SERVIZI>" & ControlChars.NewLine
                    STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_NON_RISCOSSO_FATTURE>" & aTAG_CMD_0_2_nonriscossofatture(8) & "</CMD_0_2_NON_RISCOSSO_FATTURE>" & ControlChars.NewLine
                    STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_NON_RISCOSSO_DCR_A_SSN>" & aTAG_CMD_0_2_nonriscossoDCRaSSN(8) & "</CMD_0_2_NON_RISCOSSO_DCR_A_SSN>" & ControlChars.NewLine
                    STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_NON_RISCOSSO_OMAGGI>" & aTAG_CMD_0_2_nonriscossoomaggi(8) & "</CMD_0_2_NON_RISCOSSO_OMAGGI>" & ControlChars.NewLine
                End If
                ' Slot 9 matches N5 and writes its entry after any earlier entries. The output
                ' order of entries always follows slot order, not label order.
                If aTAG_CMD_0_2_tipo(9).Trim.ToUpper = "N5" Then
                    STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_TIPO>N5</CMD_0_2_TIPO>" & ControlChars.NewLine
                    STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_AMMONTARE>" & aTAG_CMD_0_2_ammontare(9) & "</CMD_0_2_AMMONTARE>" & ControlChars.NewLine
                    STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IMPORTO_PARZIALE>" & aTAG_CMD_0_2_importoparziale(9) & "</CMD_0_2_IMPORTO_PARZIALE>" & ControlChars.NewLine
                    STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_TOTALE_AMMONTARE_RESI>" & aTAG_CMD_0_2_totaleammontareresi(9) & "</CMD_0_2_TOTALE_AMMONTARE_RESI>" & ControlChars.NewLine
                    STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_TOTALE_AMMONTARE_ANNULLI>" & aTAG_CMD_0_2_totaleammontareannulli(9) & "</CMD_0_2_TOTALE_AMMONTARE_ANNULLI>" & ControlChars.NewLine
                    STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_BENI_IN_SOSPESO>" & aTAG_CMD_0_2_beniinsospeso(9) & "</CMD_0_2_BENI_IN_SOSPESO>" & ControlChars.NewLine
                    STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_NON_RISCOSSO_SERVIZI>" & aTAG_CMD_0_2_nonriscossoservizi(9) & "</CMD_0_2_NON_RISCOSSO_SERVIZI>" & ControlChars.NewLine
                    STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_NON_RISCOSSO_FATTURE>" & aTAG_CMD_0_2_nonriscossofatture(9) & "</CMD_0_2_NON_RISCOSSO_FATTURE>" & ControlChars.NewLine
                    STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_NON_RISCOSSO_DCR_A_SSN>" & aTAG_CMD_0_2_nonriscossoDCRaSSN(9) & "</CMD_0_2_NON_RISCOSSO_DCR_A_SSN>" & ControlChars.NewLine
                    STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_NON_RISCOSSO_OMAGGI>" & aTAG_CMD_0_2_nonriscossoomaggi(9) & "</CMD_0_2_NON_RISCOSSO_OMAGGI>" & ControlChars.NewLine
                End If
                ' Slot 10 is written for N6, from index 10.
                If aTAG_CMD_0_2_tipo(10).Trim.ToUpper = "N6" Then
                    STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_TIPO>N6</CMD_0_2_TIPO>" & ControlChars.NewLine
                    STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_AMMONTARE>" & aTAG_CMD_0_2_ammontare(10) & "</CMD_0_2_AMMONTARE>" & ControlChars.NewLine
                    STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IMPORTO_PARZIALE>" & aTAG_CMD_0_2_importoparziale(10) & "</CMD_0_2_IMPORTO_PARZIALE>" & ControlChars.NewLine
                    STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_TOTALE_AMMONTARE_RESI>" & aTAG_CMD_0_2_totaleammontareresi(10) & "</CMD_0_2_TOTALE_AMMONTARE_RESI>" & ControlChars.NewLine
                    STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_TOTALE_AMMONTARE_ANNULLI>" & aTAG_CMD_0_2_totaleammontareannulli(10) & "</CMD_0_2_TOTALE_AMMONTARE_ANNULLI>" & ControlChars.NewLine
                    STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_BENI_IN_SOSPESO>" & aTAG_CMD_0_2_beniinsospeso(10) & "</CMD_0_2_BENI_IN_SOSPESO>" & ControlChars.NewLine
                    STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_NON_RISCOSSO_SERVIZI>" & aTAG_CMD_0_2_nonriscossoservizi(10) & "</CMD_0_2_NON_RISCOSSO_SERVIZI>" & ControlChars.NewLine
                    STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_NON_RISCOSSO_FATTURE>" & aTAG_CMD_0_2_nonriscossofatture(10) & "</CMD_0_2_NON_RISCOSSO_FATTURE>" & ControlChars.NewLine
                    STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_NON_RISCOSSO_DCR_A_SSN>" & aTAG_CMD_0_2_nonriscossoDCRaSSN(10) & "</CMD_0_2_NON_RISCOSSO_DCR_A_SSN>" & ControlChars.NewLine
                    STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_NON_RISCOSSO_OMAGGI>" & aTAG_CMD_0_2_nonriscossoomaggi(10) & "</CMD_0_2_NON_RISCOSSO_OMAGGI>" & ControlChars.NewLine
                End If
                ' VE sits at slot 11, the last index read from the aTAG_CMD_0_2 arrays. Each of
                ' those arrays needs at least 12 elements.
                If aTAG_CMD_0_2_tipo(11).Trim.ToUpper = "VE" Then
                    ' VE carries no IMPOSTA, like the N codes. In this branch, only the V1 to V5
                    ' labels ever produce an IMPOSTA tag.
                    STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_TIPO>VE</CMD_0_2_TIPO>" & ControlChars.NewLine
                    STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_AMMONTARE>" & aTAG_CMD_0_2_ammontare(11) & "</CMD_0_2_AMMONTARE>" & ControlChars.NewLine
                    STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IMPORTO_PARZIALE>" & aTAG_CMD_0_2_importoparziale(11) & "</CMD_0_2_IMPORTO_PARZIALE>" & ControlChars.NewLine
                    ' The amount tags for VE follow the same nine-field order as every other
                    ' entry, so a reader can parse all entries with one routine.
                    STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_TOTALE_AMMONTARE_RESI>" & aTAG_CMD_0_2_totaleammontareresi(11) & "</CMD_0_2_TOTALE_AMMONTARE_RESI>" & ControlChars.NewLine
                    STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_TOTALE_AMMONTARE_ANNULLI>" & aTAG_CMD_0_2_totaleammontareannulli(11) & "</CMD_0_2_TOTALE_AMMONTARE_ANNULLI>" & ControlChars.NewLine
                    STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_BENI_IN_SOSPESO>" & aTAG_CMD_0_2_beniinsospeso(11) & "</CMD_0_2_BENI_IN_SOSPESO>" & ControlChars.NewLine
                    STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_NON_RISCOSSO_SERVIZI>" & aTAG_CMD_0_2_nonriscossoservizi(11) & "</CMD_0_2_NON_RISCOSSO_SERVIZI>" & ControlChars.NewLine
                    STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_NON_RISCOSSO_FATTURE>" & aTAG_CMD_0_2_nonriscossofatture(11) & "</CMD_0_2_NON_RISCOSSO_FATTURE>" & ControlChars.NewLine
                    STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_NON_RISCOSSO_DCR_A_SSN>" & aTAG_CMD_0_2_nonriscossoDCRaSSN(11) & "</CMD_0_2_NON_RISCOSSO_DCR_A_SSN>" & ControlChars.NewLine
                    STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_NON_RISCOSSO_OMAGGI>" & aTAG_CMD_0_2_nonriscossoomaggi(11) & "</CMD_0_2_NON_RISCOSSO_OMAGGI>" & ControlChars.NewLine
                End If

            Else

                ' This branch writes all 12 rates every time, with no check on the label. The
                ' old-firmware branch above writes a rate only when its label matches.
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_AZZERAMENTO>" & TAG_CMD_0_2_Z & "</CMD_0_2_AZZERAMENTO>" & ControlChars.NewLine
                ' On new firmware aTAG_CMD_0_2_dati_Iva is one flat array holding 12 rates of 11
                ' values each. Value index = (rate - 1) * 11 + field, with fields in this order: 0
                ' label, 1 tax, 2 amount, 3 partial amount, 4 returns, 5 voids, 6 suspended goods,
                ' 7 uncollected services, 8 uncollected invoices, 9 uncollected DCR to SSN, 10
                ' uncollected gifts. For example, rate 7 gifts is 6 * 11 + 10 = 76, and rate 12
                ' label is 11 * 11 = 121. The array therefore needs at least 132 elements, indices
                ' 0 to 131.
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IVA_1_ETICHETTA>" & aTAG_CMD_0_2_dati_Iva(0) & "</CMD_0_2_IVA_1_ETICHETTA>" & ControlChars.Cr & ControlChars.Lf
                ' Each tag here ends with ControlChars.Cr and then ControlChars.Lf. These are the
                ' same two characters as the ControlChars.NewLine used elsewhere, so line endings
                ' are the same throughout the file.
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IVA_1_IMPOSTA>" & aTAG_CMD_0_2_dati_Iva(1) & "</CMD_0_2_IVA_1_IMPOSTA>" & ControlChars.Cr & ControlChars.Lf
                ' The amount is field 2, so rate r's amount sits at (r − 1) × 11 + 2. For rate 1
                ' that is index 2.
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IVA_1_AMMONTARE>" & aTAG_CMD_0_2_dati_Iva(2) & "</CMD_0_2_IVA_1_AMMONTARE>" & ControlChars.Cr & ControlChars.Lf
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IVA_1_IMPORTO_PARZIALE>" & aTAG_CMD_0_2_dati_Iva(3) & "</CMD_0_2_IVA_1_IMPORTO_PARZIALE>" & ControlChars.Cr & ControlChars.Lf
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IVA_1_TOTALE_AMMONTARE_RESI>" & aTAG_CMD_0_2_dati_Iva(4) & "</CMD_0_2_IVA_1_TOTALE_AMMONTARE_RESI>" & ControlChars.Cr & ControlChars.Lf
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IVA_1_TOTALE_AMMONTARE_ANNULLI>" & aTAG_CMD_0_2_dati_Iva(5) & "</CMD_0_2_IVA_1_TOTALE_AMMONTARE_ANNULLI>" & ControlChars.Cr & ControlChars.Lf
                ' Suspended goods is field 6. For rate 1 that is index 6, and for rate 5 it is 4 ×
                ' 11 + 6 = 50.
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IVA_1_BENI_IN_SOSPESO>" & aTAG_CMD_0_2_dati_Iva(6) & "</CMD_0_2_IVA_1_BENI_IN_SOSPESO>" & ControlChars.Cr & ControlChars.Lf
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IVA_1_NON_RISCOSSO_SERVIZI>" & aTAG_CMD_0_2_dati_Iva(7) & "</CMD_0_2_IVA_1_NON_RISCOSSO_SERVIZI>" & ControlChars.Cr & ControlChars.Lf
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IVA_1_NON_RISCOSSO_FATTURE>" & aTAG_CMD_0_2_dati_Iva(8) & "</CMD_0_2_IVA_1_NON_RISCOSSO_FATTURE>" & ControlChars.Cr & ControlChars.Lf
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IVA_1_NON_RISCOSSO_DCR_A_SSN>" & aTAG_CMD_0_2_dati_Iva(9) & "</CMD_0_2_IVA_1_NON_RISCOSSO_DCR_A_SSN>" & ControlChars.Cr & ControlChars.Lf
                ' Gifts is field 10 and closes rate 1. The next tag reads index 11 = 1 × 11 + 0,
                ' the label of rate 2.
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IVA_1_NON_RISCOSSO_OMAGGI>" & aTAG_CMD_0_2_dati_Iva(10) & "</CMD_0_2_IVA_1_NON_RISCOSSO_OMAGGI>" & ControlChars.Cr & ControlChars.Lf

                ' Rate 2 starts at index 11, which is 1 * 11. Its tax is at 12 and its gifts at
                ' 21.
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IVA_2_ETICHETTA>" & aTAG_CMD_0_2_dati_Iva(11) & "</CMD_0_2_IVA_2_ETICHETTA>" & ControlChars.Cr & ControlChars.Lf
                ' Every new-firmware tag embeds its rate number in the name, so a reader can
                ' locate a value by name alone. The old-firmware layout gives no such guarantee.
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IVA_2_IMPOSTA>" & aTAG_CMD_0_2_dati_Iva(12) & "</CMD_0_2_IVA_2_IMPOSTA>" & ControlChars.Cr & ControlChars.Lf
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IVA_2_AMMONTARE>" & aTAG_CMD_0_2_dati_Iva(13) & "</CMD_0_2_IVA_2_AMMONTARE>" & ControlChars.Cr & ControlChars.Lf
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IVA_2_IMPORTO_PARZIALE>" & aTAG_CMD_0_2_dati_Iva(14) & "</CMD_0_2_IVA_2_IMPORTO_PARZIALE>" & ControlChars.Cr & ControlChars.Lf
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IVA_2_TOTALE_AMMONTARE_RESI>" & aTAG_CMD_0_2_dati_Iva(15) & "</CMD_0_2_IVA_2_TOTALE_AMMONTARE_RESI>" & ControlChars.Cr & ControlChars.Lf
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IVA_2_TOTALE_AMMONTARE_ANNULLI>" & aTAG_CMD_0_2_dati_Iva(16) & "</CMD_0_2_IVA_2_TOTALE_AMMONTARE_ANNULLI>" & ControlChars.Cr & ControlChars.Lf
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IVA_2_BENI_IN_SOSPESO>" & aTAG_CMD_0_2_dati_Iva(17) & "</CMD_0_2_IVA_2_BENI_IN_SOSPESO>" & ControlChars.Cr & ControlChars.Lf
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IVA_2_NON_RISCOSSO_SERVIZI>" & aTAG_CMD_0_2_dati_Iva(18) & "</CMD_0_2_IVA_2_NON_RISCOSSO_SERVIZI>" & ControlChars.Cr & ControlChars.Lf
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IVA_2_NON_RISCOSSO_FATTURE>" & aTAG_CMD_0_2_dati_Iva(19) & "</CMD_0_2_IVA_2_NON_RISCOSSO_FATTURE>" & ControlChars.Cr & ControlChars.Lf
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IVA_2_NON_RISCOSSO_DCR_A_SSN>" & aTAG_CMD_0_2_dati_Iva(20) & "</CMD_0_2_IVA_2_NON_RISCOSSO_DCR_A_SSN>" & ControlChars.Cr & ControlChars.Lf
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IVA_2_NON_RISCOSSO_OMAGGI>" & aTAG_CMD_0_2_dati_Iva(21) & "</CMD_0_2_IVA_2_NON_RISCOSSO_OMAGGI>" & ControlChars.Cr & ControlChars.Lf

                ' Rate 3 starts at 22, which is 2 * 11. Each later rate block moves on by another
                ' 11.
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IVA_3_ETICHETTA>" & aTAG_CMD_0_2_dati_Iva(22) & "</CMD_0_2_IVA_3_ETICHETTA>" & ControlChars.Cr & ControlChars.Lf
                ' Rate 3's tax is at 22 + 1 = 23, and its amount at 24.
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IVA_3_IMPOSTA>" & aTAG_CMD_0_2_dati_Iva(23) & "</CMD_0_2_IVA_3_IMPOSTA>" & ControlChars.Cr & ControlChars.Lf
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IVA_3_AMMONTARE>" & aTAG_CMD_0_2_dati_Iva(24) & "</CMD_0_2_IVA_3_AMMONTARE>" & ControlChars.Cr & ControlChars.Lf
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IVA_3_IMPORTO_PARZIALE>" & aTAG_CMD_0_2_dati_Iva(25) & "</CMD_0_2_IVA_3_IMPORTO_PARZIALE>" & ControlChars.Cr & ControlChars.Lf
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IVA_3_TOTALE_AMMONTARE_RESI>" & aTAG_CMD_0_2_dati_Iva(26) & "</CMD_0_2_IVA_3_TOTALE_AMMONTARE_RESI>" & ControlChars.Cr & ControlChars.Lf
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IVA_3_TOTALE_AMMONTARE_ANNULLI>" & aTAG_CMD_0_2_dati_Iva(27) & "</CMD_0_2_IVA_3_TOTALE_AMMONTARE_ANNULLI>" & ControlChars.Cr & ControlChars.Lf
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IVA_3_BENI_IN_SOSPESO>" & aTAG_CMD_0_2_dati_Iva(28) & "</CMD_0_2_IVA_3_BENI_IN_SOSPESO>" & ControlChars.Cr & ControlChars.Lf
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IVA_3_NON_RISCOSSO_SERVIZI>" & aTAG_CMD_0_2_dati_Iva(29) & "</CMD_0_2_IVA_3_NON_RISCOSSO_SERVIZI>" & ControlChars.Cr & ControlChars.Lf
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IVA_3_NON_RISCOSSO_FATTURE>" & aTAG_CMD_0_2_dati_Iva(30) & "</CMD_0_2_IVA_3_NON_RISCOSSO_FATTURE>" & ControlChars.Cr & ControlChars.Lf
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IVA_3_NON_RISCOSSO_DCR_A_SSN>" & aTAG_CMD_0_2_dati_Iva(31) & "</CMD_0_2_IVA_3_NON_RISCOSSO_DCR_A_SSN>" & ControlChars.Cr & ControlChars.Lf
                ' Rate 3's gifts are at 2 × 11 + 10 = 32, directly before rate 4's label at 33.
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IVA_3_NON_RISCOSSO_OMAGGI>" & aTAG_CMD_0_2_dati_Iva(32) & "</CMD_0_2_IVA_3_NON_RISCOSSO_OMAGGI>" & ControlChars.Cr & ControlChars.Lf

                ' Rate 4 starts at 33 = 3 × 11, and its tax is at 34.
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IVA_4_ETICHETTA>" & aTAG_CMD_0_2_dati_Iva(33) & "</CMD_0_2_IVA_4_ETICHETTA>" & ControlChars.Cr & ControlChars.Lf
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IVA_4_IMPOSTA>" & aTAG_CMD_0_2_dati_Iva(34) & "</CMD_0_2_IVA_4_IMPOSTA>" & ControlChars.Cr & ControlChars.Lf
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IVA_4_AMMONTARE>" & aTAG_CMD_0_2_dati_Iva(35) & "</CMD_0_2_IVA_4_AMMONTARE>" & ControlChars.Cr & ControlChars.Lf
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IVA_4_IMPORTO_PARZIALE>" & aTAG_CMD_0_2_dati_Iva(36) & "</CMD_0_2_IVA_4_IMPORTO_PARZIALE>" & ControlChars.Cr & ControlChars.Lf
                ' Rate 4's returns are field 4, at 33 + 4 = 37.
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IVA_4_TOTALE_AMMONTARE_RESI>" & aTAG_CMD_0_2_dati_Iva(37) & "</CMD_0_2_IVA_4_TOTALE_AMMONTARE_RESI>" & ControlChars.Cr & ControlChars.Lf
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IVA_4_TOTALE_AMMONTARE_ANNULLI>" & aTAG_CMD_0_2_dati_Iva(38) & "</CMD_0_2_IVA_4_TOTALE_AMMONTARE_ANNULLI>" & ControlChars.Cr & ControlChars.Lf
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IVA_4_BENI_IN_SOSPESO>" & aTAG_CMD_0_2_dati_Iva(39) & "</CMD_0_2_IVA_4_BENI_IN_SOSPESO>" & ControlChars.Cr & ControlChars.Lf
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IVA_4_NON_RISCOSSO_SERVIZI>" & aTAG_CMD_0_2_dati_Iva(40) & "</CMD_0_2_IVA_4_NON_RISCOSSO_SERVIZI>" & ControlChars.Cr & ControlChars.Lf
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IVA_4_NON_RISCOSSO_FATTURE>" & aTAG_CMD_0_2_dati_Iva(41) & "</CMD_0_2_IVA_4_NON_RISCOSSO_FATTURE>" & ControlChars.Cr & ControlChars.Lf
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IVA_4_NON_RISCOSSO_DCR_A_SSN>" & aTAG_CMD_0_2_dati_Iva(42) & "</CMD_0_2_IVA_4_NON_RISCOSSO_DCR_A_SSN>" & ControlChars.Cr & ControlChars.Lf
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IVA_4_NON_RISCOSSO_OMAGGI>" & aTAG_CMD_0_2_dati_Iva(43) & "</CMD_0_2_IVA_4_NON_RISCOSSO_OMAGGI>" & ControlChars.Cr & ControlChars.Lf

                ' Rate 5 starts at 44 = 4 × 11, and its gifts end at 54.
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IVA_5_ETICHETTA>" & aTAG_CMD_0_2_dati_Iva(44) & "</CMD_0_2_IVA_5_ETICHETTA>" & ControlChars.Cr & ControlChars.Lf
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IVA_5_IMPOSTA>" & aTAG_CMD_0_2_dati_Iva(45) & "</CMD_0_2_IVA_5_IMPOSTA>" & ControlChars.Cr & ControlChars.Lf
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IVA_5_AMMONTARE>" & aTAG_CMD_0_2_dati_Iva(46) & "</CMD_0_2_IVA_5_AMMONTARE>" & ControlChars.Cr & ControlChars.Lf
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IVA_5_IMPORTO_PARZIALE>" & aTAG_CMD_0_2_dati_Iva(47) & "</CMD_0_2_IVA_5_IMPORTO_PARZIALE>" & ControlChars.Cr & ControlChars.Lf
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IVA_5_TOTALE_AMMONTARE_RESI>" & aTAG_CMD_0_2_dati_Iva(48) & "</CMD_0_2_IVA_5_TOTALE_AMMONTARE_RESI>" & ControlChars.Cr & ControlChars.Lf
                ' Rate 5's voids are field 5, at 44 + 5 = 49.
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IVA_5_TOTALE_AMMONTARE_ANNULLI>" & aTAG_CMD_0_2_dati_Iva(49) & "</CMD_0_2_IVA_5_TOTALE_AMMONTARE_ANNULLI>" & ControlChars.Cr & ControlChars.Lf
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IVA_5_BENI_IN_SOSPESO>" & aTAG_CMD_0_2_dati_Iva(50) & "</CMD_0_2_IVA_5_BENI_IN_SOSPESO>" & ControlChars.Cr & ControlChars.Lf
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IVA_5_NON_RISCOSSO_SERVIZI>" & aTAG_CMD_0_2_dati_Iva(51) & "</CMD_0_2_IVA_5_NON_RISCOSSO_SERVIZI>" & ControlChars.Cr & ControlChars.Lf
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IVA_5_NON_RISCOSSO_FATTURE>" & aTAG_CMD_0_2_dati_Iva(52) & "</CMD_0_2_IVA_5_NON_RISCOSSO_FATTURE>" & ControlChars.Cr & ControlChars.Lf
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IVA_5_NON_RISCOSSO_DCR_A_SSN>" & aTAG_CMD_0_2_dati_Iva(53) & "</CMD_0_2_IVA_5_NON_RISCOSSO_DCR_A_SSN>" & ControlChars.Cr & ControlChars.Lf
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IVA_5_NON_RISCOSSO_OMAGGI>" & aTAG_CMD_0_2_dati_Iva(54) & "</CMD_0_2_IVA_5_NON_RISCOSSO_OMAGGI>" & ControlChars.Cr & ControlChars.Lf

                ' Rate 6 starts at 55, which is 5 * 11. This is the first rate past the five that
                ' old firmware reports.
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IVA_6_ETICHETTA>" & aTAG_CMD_0_2_dati_Iva(55) & "</CMD_0_2_IVA_6_ETICHETTA>" & ControlChars.Cr & ControlChars.Lf
                ' Rate 6's tax is at 56 and its amount at 57. The labels and values for rates 6 to
                ' 12 are written even when they hold no data, because this branch makes no test.
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IVA_6_IMPOSTA>" & aTAG_CMD_0_2_dati_Iva(56) & "</CMD_0_2_IVA_6_IMPOSTA>" & ControlChars.Cr & ControlChars.Lf
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IVA_6_AMMONTARE>" & aTAG_CMD_0_2_dati_Iva(57) & "</CMD_0_2_IVA_6_AMMONTARE>" & ControlChars.Cr & ControlChars.Lf
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IVA_6_IMPORTO_PARZIALE>" & aTAG_CMD_0_2_dati_Iva(58) & "</CMD_0_2_IVA_6_IMPORTO_PARZIALE>" & ControlChars.Cr & ControlChars.Lf
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IVA_6_TOTALE_AMMONTARE_RESI>" & aTAG_CMD_0_2_dati_Iva(59) & "</CMD_0_2_IVA_6_TOTALE_AMMONTARE_RESI>" & ControlChars.Cr & ControlChars.Lf
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IVA_6_TOTALE_AMMONTARE_ANNULLI>" & aTAG_CMD_0_2_dati_Iva(60) & "</CMD_0_2_IVA_6_TOTALE_AMMONTARE_ANNULLI>" & ControlChars.Cr & ControlChars.Lf
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IVA_6_BENI_IN_SOSPESO>" & aTAG_CMD_0_2_dati_Iva(61) & "</CMD_0_2_IVA_6_BENI_IN_SOSPESO>" & ControlChars.Cr & ControlChars.Lf
                ' Rate 6's uncollected services are field 7, at 55 + 7 = 62.
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IVA_6_NON_RISCOSSO_SERVIZI>" & aTAG_CMD_0_2_dati_Iva(62) & "</CMD_0_2_IVA_6_NON_RISCOSSO_SERVIZI>" & ControlChars.Cr & ControlChars.Lf
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IVA_6_NON_RISCOSSO_FATTURE>" & aTAG_CMD_0_2_dati_Iva(63) & "</CMD_0_2_IVA_6_NON_RISCOSSO_FATTURE>" & ControlChars.Cr & ControlChars.Lf
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IVA_6_NON_RISCOSSO_DCR_A_SSN>" & aTAG_CMD_0_2_dati_Iva(64) & "</CMD_0_2_IVA_6_NON_RISCOSSO_DCR_A_SSN>" & ControlChars.Cr & ControlChars.Lf
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IVA_6_NON_RISCOSSO_OMAGGI>" & aTAG_CMD_0_2_dati_Iva(65) & "</CMD_0_2_IVA_6_NON_RISCOSSO_OMAGGI>" & ControlChars.Cr & ControlChars.Lf

                ' Rate 7 starts at 66 = 6 × 11.
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IVA_7_ETICHETTA>" & aTAG_CMD_0_2_dati_Iva(66) & "</CMD_0_2_IVA_7_ETICHETTA>" & ControlChars.Cr & ControlChars.Lf
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IVA_7_IMPOSTA>" & aTAG_CMD_0_2_dati_Iva(67) & "</CMD_0_2_IVA_7_IMPOSTA>" & ControlChars.Cr & ControlChars.Lf
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IVA_7_AMMONTARE>" & aTAG_CMD_0_2_dati_Iva(68) & "</CMD_0_2_IVA_7_AMMONTARE>" & ControlChars.Cr & ControlChars.Lf
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IVA_7_IMPORTO_PARZIALE>" & aTAG_CMD_0_2_dati_Iva(69) & "</CMD_0_2_IVA_7_IMPORTO_PARZIALE>" & ControlChars.Cr & ControlChars.Lf
                ' Rate 7's returns are at 66 + 4 = 70.
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IVA_7_TOTALE_AMMONTARE_RESI>" & aTAG_CMD_0_2_dati_Iva(70) & "</CMD_0_2_IVA_7_TOTALE_AMMONTARE_RESI>" & ControlChars.Cr & ControlChars.Lf
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IVA_7_TOTALE_AMMONTARE_ANNULLI>" & aTAG_CMD_0_2_dati_Iva(71) & "</CMD_0_2_IVA_7_TOTALE_AMMONTARE_ANNULLI>" & ControlChars.Cr & ControlChars.Lf
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IVA_7_BENI_IN_SOSPESO>" & aTAG_CMD_0_2_dati_Iva(72) & "</CMD_0_2_IVA_7_BENI_IN_SOSPESO>" & ControlChars.Cr & ControlChars.Lf
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IVA_7_NON_RISCOSSO_SERVIZI>" & aTAG_CMD_0_2_dati_Iva(73) & "</CMD_0_2_IVA_7_NON_RISCOSSO_SERVIZI>" & ControlChars.Cr & ControlChars.Lf
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IVA_7_NON_RISCOSSO_FATTURE>" & aTAG_CMD_0_2_dati_Iva(74) & "</CMD_0_2_IVA_7_NON_RISCOSSO_FATTURE>" & ControlChars.Cr & ControlChars.Lf
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IVA_7_NON_RISCOSSO_DCR_A_SSN>" & aTAG_CMD_0_2_dati_Iva(75) & "</CMD_0_2_IVA_7_NON_RISCOSSO_DCR_A_SSN>" & ControlChars.Cr & ControlChars.Lf
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IVA_7_NON_RISCOSSO_OMAGGI>" & aTAG_CMD_0_2_dati_Iva(76) & "</CMD_0_2_IVA_7_NON_RISCOSSO_OMAGGI>" & ControlChars.Cr & ControlChars.Lf

                ' Rate 8 starts at 77 = 7 × 11, and its tax is at 78.
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IVA_8_ETICHETTA>" & aTAG_CMD_0_2_dati_Iva(77) & "</CMD_0_2_IVA_8_ETICHETTA>" & ControlChars.Cr & ControlChars.Lf
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IVA_8_IMPOSTA>" & aTAG_CMD_0_2_dati_Iva(78) & "</CMD_0_2_IVA_8_IMPOSTA>" & ControlChars.Cr & ControlChars.Lf
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IVA_8_AMMONTARE>" & aTAG_CMD_0_2_dati_Iva(79) & "</CMD_0_2_IVA_8_AMMONTARE>" & ControlChars.Cr & ControlChars.Lf
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IVA_8_IMPORTO_PARZIALE>" & aTAG_CMD_0_2_dati_Iva(80) & "</CMD_0_2_IVA_8_IMPORTO_PARZIALE>" & ControlChars.Cr & ControlChars.Lf
                ' Rate 8's returns are at 77 + 4 = 81.
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IVA_8_TOTALE_AMMONTARE_RESI>" & aTAG_CMD_0_2_dati_Iva(81) & "</CMD_0_2_IVA_8_TOTALE_AMMONTARE_RESI>" & ControlChars.Cr & ControlChars.Lf
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IVA_8_TOTALE_AMMONTARE_ANNULLI>" & aTAG_CMD_0_2_dati_Iva(82) & "</CMD_0_2_IVA_8_TOTALE_AMMONTARE_ANNULLI>" & ControlChars.Cr & ControlChars.Lf
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IVA_8_BENI_IN_SOSPESO>" & aTAG_CMD_0_2_dati_Iva(83) & "</CMD_0_2_IVA_8_BENI_IN_SOSPESO>" & ControlChars.Cr & ControlChars.Lf
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IVA_8_NON_RISCOSSO_SERVIZI>" & aTAG_CMD_0_2_dati_Iva(84) & "</CMD_0_2_IVA_8_NON_RISCOSSO_SERVIZI>" & ControlChars.Cr & ControlChars.Lf
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IVA_8_NON_RISCOSSO_FATTURE>" & aTAG_CMD_0_2_dati_Iva(85) & "</CMD_0_2_IVA_8_NON_RISCOSSO_FATTURE>" & ControlChars.Cr & ControlChars.Lf
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IVA_8_NON_RISCOSSO_DCR_A_SSN>" & aTAG_CMD_0_2_dati_Iva(86) & "</CMD_0_2_IVA_8_NON_RISCOSSO_DCR_A_SSN>" & ControlChars.Cr & ControlChars.Lf
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IVA_8_NON_RISCOSSO_OMAGGI>" & aTAG_CMD_0_2_dati_Iva(87) & "</CMD_0_2_IVA_8_NON_RISCOSSO_OMAGGI>" & ControlChars.Cr & ControlChars.Lf

                ' Rate 9 starts at 88 = 8 × 11.
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IVA_9_ETICHETTA>" & aTAG_CMD_0_2_dati_Iva(88) & "</CMD_0_2_IVA_9_ETICHETTA>" & ControlChars.Cr & ControlChars.Lf
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IVA_9_IMPOSTA>" & aTAG_CMD_0_2_dati_Iva(89) & "</CMD_0_2_IVA_9_IMPOSTA>" & ControlChars.Cr & ControlChars.Lf
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IVA_9_AMMONTARE>" & aTAG_CMD_0_2_dati_Iva(90) & "</CMD_0_2_IVA_9_AMMONTARE>" & ControlChars.Cr & ControlChars.Lf
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IVA_9_IMPORTO_PARZIALE>" & aTAG_CMD_0_2_dati_Iva(91) & "</CMD_0_2_IVA_9_IMPORTO_PARZIALE>" & ControlChars.Cr & ControlChars.Lf
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IVA_9_TOTALE_AMMONTARE_RESI>" & aTAG_CMD_0_2_dati_Iva(92) & "</CMD_0_2_IVA_9_TOTALE_AMMONTARE_RESI>" & ControlChars.Cr & ControlChars.Lf
                ' Rate 9's voids are at 88 + 5 = 93.
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IVA_9_TOTALE_AMMONTARE_ANNULLI>" & aTAG_CMD_0_2_dati_Iva(93) & "</CMD_0_2_IVA_9_TOTALE_AMMONTARE_ANNULLI>" & ControlChars.Cr & ControlChars.Lf
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IVA_9_BENI_IN_SOSPESO>" & aTAG_CMD_0_2_dati_Iva(94) & "</CMD_0_2_IVA_9_BENI_IN_SOSPESO>" & ControlChars.Cr & ControlChars.Lf
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IVA_9_NON_RISCOSSO_SERVIZI>" & aTAG_CMD_0_2_dati_Iva(95) & "</CMD_0_2_IVA_9_NON_RISCOSSO_SERVIZI>" & ControlChars.Cr & ControlChars.Lf
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IVA_9_NON_RISCOSSO_FATTURE>" & aTAG_CMD_0_2_dati_Iva(96) & "</CMD_0_2_IVA_9_NON_RISCOSSO_FATTURE>" & ControlChars.Cr & ControlChars.Lf
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IVA_9_NON_RISCOSSO_DCR_A_SSN>" & aTAG_CMD_0_2_dati_Iva(97) & "</CMD_0_2_IVA_9_NON_RISCOSSO_DCR_A_SSN>" & ControlChars.Cr & ControlChars.Lf
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IVA_9_NON_RISCOSSO_OMAGGI>" & aTAG_CMD_0_2_dati_Iva(98) & "</CMD_0_2_IVA_9_NON_RISCOSSO_OMAGGI>" & ControlChars.Cr & ControlChars.Lf

                ' Rate 10 starts at 99 = 9 × 11, and its tax is at 100.
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IVA_10_ETICHETTA>" & aTAG_CMD_0_2_dati_Iva(99) & "</CMD_0_2_IVA_10_ETICHETTA>" & ControlChars.Cr & ControlChars.Lf
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IVA_10_IMPOSTA>" & aTAG_CMD_0_2_dati_Iva(100) & "</CMD_0_2_IVA_10_IMPOSTA>" & ControlChars.Cr & ControlChars.Lf
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IVA_10_AMMONTARE>" & aTAG_CMD_0_2_dati_Iva(101) & "</CMD_0_2_IVA_10_AMMONTARE>" & ControlChars.Cr & ControlChars.Lf
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IVA_10_IMPORTO_PARZIALE>" & aTAG_CMD_0_2_dati_Iva(102) & "</CMD_0_2_IVA_10_IMPORTO_PARZIALE>" & ControlChars.Cr & ControlChars.Lf
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IVA_10_TOTALE_AMMONTARE_RESI>" & aTAG_CMD_0_2_dati_Iva(103) & "</CMD_0_2_IVA_10_TOTALE_AMMONTARE_RESI>" & ControlChars.Cr & ControlChars.Lf
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IVA_10_TOTALE_AMMONTARE_ANNULLI>" & aTAG_CMD_0_2_dati_Iva(104) & "</CMD_0_2_IVA_10_TOTALE_AMMONTARE_ANNULLI>" & ControlChars.Cr & ControlChars.Lf
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IVA_10_BENI_IN_SOSPESO>" & aTAG_CMD_0_2_dati_Iva(105) & "</CMD_0_2_IVA_10_BENI_IN_SOSPESO>" & ControlChars.Cr & ControlChars.Lf
                ' Rate 10's uncollected services are at 99 + 7 = 106.
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IVA_10_NON_RISCOSSO_SERVIZI>" & aTAG_CMD_0_2_dati_Iva(106) & "</CMD_0_2_IVA_10_NON_RISCOSSO_SERVIZI>" & ControlChars.Cr & ControlChars.Lf
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IVA_10_NON_RISCOSSO_FATTURE>" & aTAG_CMD_0_2_dati_Iva(107) & "</CMD_0_2_IVA_10_NON_RISCOSSO_FATTURE>" & ControlChars.Cr & ControlChars.Lf
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IVA_10_NON_RISCOSSO_DCR_A_SSN>" & aTAG_CMD_0_2_dati_Iva(108) & "</CMD_0_2_IVA_10_NON_RISCOSSO_DCR_A_SSN>" & ControlChars.Cr & ControlChars.Lf
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IVA_10_NON_RISCOSSO_OMAGGI>" & aTAG_CMD_0_2_dati_Iva(109) & "</CMD_0_2_IVA_10_NON_RISCOSSO_OMAGGI>" & ControlChars.Cr & ControlChars.Lf

                ' Rate 11 starts at 110 = 10 × 11.
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IVA_11_ETICHETTA>" & aTAG_CMD_0_2_dati_Iva(110) & "</CMD_0_2_IVA_11_ETICHETTA>" & ControlChars.Cr & ControlChars.Lf
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IVA_11_IMPOSTA>" & aTAG_CMD_0_2_dati_Iva(111) & "</CMD_0_2_IVA_11_IMPOSTA>" & ControlChars.Cr & ControlChars.Lf
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IVA_11_AMMONTARE>" & aTAG_CMD_0_2_dati_Iva(112) & "</CMD_0_2_IVA_11_AMMONTARE>" & ControlChars.Cr & ControlChars.Lf
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IVA_11_IMPORTO_PARZIALE>" & aTAG_CMD_0_2_dati_Iva(113) & "</CMD_0_2_IVA_11_IMPORTO_PARZIALE>" & ControlChars.Cr & ControlChars.Lf
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IVA_11_TOTALE_AMMONTARE_RESI>" & aTAG_CMD_0_2_dati_Iva(114) & "</CMD_0_2_IVA_11_TOTALE_AMMONTARE_RESI>" & ControlChars.Cr & ControlChars.Lf
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IVA_11_TOTALE_AMMONTARE_ANNULLI>" & aTAG_CMD_0_2_dati_Iva(115) & "</CMD_0_2_IVA_11_TOTALE_AMMONTARE_ANNULLI>" & ControlChars.Cr & ControlChars.Lf
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IVA_11_BENI_IN_SOSPESO>" & aTAG_CMD_0_2_dati_Iva(116) & "</CMD_0_2_IVA_11_BENI_IN_SOSPESO>" & ControlChars.Cr & ControlChars.Lf
                ' Rate 11's uncollected services are at 110 + 7 = 117.
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IVA_11_NON_RISCOSSO_SERVIZI>" & aTAG_CMD_0_2_dati_Iva(117) & "</CMD_0_2_IVA_11_NON_RISCOSSO_SERVIZI>" & ControlChars.Cr & ControlChars.Lf
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IVA_11_NON_RISCOSSO_FATTURE>" & aTAG_CMD_0_2_dati_Iva(118) & "</CMD_0_2_IVA_11_NON_RISCOSSO_FATTURE>" & ControlChars.Cr & ControlChars.Lf
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IVA_11_NON_RISCOSSO_DCR_A_SSN>" & aTAG_CMD_0_2_dati_Iva(119) & "</CMD_0_2_IVA_11_NON_RISCOSSO_DCR_A_SSN>" & ControlChars.Cr & ControlChars.Lf
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IVA_11_NON_RISCOSSO_OMAGGI>" & aTAG_CMD_0_2_dati_Iva(120) & "</CMD_0_2_IVA_11_NON_RISCOSSO_OMAGGI>" & ControlChars.Cr & ControlChars.Lf

                ' Rate 12 starts at 121, which is 11 * 11. Its last field, gifts, is at 131, the
                ' highest index read from the array.
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IVA_12_ETICHETTA>" & aTAG_CMD_0_2_dati_Iva(121) & "</CMD_0_2_IVA_12_ETICHETTA>" & ControlChars.Cr & ControlChars.Lf
                ' Rate 12's tax is at 122. After the AZZERAMENTO tag, this branch writes 12 × 11 =
                ' 132 tags, 133 in all.
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IVA_12_IMPOSTA>" & aTAG_CMD_0_2_dati_Iva(122) & "</CMD_0_2_IVA_12_IMPOSTA>" & ControlChars.Cr & ControlChars.Lf
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IVA_12_AMMONTARE>" & aTAG_CMD_0_2_dati_Iva(123) & "</CMD_0_2_IVA_12_AMMONTARE>" & ControlChars.Cr & ControlChars.Lf
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IVA_12_IMPORTO_PARZIALE>" & aTAG_CMD_0_2_dati_Iva(124) & "</CMD_0_2_IVA_12_IMPORTO_PARZIALE>" & ControlChars.Cr & ControlChars.Lf
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IVA_12_TOTALE_AMMONTARE_RESI>" & aTAG_CMD_0_2_dati_Iva(125) & "</CMD_0_2_IVA_12_TOTALE_AMMONTARE_RESI>" & ControlChars.Cr & ControlChars.Lf
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IVA_12_TOTALE_AMMONTARE_ANNULLI>" & aTAG_CMD_0_2_dati_Iva(126) & "</CMD_0_2_IVA_12_TOTALE_AMMONTARE_ANNULLI>" & ControlChars.Cr & ControlChars.Lf
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IVA_12_BENI_IN_SOSPESO>" & aTAG_CMD_0_2_dati_Iva(127) & "</CMD_0_2_IVA_12_BENI_IN_SOSPESO>" & ControlChars.Cr & ControlChars.Lf
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IVA_12_NON_RISCOSSO_SERVIZI>" & aTAG_CMD_0_2_dati_Iva(128) & "</CMD_0_2_IVA_12_NON_RISCOSSO_SERVIZI>" & ControlChars.Cr & ControlChars.Lf
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IVA_12_NON_RISCOSSO_FATTURE>" & aTAG_CMD_0_2_dati_Iva(129) & "</CMD_0_2_IVA_12_NON_RISCOSSO_FATTURE>" & ControlChars.Cr & ControlChars.Lf
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IVA_12_NON_RISCOSSO_DCR_A_SSN>" & aTAG_CMD_0_2_dati_Iva(130) & "</CMD_0_2_IVA_12_NON_RISCOSSO_DCR_A_SSN>" & ControlChars.Cr & ControlChars.Lf
                ' Index 131 ends the new-firmware layout, and the section closes with no container
                ' tag around the rates.
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_2_IVA_12_NON_RISCOSSO_OMAGGI>" & aTAG_CMD_0_2_dati_Iva(131) & "</CMD_0_2_IVA_12_NON_RISCOSSO_OMAGGI>" & ControlChars.Cr & ControlChars.Lf

            End If

        End If

        ' Each firmware branch below reads its own set of arrays. Old firmware names rates A to E
        ' and lists exemptions separately. New firmware numbers rates 1 to 12 and has no exemption
        ' tags in this section.
        If (TAG_CMD_0_3 = 1) Then

            ' Old firmware writes 5 + 6 + 5 + 6 = 22 tags here, and new firmware writes 12 + 12 =
            ' 24. Both counts are fixed, with no per-value test.
            If (Not (ModelloNewFW)) Then

                ' Old firmware: letters A to E map to indices 0 to 4 of
                ' aTAG_CMD_0_3_totaleivatoiva.
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_3_TOTALE_IVATO_IVA_A>" & aTAG_CMD_0_3_totaleivatoiva(0) & "</CMD_0_3_TOTALE_IVATO_IVA_A>" & ControlChars.NewLine
                ' Rate B reads index 1. The letter runs A = 0 to E = 4 throughout this branch.
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_3_TOTALE_IVATO_IVA_B>" & aTAG_CMD_0_3_totaleivatoiva(1) & "</CMD_0_3_TOTALE_IVATO_IVA_B>" & ControlChars.NewLine
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_3_TOTALE_IVATO_IVA_C>" & aTAG_CMD_0_3_totaleivatoiva(2) & "</CMD_0_3_TOTALE_IVATO_IVA_C>" & ControlChars.NewLine
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_3_TOTALE_IVATO_IVA_D>" & aTAG_CMD_0_3_totaleivatoiva(3) & "</CMD_0_3_TOTALE_IVATO_IVA_D>" & ControlChars.NewLine
                ' Rate E reads index 4, the last lettered rate. The exemption totals follow.
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_3_TOTALE_IVATO_IVA_E>" & aTAG_CMD_0_3_totaleivatoiva(4) & "</CMD_0_3_TOTALE_IVATO_IVA_E>" & ControlChars.NewLine
                ' Exemption totals N1 to N6 take indices 0 to 5 of aTAG_CMD_0_3_totalenatura,
                ' which needs six elements.
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_3_TOTALE_NATURA_N1>" & aTAG_CMD_0_3_totalenatura(0) & "</CMD_0_3_TOTALE_NATURA_N1>" & ControlChars.NewLine
                ' N2 reads index 1 of aTAG_CMD_0_3_totalenatura. Exemption numbers are index + 1.
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_3_TOTALE_NATURA_N2>" & aTAG_CMD_0_3_totalenatura(1) & "</CMD_0_3_TOTALE_NATURA_N2>" & ControlChars.NewLine
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_3_TOTALE_NATURA_N3>" & aTAG_CMD_0_3_totalenatura(2) & "</CMD_0_3_TOTALE_NATURA_N3>" & ControlChars.NewLine
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_3_TOTALE_NATURA_N4>" & aTAG_CMD_0_3_totalenatura(3) & "</CMD_0_3_TOTALE_NATURA_N4>" & ControlChars.NewLine
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_3_TOTALE_NATURA_N5>" & aTAG_CMD_0_3_totalenatura(4) & "</CMD_0_3_TOTALE_NATURA_N5>" & ControlChars.NewLine
                ' N6 reads index 5, the last exemption total.
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_3_TOTALE_NATURA_N6>" & aTAG_CMD_0_3_totalenatura(5) & "</CMD_0_3_TOTALE_NATURA_N6>" & ControlChars.NewLine

                ' Gifts per rate use the same A to E order, from aTAG_CMD_0_3_totalenromaggiiva
                ' indices 0 to 4.
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_3_TOTALE_NON_RISCOSSO_OMAGGI_IVA_A>" & aTAG_CMD_0_3_totalenromaggiiva(0) & "</CMD_0_3_TOTALE_NON_RISCOSSO_OMAGGI_IVA_A>" & ControlChars.NewLine
                ' Gifts for rate B read index 1 of aTAG_CMD_0_3_totalenromaggiiva.
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_3_TOTALE_NON_RISCOSSO_OMAGGI_IVA_B>" & aTAG_CMD_0_3_totalenromaggiiva(1) & "</CMD_0_3_TOTALE_NON_RISCOSSO_OMAGGI_IVA_B>" & ControlChars.NewLine
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_3_TOTALE_NON_RISCOSSO_OMAGGI_IVA_C>" & aTAG_CMD_0_3_totalenromaggiiva(2) & "</CMD_0_3_TOTALE_NON_RISCOSSO_OMAGGI_IVA_C>" & ControlChars.NewLine
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_3_TOTALE_NON_RISCOSSO_OMAGGI_IVA_D>" & aTAG_CMD_0_3_totalenromaggiiva(3) & "</CMD_0_3_TOTALE_NON_RISCOSSO_OMAGGI_IVA_D>" & ControlChars.NewLine
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_3_TOTALE_NON_RISCOSSO_OMAGGI_IVA_E>" & aTAG_CMD_0_3_totalenromaggiiva(4) & "</CMD_0_3_TOTALE_NON_RISCOSSO_OMAGGI_IVA_E>" & ControlChars.NewLine

                ' Gifts per exemption use N1 to N6, from aTAG_CMD_0_3_totalenromagginatura indices
                ' 0 to 5.
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_3_TOTALE_NON_RISCOSSO_OMAGGI_NATURA_N1>" & aTAG_CMD_0_3_totalenromagginatura(0) & "</CMD_0_3_TOTALE_NON_RISCOSSO_OMAGGI_NATURA_N1>" & ControlChars.NewLine
                ' Gifts for exemption N2 read index 1 of aTAG_CMD_0_3_totalenromagginatura.
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_3_TOTALE_NON_RISCOSSO_OMAGGI_NATURA_N2>" & aTAG_CMD_0_3_totalenromagginatura(1) & "</CMD_0_3_TOTALE_NON_RISCOSSO_OMAGGI_NATURA_N2>" & ControlChars.NewLine
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_3_TOTALE_NON_RISCOSSO_OMAGGI_NATURA_N3>" & aTAG_CMD_0_3_totalenromagginatura(2) & "</CMD_0_3_TOTALE_NON_RISCOSSO_OMAGGI_NATURA_N3>" & ControlChars.NewLine
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_3_TOTALE_NON_RISCOSSO_OMAGGI_NATURA_N4>" & aTAG_CMD_0_3_totalenromagginatura(3) & "</CMD_0_3_TOTALE_NON_RISCOSSO_OMAGGI_NATURA_N4>" & ControlChars.NewLine
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_3_TOTALE_NON_RISCOSSO_OMAGGI_NATURA_N5>" & aTAG_CMD_0_3_totalenromagginatura(4) & "</CMD_0_3_TOTALE_NON_RISCOSSO_OMAGGI_NATURA_N5>" & ControlChars.NewLine
                ' N6 gifts read index 5 and close the old-firmware layout.
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_3_TOTALE_NON_RISCOSSO_OMAGGI_NATURA_N6>" & aTAG_CMD_0_3_totalenromagginatura(5) & "</CMD_0_3_TOTALE_NON_RISCOSSO_OMAGGI_NATURA_N6>" & ControlChars.NewLine

            Else

                ' New firmware: rate number = index + 1, from aTAG_CMD_0_3_totaleiva indices 0 to
                ' 11. These are different arrays from the old-firmware branch, so filling one set
                ' does not fill the other.
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_3_TOTALE_IVATO_IVA_1>" & aTAG_CMD_0_3_totaleiva(0) & "</CMD_0_3_TOTALE_IVATO_IVA_1>" & ControlChars.NewLine
                ' Rate 2 reads index 1. The new layout uses numbers where the old one uses
                ' letters, so rate A corresponds in position to IVA_1, not to any letter tag.
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_3_TOTALE_IVATO_IVA_2>" & aTAG_CMD_0_3_totaleiva(1) & "</CMD_0_3_TOTALE_IVATO_IVA_2>" & ControlChars.NewLine
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_3_TOTALE_IVATO_IVA_3>" & aTAG_CMD_0_3_totaleiva(2) & "</CMD_0_3_TOTALE_IVATO_IVA_3>" & ControlChars.NewLine
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_3_TOTALE_IVATO_IVA_4>" & aTAG_CMD_0_3_totaleiva(3) & "</CMD_0_3_TOTALE_IVATO_IVA_4>" & ControlChars.NewLine
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_3_TOTALE_IVATO_IVA_5>" & aTAG_CMD_0_3_totaleiva(4) & "</CMD_0_3_TOTALE_IVATO_IVA_5>" & ControlChars.NewLine
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_3_TOTALE_IVATO_IVA_6>" & aTAG_CMD_0_3_totaleiva(5) & "</CMD_0_3_TOTALE_IVATO_IVA_6>" & ControlChars.NewLine
                ' Rate 7 reads index 6. Rates 6 to 12 are written whatever their contents.
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_3_TOTALE_IVATO_IVA_7>" & aTAG_CMD_0_3_totaleiva(6) & "</CMD_0_3_TOTALE_IVATO_IVA_7>" & ControlChars.NewLine
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_3_TOTALE_IVATO_IVA_8>" & aTAG_CMD_0_3_totaleiva(7) & "</CMD_0_3_TOTALE_IVATO_IVA_8>" & ControlChars.NewLine
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_3_TOTALE_IVATO_IVA_9>" & aTAG_CMD_0_3_totaleiva(8) & "</CMD_0_3_TOTALE_IVATO_IVA_9>" & ControlChars.NewLine
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_3_TOTALE_IVATO_IVA_10>" & aTAG_CMD_0_3_totaleiva(9) & "</CMD_0_3_TOTALE_IVATO_IVA_10>" & ControlChars.NewLine
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_3_TOTALE_IVATO_IVA_11>" & aTAG_CMD_0_3_totaleiva(10) & "</CMD_0_3_TOTALE_IVATO_IVA_11>" & ControlChars.NewLine
                ' Rate 12 reads index 11, the last element read from aTAG_CMD_0_3_totaleiva.
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_3_TOTALE_IVATO_IVA_12>" & aTAG_CMD_0_3_totaleiva(11) & "</CMD_0_3_TOTALE_IVATO_IVA_12>" & ControlChars.NewLine

                ' Gifts per rate for new firmware come from aTAG_CMD_0_3_totalenromaggi indices 0
                ' to 11. There is no per-exemption gift total in this branch.
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_3_TOTALE_NON_RISCOSSO_OMAGGI_IVA_1>" & aTAG_CMD_0_3_totalenromaggi(0) & "</CMD_0_3_TOTALE_NON_RISCOSSO_OMAGGI_IVA_1>" & ControlChars.NewLine
                ' Gifts for rate 2 read index 1 of aTAG_CMD_0_3_totalenromaggi.
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_3_TOTALE_NON_RISCOSSO_OMAGGI_IVA_2>" & aTAG_CMD_0_3_totalenromaggi(1) & "</CMD_0_3_TOTALE_NON_RISCOSSO_OMAGGI_IVA_2>" & ControlChars.NewLine
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_3_TOTALE_NON_RISCOSSO_OMAGGI_IVA_3>" & aTAG_CMD_0_3_totalenromaggi(2) & "</CMD_0_3_TOTALE_NON_RISCOSSO_OMAGGI_IVA_3>" & ControlChars.NewLine
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_3_TOTALE_NON_RISCOSSO_OMAGGI_IVA_4>" & aTAG_CMD_0_3_totalenromaggi(3) & "</CMD_0_3_TOTALE_NON_RISCOSSO_OMAGGI_IVA_4>" & ControlChars.NewLine
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_3_TOTALE_NON_RISCOSSO_OMAGGI_IVA_5>" & aTAG_CMD_0_3_totalenromaggi(4) & "</CMD_0_3_TOTALE_NON_RISCOSSO_OMAGGI_IVA_5>" & ControlChars.NewLine
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_3_TOTALE_NON_RISCOSSO_OMAGGI_IVA_6>" & aTAG_CMD_0_3_totalenromaggi(5) & "</CMD_0_3_TOTALE_NON_RISCOSSO_OMAGGI_IVA_6>" & ControlChars.NewLine
                ' Gifts for rate 7 read index 6.
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_3_TOTALE_NON_RISCOSSO_OMAGGI_IVA_7>" & aTAG_CMD_0_3_totalenromaggi(6) & "</CMD_0_3_TOTALE_NON_RISCOSSO_OMAGGI_IVA_7>" & ControlChars.NewLine
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_3_TOTALE_NON_RISCOSSO_OMAGGI_IVA_8>" & aTAG_CMD_0_3_totalenromaggi(7) & "</CMD_0_3_TOTALE_NON_RISCOSSO_OMAGGI_IVA_8>" & ControlChars.NewLine
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_3_TOTALE_NON_RISCOSSO_OMAGGI_IVA_9>" & aTAG_CMD_0_3_totalenromaggi(8) & "</CMD_0_3_TOTALE_NON_RISCOSSO_OMAGGI_IVA_9>" & ControlChars.NewLine
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_3_TOTALE_NON_RISCOSSO_OMAGGI_IVA_10>" & aTAG_CMD_0_3_totalenromaggi(9) & "</CMD_0_3_TOTALE_NON_RISCOSSO_OMAGGI_IVA_10>" & ControlChars.NewLine
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_3_TOTALE_NON_RISCOSSO_OMAGGI_IVA_11>" & aTAG_CMD_0_3_totalenromaggi(10) & "</CMD_0_3_TOTALE_NON_RISCOSSO_OMAGGI_IVA_11>" & ControlChars.NewLine
                ' Rate 12 gifts read index 11 and close the new-firmware layout.
                STR_RESPONSE = STR_RESPONSE & "   <CMD_0_3_TOTALE_NON_RISCOSSO_OMAGGI_IVA_12>" & aTAG_CMD_0_3_totalenromaggi(11) & "</CMD_0_3_TOTALE_NON_RISCOSSO_OMAGGI_IVA_12>" & ControlChars.NewLine

            End If

        End If

        ' The ATECO tags are not in numeric order. Codes 1 to 5 come first, then the VAT A to E
        ' assignments, then codes 6 to 12, then the N1 to N6 assignments, and last the ventilation
        ' code. Keep this order if a reader depends on it.
        If (TAG_CMD_ateco = 1) Then

            ' Each numbered activity writes its code and then its description, as a pair.
            STR_RESPONSE = STR_RESPONSE & "   <CMD_ATECO_CODICE_ATECO_1>" & TAG_CMD_ateco_Codice1 & "</CMD_ATECO_CODICE_ATECO_1>" & ControlChars.NewLine
            STR_RESPONSE = STR_RESPONSE & "   <CMD_ATECO_DESCRIZIONE_ATECO_1>" & TAG_CMD_ateco_Descrizione1 & "</CMD_ATECO_DESCRIZIONE_ATECO_1>" & ControlChars.NewLine

            ' Code 2 and its description follow code 1. Each pair reads two separate scalar
            ' fields, not an array.
            STR_RESPONSE = STR_RESPONSE & "   <CMD_ATECO_CODICE_ATECO_2>" & TAG_CMD_ateco_Codice2 & "</CMD_ATECO_CODICE_ATECO_2>" & ControlChars.NewLine
            STR_RESPONSE = STR_RESPONSE & "   <CMD_ATECO_DESCRIZIONE_ATECO_2>" & TAG_CMD_ateco_Descrizione2 & "</CMD_ATECO_DESCRIZIONE_ATECO_2>" & ControlChars.NewLine

            STR_RESPONSE = STR_RESPONSE & "   <CMD_ATECO_CODICE_ATECO_3>" & TAG_CMD_ateco_Codice3 & "</CMD_ATECO_CODICE_ATECO_3>" & ControlChars.NewLine
            STR_RESPONSE = STR_RESPONSE & "   <CMD_ATECO_DESCRIZIONE_ATECO_3>" & TAG_CMD_ateco_Descrizione3 & "</CMD_ATECO_DESCRIZIONE_ATECO_3>" & ControlChars.NewLine

            ' Codes 3 and 4 follow the same code-then-description pattern.
            STR_RESPONSE = STR_RESPONSE & "   <CMD_ATECO_CODICE_ATECO_4>" & TAG_CMD_ateco_Codice4 & "</CMD_ATECO_CODICE_ATECO_4>" & ControlChars.NewLine
            STR_RESPONSE = STR_RESPONSE & "   <CMD_ATECO_DESCRIZIONE_ATECO_4>" & TAG_CMD_ateco_Descrizione4 & "</CMD_ATECO_DESCRIZIONE_ATECO_4>" & ControlChars.NewLine

            ' Code 5 is the last pair before the lettered VAT assignments.
            STR_RESPONSE = STR_RESPONSE & "   <CMD_ATECO_CODICE_ATECO_5>" & TAG_CMD_ateco_Codice5 & "</CMD_ATECO_CODICE_ATECO_5>" & ControlChars.NewLine
            STR_RESPONSE = STR_RESPONSE & "   <CMD_ATECO_DESCRIZIONE_ATECO_5>" & TAG_CMD_ateco_Descrizione5 & "</CMD_ATECO_DESCRIZIONE_ATECO_5>" & ControlChars.NewLine

            ' These five tags sit between code 5 and code 6. They hold the activity code linked to
            ' each lettered VAT rate.
            STR_RESPONSE = STR_RESPONSE & "   <CMD_ATECO_CODICE_ATECO_VAT_A>" & TAG_CMD_ateco_CodiceAteco_VAT_A & "</CMD_ATECO_CODICE_ATECO_VAT_A>" & ControlChars.NewLine
            ' The VAT assignments run in letter order A to E, one tag each, with no description.
            STR_RESPONSE = STR_RESPONSE & "   <CMD_ATECO_CODICE_ATECO_VAT_B>" & TAG_CMD_ateco_CodiceAteco_VAT_B & "</CMD_ATECO_CODICE_ATECO_VAT_B>" & ControlChars.NewLine
            STR_RESPONSE = STR_RESPONSE & "   <CMD_ATECO_CODICE_ATECO_VAT_C>" & TAG_CMD_ateco_CodiceAteco_VAT_C & "</CMD_ATECO_CODICE_ATECO_VAT_C>" & ControlChars.NewLine
            STR_RESPONSE = STR_RESPONSE & "   <CMD_ATECO_CODICE_ATECO_VAT_D>" & TAG_CMD_ateco_CodiceAteco_VAT_D & "</CMD_ATECO_CODICE_ATECO_VAT_D>" & ControlChars.NewLine
            ' VAT_E is the last lettered assignment, and code 6 comes next.
            STR_RESPONSE = STR_RESPONSE & "   <CMD_ATECO_CODICE_ATECO_VAT_E>" & TAG_CMD_ateco_CodiceAteco_VAT_E & "</CMD_ATECO_CODICE_ATECO_VAT_E>" & ControlChars.NewLine

            ' Codes 6 to 12 follow the lettered VAT assignments, not code 5.
            STR_RESPONSE = STR_RESPONSE & "   <CMD_ATECO_CODICE_ATECO_6>" & TAG_CMD_ateco_Codice6 & "</CMD_ATECO_CODICE_ATECO_6>" & ControlChars.NewLine
            ' Description 6 follows code 6, and the numbered pairs continue up to 12.
            STR_RESPONSE = STR_RESPONSE & "   <CMD_ATECO_DESCRIZIONE_ATECO_6>" & TAG_CMD_ateco_Descrizione6 & "</CMD_ATECO_DESCRIZIONE_ATECO_6>" & ControlChars.NewLine

            STR_RESPONSE = STR_RESPONSE & "   <CMD_ATECO_CODICE_ATECO_7>" & TAG_CMD_ateco_Codice7 & "</CMD_ATECO_CODICE_ATECO_7>" & ControlChars.NewLine
            STR_RESPONSE = STR_RESPONSE & "   <CMD_ATECO_DESCRIZIONE_ATECO_7>" & TAG_CMD_ateco_Descrizione7 & "</CMD_ATECO_DESCRIZIONE_ATECO_7>" & ControlChars.NewLine

            STR_RESPONSE = STR_RESPONSE & "   <CMD_ATECO_CODICE_ATECO_8>" & TAG_CMD_ateco_Codice8 & "</CMD_ATECO_CODICE_ATECO_8>" & ControlChars.NewLine
            ' Code 8 and its description keep the same pairing.
            STR_RESPONSE = STR_RESPONSE & "   <CMD_ATECO_DESCRIZIONE_ATECO_8>" & TAG_CMD_ateco_Descrizione8 & "</CMD_ATECO_DESCRIZIONE_ATECO_8>" & ControlChars.NewLine

            STR_RESPONSE = STR_RESPONSE & "   <CMD_ATECO_CODICE_ATECO_9>" & TAG_CMD_ateco_Codice9 & "</CMD_ATECO_CODICE_ATECO_9>" & ControlChars.NewLine
            STR_RESPONSE = STR_RESPONSE & "   <CMD_ATECO_DESCRIZIONE_ATECO_9>" & TAG_CMD_ateco_Descrizione9 & "</CMD_ATECO_DESCRIZIONE_ATECO_9>" & ControlChars.NewLine

            STR_RESPONSE = STR_RESPONSE & "   <CMD_ATECO_CODICE_ATECO_10>" & TAG_CMD_ateco_Codice10 & "</CMD_ATECO_CODICE_ATECO_10>" & ControlChars.NewLine
            ' Code 10 and its description keep the same pairing.
            STR_RESPONSE = STR_RESPONSE & "   <CMD_ATECO_DESCRIZIONE_ATECO_10>" & TAG_CMD_ateco_Descrizione10 & "</CMD_ATECO_DESCRIZIONE_ATECO_10>" & ControlChars.NewLine

            STR_RESPONSE = STR_RESPONSE & "   <CMD_ATECO_CODICE_ATECO_11>" & TAG_CMD_ateco_Codice11 & "</CMD_ATECO_CODICE_ATECO_11>" & ControlChars.NewLine
            STR_RESPONSE = STR_RESPONSE & "   <CMD_ATECO_DESCRIZIONE_ATECO_11>" & TAG_CMD_ateco_Descrizione11 & "</CMD_ATECO_DESCRIZIONE_ATECO_11>" & ControlChars.NewLine

            STR_RESPONSE = STR_RESPONSE & "   <CMD_ATECO_CODICE_ATECO_12>" & TAG_CMD_ateco_Codice12 & "</CMD_ATECO_CODICE_ATECO_12>" & ControlChars.NewLine
            ' Description 12 closes the numbered pairs.
            STR_RESPONSE = STR_RESPONSE & "   <CMD_ATECO_DESCRIZIONE_ATECO_12>" & TAG_CMD_ateco_Descrizione12 & "</CMD_ATECO_DESCRIZIONE_ATECO_12>" & ControlChars.NewLine

            ' One activity code per exemption type, N1 to N6.
            STR_RESPONSE = STR_RESPONSE & "   <CMD_ATECO_CODICE_ATECO_N1>" & TAG_CMD_ateco_CodiceAteco_N1 & "</CMD_ATECO_CODICE_ATECO_N1>" & ControlChars.NewLine
            ' The exemption assignments run N1 to N6, one tag each, with no description.
            STR_RESPONSE = STR_RESPONSE & "   <CMD_ATECO_CODICE_ATECO_N2>" & TAG_CMD_ateco_CodiceAteco_N2 & "</CMD_ATECO_CODICE_ATECO_N2>" & ControlChars.NewLine
            STR_RESPONSE = STR_RESPONSE & "   <CMD_ATECO_CODICE_ATECO_N3>" & TAG_CMD_ateco_CodiceAteco_N3 & "</CMD_ATECO_CODICE_ATECO_N3>" & ControlChars.NewLine
            STR_RESPONSE = STR_RESPONSE & "   <CMD_ATECO_CODICE_ATECO_N4>" & TAG_CMD_ateco_CodiceAteco_N4 & "</CMD_ATECO_CODICE_ATECO_N4>" & ControlChars.NewLine
            STR_RESPONSE = STR_RESPONSE & "   <CMD_ATECO_CODICE_ATECO_N5>" & TAG_CMD_ateco_CodiceAteco_N5 & "</CMD_ATECO_CODICE_ATECO_N5>" & ControlChars.NewLine
            ' N6 is the last exemption assignment, and the ventilation code follows. CMD_ateco
            ' writes 12 × 2 + 5 + 6 + 1 = 36 tags.
            STR_RESPONSE = STR_RESPONSE & "   <CMD_ATECO_CODICE_ATECO_N6>" & TAG_CMD_ateco_CodiceAteco_N6 & "</CMD_ATECO_CODICE_ATECO_N6>" & ControlChars.NewLine

            ' The ventilation code is the last ATECO tag and has no matching description tag.
            STR_RESPONSE = STR_RESPONSE & "   <CMD_ATECO_CODICE_ATECO_VENTILAZIONE>" & TAG_CMD_ateco_CodiceAteco_Ventilazione & "</CMD_ATECO_CODICE_ATECO_VENTILAZIONE>" & ControlChars.NewLine
        End If

        ' Five lettered VAT values, A to E, with no numbered forms in this section.
        If (TAG_CMD_e = 1) Then
            ' The VAT values are lettered here, and no firmware test is made, so this layout is
            ' written on both firmwares.
            STR_RESPONSE = STR_RESPONSE & "   <CMD_e_VAT_A>" & TAG_CMD_e_VAT_A & "</CMD_e_VAT_A>" & ControlChars.NewLine
            STR_RESPONSE = STR_RESPONSE & "   <CMD_e_VAT_B>" & TAG_CMD_e_VAT_B & "</CMD_e_VAT_B>" & ControlChars.NewLine
            STR_RESPONSE = STR_RESPONSE & "   <CMD_e_VAT_C>" & TAG_CMD_e_VAT_C & "</CMD_e_VAT_C>" & ControlChars.NewLine
            STR_RESPONSE = STR_RESPONSE & "   <CMD_e_VAT_D>" & TAG_CMD_e_VAT_D & "</CMD_e_VAT_D>" & ControlChars.NewLine
            ' VAT_E closes the five-tag CMD_e section.
            STR_RESPONSE = STR_RESPONSE & "   <CMD_e_VAT_E>" & TAG_CMD_e_VAT_E & "</CMD_e_VAT_E>" & ControlChars.NewLine
        End If

        ' This section has no firmware branch and always writes twelve rates.
        If (TAG_CMD_0_4 = 1) Then

            ' The lottery code and the electronic code come first in this section, before the
            ' per-rate totals.
            STR_RESPONSE = STR_RESPONSE & "   <CMD_0_4_CODICE_LOTTERIA>" & TAG_CMD_0_4_CodiceLotteria & "</CMD_0_4_CODICE_LOTTERIA>" & ControlChars.NewLine
            ' The electronic code follows the lottery code. Both are scalar values written before
            ' any rate totals.
            STR_RESPONSE = STR_RESPONSE & "   <CMD_0_4_CODICE_ELETTRONICO>" & TAG_CMD_0_4_CodiceElettronico & "</CMD_0_4_CODICE_ELETTRONICO>" & ControlChars.NewLine

            ' Rate number = array index + 1 for all twelve tags, so IVA12 uses index 11.
            ' aTAG_CMD_0_4_totaleivato needs twelve elements.
            STR_RESPONSE = STR_RESPONSE & "   <CMD_0_4_TOTALE_IVATO_IVA1>" & aTAG_CMD_0_4_totaleivato(0) & "</CMD_0_4_TOTALE_IVATO_IVA1>" & ControlChars.NewLine
            ' IVA2 reads index 1. The tag names here put the number straight after IVA, with no
            ' underscore, unlike CMD_0_3.
            STR_RESPONSE = STR_RESPONSE & "   <CMD_0_4_TOTALE_IVATO_IVA2>" & aTAG_CMD_0_4_totaleivato(1) & "</CMD_0_4_TOTALE_IVATO_IVA2>" & ControlChars.NewLine
            STR_RESPONSE = STR_RESPONSE & "   <CMD_0_4_TOTALE_IVATO_IVA3>" & aTAG_CMD_0_4_totaleivato(2) & "</CMD_0_4_TOTALE_IVATO_IVA3>" & ControlChars.NewLine
            STR_RESPONSE = STR_RESPONSE & "   <CMD_0_4_TOTALE_IVATO_IVA4>" & aTAG_CMD_0_4_totaleivato(3) & "</CMD_0_4_TOTALE_IVATO_IVA4>" & ControlChars.NewLine
            STR_RESPONSE = STR_RESPONSE & "   <CMD_0_4_TOTALE_IVATO_IVA5>" & aTAG_CMD_0_4_totaleivato(4) & "</CMD_0_4_TOTALE_IVATO_IVA5>" & ControlChars.NewLine
            STR_RESPONSE = STR_RESPONSE & "   <CMD_0_4_TOTALE_IVATO_IVA6>" & aTAG_CMD_0_4_totaleivato(5) & "</CMD_0_4_TOTALE_IVATO_IVA6>" & ControlChars.NewLine
            ' IVA7 reads index 6. All twelve rates are written, whatever their contents.
            STR_RESPONSE = STR_RESPONSE & "   <CMD_0_4_TOTALE_IVATO_IVA7>" & aTAG_CMD_0_4_totaleivato(6) & "</CMD_0_4_TOTALE_IVATO_IVA7>" & ControlChars.NewLine
            STR_RESPONSE = STR_RESPONSE & "   <CMD_0_4_TOTALE_IVATO_IVA8>" & aTAG_CMD_0_4_totaleivato(7) & "</CMD_0_4_TOTALE_IVATO_IVA8>" & ControlChars.NewLine
            STR_RESPONSE = STR_RESPONSE & "   <CMD_0_4_TOTALE_IVATO_IVA9>" & aTAG_CMD_0_4_totaleivato(8) & "</CMD_0_4_TOTALE_IVATO_IVA9>" & ControlChars.NewLine
            STR_RESPONSE = STR_RESPONSE & "   <CMD_0_4_TOTALE_IVATO_IVA10>" & aTAG_CMD_0_4_totaleivato(9) & "</CMD_0_4_TOTALE_IVATO_IVA10>" & ControlChars.NewLine
            STR_RESPONSE = STR_RESPONSE & "   <CMD_0_4_TOTALE_IVATO_IVA11>" & aTAG_CMD_0_4_totaleivato(10) & "</CMD_0_4_TOTALE_IVATO_IVA11>" & ControlChars.NewLine
            ' IVA12 reads index 11, and the services list follows.
            STR_RESPONSE = STR_RESPONSE & "   <CMD_0_4_TOTALE_IVATO_IVA12>" & aTAG_CMD_0_4_totaleivato(11) & "</CMD_0_4_TOTALE_IVATO_IVA12>" & ControlChars.NewLine

            ' Services totals use the same twelve-rate numbering, from
            ' aTAG_CMD_0_4_totaleivaservizi indices 0 to 11.
            STR_RESPONSE = STR_RESPONSE & "   <CMD_0_4_TOTALE_IVA1_SERVIZI>" & aTAG_CMD_0_4_totaleivaservizi(0) & "</CMD_0_4_TOTALE_IVA1_SERVIZI>" & ControlChars.NewLine
            ' IVA2 services read index 1 of aTAG_CMD_0_4_totaleivaservizi.
            STR_RESPONSE = STR_RESPONSE & "   <CMD_0_4_TOTALE_IVA2_SERVIZI>" & aTAG_CMD_0_4_totaleivaservizi(1) & "</CMD_0_4_TOTALE_IVA2_SERVIZI>" & ControlChars.NewLine
            STR_RESPONSE = STR_RESPONSE & "   <CMD_0_4_TOTALE_IVA3_SERVIZI>" & aTAG_CMD_0_4_totaleivaservizi(2) & "</CMD_0_4_TOTALE_IVA3_SERVIZI>" & ControlChars.NewLine
            STR_RESPONSE = STR_RESPONSE & "   <CMD_0_4_TOTALE_IVA4_SERVIZI>" & aTAG_CMD_0_4_totaleivaservizi(3) & "</CMD_0_4_TOTALE_IVA4_SERVIZI>" & ControlChars.NewLine
            STR_RESPONSE = STR_RESPONSE & "   <CMD_0_4_TOTALE_IVA5_SERVIZI>" & aTAG_CMD_0_4_totaleivaservizi(4) & "</CMD_0_4_TOTALE_IVA5_SERVIZI>" & ControlChars.NewLine
            STR_RESPONSE = STR_RESPONSE & "   <CMD_0_4_TOTALE_IVA6_SERVIZI>" & aTAG_CMD_0_4_totaleivaservizi(5) & "</CMD_0_4_TOTALE_IVA6_SERVIZI>" & ControlChars.NewLine
            ' IVA7 services read index 6.
            STR_RESPONSE = STR_RESPONSE & "   <CMD_0_4_TOTALE_IVA7_SERVIZI>" & aTAG_CMD_0_4_totaleivaservizi(6) & "</CMD_0_4_TOTALE_IVA7_SERVIZI>" & ControlChars.NewLine
            STR_RESPONSE = STR_RESPONSE & "   <CMD_0_4_TOTALE_IVA8_SERVIZI>" & aTAG_CMD_0_4_totaleivaservizi(7) & "</CMD_0_4_TOTALE_IVA8_SERVIZI>" & ControlChars.NewLine
            STR_RESPONSE = STR_RESPONSE & "   <CMD_0_4_TOTALE_IVA9_SERVIZI>" & aTAG_CMD_0_4_totaleivaservizi(8) & "</CMD_0_4_TOTALE_IVA9_SERVIZI>" & ControlChars.NewLine
            STR_RESPONSE = STR_RESPONSE & "   <CMD_0_4_TOTALE_IVA10_SERVIZI>" & aTAG_CMD_0_4_totaleivaservizi(9) & "</CMD_0_4_TOTALE_IVA10_SERVIZI>" & ControlChars.NewLine
            STR_RESPONSE = STR_RESPONSE & "   <CMD_0_4_TOTALE_IVA11_SERVIZI>" & aTAG_CMD_0_4_totaleivaservizi(10) & "</CMD_0_4_TOTALE_IVA11_SERVIZI>" & ControlChars.NewLine
            ' IVA12 services read index 11. This array also needs twelve elements.
            STR_RESPONSE = STR_RESPONSE & "   <CMD_0_4_TOTALE_IVA12_SERVIZI>" & aTAG_CMD_0_4_totaleivaservizi(11) & "</CMD_0_4_TOTALE_IVA12_SERVIZI>" & ControlChars.NewLine

            ' The payment totals are single values, not per rate. They come after both twelve-rate
            ' lists.
            STR_RESPONSE = STR_RESPONSE & "   <CMD_0_4_TOTALE_CONTANTI>" & TAG_CMD_0_4_totalecontanti & "</CMD_0_4_TOTALE_CONTANTI>" & ControlChars.NewLine
            ' The electronic total follows the cash total.
            STR_RESPONSE = STR_RESPONSE & "   <CMD_0_4_TOTALE_ELETTRONICO>" & TAG_CMD_0_4_totaleelettronico & "</CMD_0_4_TOTALE_ELETTRONICO>" & ControlChars.NewLine
            STR_RESPONSE = STR_RESPONSE & "   <CMD_0_4_TOTALE_NON_RISCOSSO>" & TAG_CMD_0_4_totalenonriscosso & "</CMD_0_4_TOTALE_NON_RISCOSSO>" & ControlChars.NewLine
            ' The discount-to-pay total comes just before the ticket total.
            STR_RESPONSE = STR_RESPONSE & "   <CMD_0_4_TOTALE_SCONTO_A_PAGARE>" & TAG_CMD_0_4_totalescontoapagare & "</CMD_0_4_TOTALE_SCONTO_A_PAGARE>" & ControlChars.NewLine
            ' The ticket total is the last CMD_0_4 tag, which makes 2 + 12 + 12 + 5 = 31 tags in
            ' all.
            STR_RESPONSE = STR_RESPONSE & "   <CMD_0_4_TOTALE_TICKET>" & TAG_CMD_0_4_totaleticket & "</CMD_0_4_TOTALE_TICKET>" & ControlChars.NewLine

        End If

        ' The root closes only after every section has been appended. Until this line the string
        ' is an incomplete document.
        STR_RESPONSE = STR_RESPONSE & "</RESPONSE>" & ControlChars.NewLine

        ' Only the file write is inside this Try. A missing array element, or a Nothing label in
        ' CMD_0_2, raises its exception earlier, while the string is still being built. That
        ' exception reaches the caller and no file is written.
        Try
            ' Append False replaces any existing reply file instead of adding to it. This
            ' StreamWriter constructor writes UTF-8 without a byte order mark, which matches the
            ' encoding given in the XML declaration.
            Using outfile As New IO.StreamWriter(PathNomeResponse, False)
                ' The whole reply is passed to Write in a single call, and the writer encodes it
                ' to bytes as it writes.
                outfile.Write(STR_RESPONSE)
                ' Flush and Close run before End Using. The Dispose at End Using then finds the
                ' writer already closed.
                outfile.Flush()
                ' Close comes after Flush. If either of them, or Write, throws, control jumps to
                ' the Catch, and End Using still disposes the writer.
                outfile.Close()
            End Using
        Catch ex As Exception
            ' The write is logged only when OrCompattoVerboso is above zero. Otherwise a failed
            ' write leaves no log entry and the method returns normally, so the caller gets no
            ' sign of the failure. If the file was already opened, Append False has truncated it,
            ' and it may hold part of the reply.
            If OrCompattoVerboso > 0 Then ScriviLog(1, "Errore scrittura file Response: " & ex.Message, "", 2)
        End Try

    End Sub

End Class
