Imports System.IO
Imports System.Text
Imports System.Threading
Imports System.IO.Ports
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports itextsharp
Imports iTextSharp.text
Imports iTextSharp.text.pdf

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class Main
    Inherits System.Windows.Forms.Form

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Panel222 As System.Windows.Forms.Panel
    Friend WithEvents Button803 As System.Windows.Forms.Button
    Friend WithEvents Button802 As System.Windows.Forms.Button
    Friend WithEvents Label801 As System.Windows.Forms.Label
    Friend WithEvents TextBox801 As System.Windows.Forms.TextBox
    Friend WithEvents Panel24 As System.Windows.Forms.Panel
    Friend WithEvents PictureBox3 As System.Windows.Forms.PictureBox
    Friend WithEvents Label223 As System.Windows.Forms.Label
    ''' <summary>
    ''' The same rule applies here as for the other workers: a second RunWorkerAsync while this one
    ''' is still busy throws InvalidOperationException.
    ''' </summary>
    Friend WithEvents CheckCodaServer As System.ComponentModel.BackgroundWorker
    Friend WithEvents Label38 As System.Windows.Forms.Label
    Friend WithEvents Label40 As System.Windows.Forms.Label
    Friend WithEvents Label39 As System.Windows.Forms.Label
    Friend WithEvents CheckBox1 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox2 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox257 As System.Windows.Forms.CheckBox
    Friend WithEvents Timer_FinePI As System.Windows.Forms.Timer
    Friend WithEvents Panel217 As System.Windows.Forms.Panel
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Label41 As System.Windows.Forms.Label
    Friend WithEvents Label42 As System.Windows.Forms.Label
    Friend WithEvents Button4 As System.Windows.Forms.Button
    Friend WithEvents ListBox2 As System.Windows.Forms.ListBox
    Friend WithEvents Label44 As System.Windows.Forms.Label
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents Label43 As System.Windows.Forms.Label
    Friend WithEvents RadioButton1 As System.Windows.Forms.RadioButton
    Friend WithEvents Button209 As System.Windows.Forms.Button
    Friend WithEvents Button208 As System.Windows.Forms.Button
    Friend WithEvents Button207 As System.Windows.Forms.Button
    Friend WithEvents Button204 As System.Windows.Forms.Button
    Friend WithEvents Button203 As System.Windows.Forms.Button
    Friend WithEvents Button202 As System.Windows.Forms.Button
    Friend WithEvents Button201 As System.Windows.Forms.Button
    Friend WithEvents Button215 As System.Windows.Forms.Button
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents Panel5 As System.Windows.Forms.Panel
    Friend WithEvents TextBox11 As System.Windows.Forms.TextBox
    Friend WithEvents Label46 As System.Windows.Forms.Label
    Friend WithEvents Label45 As System.Windows.Forms.Label
    Friend WithEvents Panel6 As System.Windows.Forms.Panel
    Friend WithEvents Button5 As System.Windows.Forms.Button
    Friend WithEvents TextBox3 As System.Windows.Forms.TextBox
    Friend WithEvents Label49 As System.Windows.Forms.Label
    Friend WithEvents TextBox2 As System.Windows.Forms.TextBox
    Friend WithEvents Label48 As System.Windows.Forms.Label
    Friend WithEvents Label47 As System.Windows.Forms.Label
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox5 As System.Windows.Forms.TextBox
    Friend WithEvents Label51 As System.Windows.Forms.Label
    Friend WithEvents TextBox4 As System.Windows.Forms.TextBox
    Friend WithEvents Label50 As System.Windows.Forms.Label
    Friend WithEvents Button7 As System.Windows.Forms.Button
    Friend WithEvents Button9 As System.Windows.Forms.Button
    Friend WithEvents Button10 As System.Windows.Forms.Button
    Friend WithEvents btnDownloadTicket As System.Windows.Forms.Button
    Friend WithEvents Button8 As System.Windows.Forms.Button
    Friend WithEvents Button6 As System.Windows.Forms.Button
    ''' <summary>
    ''' Value is a Decimal held between Minimum and Maximum, and setting it outside that range
    ''' throws ArgumentOutOfRangeException. CInt on a Decimal rounds half to even, so 2.5 becomes 2
    ''' and 3.5 becomes 4.
    ''' </summary>
    Friend WithEvents NumericUpDownTimeout As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label52 As System.Windows.Forms.Label

    Private linit As Boolean
    'Variabili Utilizzo Generico
    Dim lRitorno As Boolean 'Ottimizzata 30/06/2017 

    'Gestione Thread Importa
    Private PostAction As Integer   '1= RITORNA true/false; 2=RITORNA 1char; 3=RITORNA 4char; A=RITORNA ARRAY di aRep; 7=Stampa report (07=Display); B=Stampa Intestazione e piede; F1=stampaFattura; F2=Stampa Nota di Credito
    Private PostActionError As String

    'ASCII Ricevuti da SF20
    Private CKbyte, ComandoSF20, ComandoSF20vedi As String
    ''' <summary>
    ''' These strings and the byte arrays on the next line are separate fields. Setting one form
    ''' does not change the other, so both have to be set together.
    ''' </summary>
    Private cACK, cNAK, cENQ, cCAN As String
    Private cPaperEnd, cSpoOpen, cDispNok As String
    Private AspettoACKNAK As Boolean

    'Variabili Generali
    Private StatoServer As Integer 'Gestione stato comunicazione (0 chiuso /1 COM /2 LAN)

    'Variabili Configurazione 
    Private ModoServer As Integer  'Server Modo (1=File/2=USB/3=LAN)
    Private CartellaRicerca As String
    Private FileRicerca As String
    Private CartellaLOG As String
    Private ServerLOG As Integer               'Switch attivazione funzione LOG
    Private ServerLOGfile As String           'Nome File xml di LOG 
    ''' <summary>
    ''' As a size in KB, a value of 512 stands for 524288 bytes. Comparing it with FileInfo.Length,
    ''' which counts bytes, needs the factor 1024.
    ''' </summary>
    Private ServerLOGMaxDim As Long                  'Dimensione massima file di LOG in KB
    Private ServerEmulazione As String        'Definisce il modello HW emulato
    Private WrapDescription As Integer               'Tronca o accodamento descrizione lunga
    Private AlIVAauto As Integer             'Attivazione allineamento automatico % iva
    Private LOGverbose As Integer            'Modalita registrazione Log completo
    Private FileSemaforo As Integer         '0=CREO FILE .txt / 1=CREO FILE .xxx
    Private FileResponse As Integer         '0=Response per Scontrino / 1=Response per ogni comando
    Private FileErrore As Integer           '0=NO errore emulato / 1=Errore NON fatale / 2= Errore grave
    Private FileErroGrave As Integer          '0=Non Attivato / 1=Abilitato
    Private FileDisplay As Integer          '0=Display disconnesso / 2=FDatan2 / 3=Smart800 / 11=FDatan2 HS
    Private FileSportello As Integer        '0=Sportello ok / 1=Sportello aperto
    Private FileFineCarta As Integer        '0=Non vuota (visualizzata)
    Private OrdinaFileIn As Integer         '0=Normale(cron.) /1=Ordinati per nome(dimensione)
    Private CheckFormato As Integer            '1.Controlla struttura degli XML in ingresso (1=attiva)
    Private FineCartaAnnullo As Integer     '0= ok
    Private FumettoAttivo As Integer        '0=Disattiva /1=Fumetto in Arrivo
    ''' <summary>
    ''' A Windows Forms Timer counts Interval in milliseconds. A timeout of 30 seconds here
    ''' therefore matches an Interval of 30000.
    ''' </summary>
    Private AzioneTimeout As Integer        '0=Disattivo />0 Attivo (secondi)
    Private OrCompattoVerboso As Integer     '0:Calcola gli spazi i base al numero dei prezzi /1: formattazione ordinata verticalmente / 2:Formattazione consueta (25 con prezzo 1 o 2 solo centrati senza rettangolo)

    'Arrai Portatili localizzati

    'Variabili di Porta / Indirizzo
    Private cVersione As String                     'Release 
    Private cCampoIni As String                'Indirizzo file configurazione
    Private cNumIni As String

    'Variabili RS232
    Private RXbufferRS232 As String
    Private COMattiva As Boolean                    'Indica la connessione della porta RS232
    Private RispostaRS232 As String                 'Notifica di ricezione risposta RS232
    Private RispostaComandoRS232 As String          'Reply del comando richiesto
    Private WaitRispostaRS232 As Boolean            'Attesa di risposta da PC-Remoto
    Private WaitRispostaComandoRS232 As Boolean     'Attesa di risposta Comando
    'Variabili Server UDP
    Private ServerUDPbusy As Boolean
    Private ServizioUDPattivo As Boolean
    Private ChiudiServizioUDP As Boolean
    ''' <summary>
    ''' UdpClient.Receive blocks the calling thread until a datagram arrives. Closing the client
    ''' makes a pending Receive throw, so a receiving loop has to expect that exception when it is
    ''' stopped.
    ''' </summary>
    Private RXUdpClient As System.Net.Sockets.UdpClient
    Private RXbufferUDP As String
    Private clientIP As String
    ''' <summary>
    ''' Valid port numbers run from 0 to 65535. IPEndPoint throws ArgumentOutOfRangeException for
    ''' any value outside that range.
    ''' </summary>
    Private clientPort As Integer
    Private RispostaUDP As String
    Private RispostaComandoUDP As String          'Reply del comando richiesto
    Private WaitRispostaUDP As Boolean            'Attesa di risposta da PC-Remoto
    Private WaitRispostaComandoUDP As Boolean     'Attesa di risposta Comando
    'Variabili Server TCP/LAN
    Private ServizioTCPattivo As Boolean
    Private client1 As System.Net.Sockets.TcpClient                                   'Variabile Gestione TCPCLIENT
    ''' <summary>
    ''' NetworkStream.Read can return fewer bytes than were asked for, and it returns 0 once the
    ''' remote side has closed the connection. Closing client1 also closes this stream, so the
    ''' stream cannot be used after client1 is closed.
    ''' </summary>
    Private netstream As System.Net.Sockets.NetworkStream                             'Variabile NetworkStream
    Private RispostaTCP As String
    Private RispostaComandoTCP As String          'Reply del comando richiesto
    'Stati server
    Private FineCarta As Boolean
    Private SportelloAperto As Boolean
    Private ErroreStampante As Boolean
    Private ErroGraveStampante As Boolean
    Private DisplayDisconnesso As Boolean
    Private StatoNonOK As Boolean
    'Audio
    Private AudioFineCarta As Integer 'Variabili Settaggi tipo audio
    Private AudioSportello As Integer
    Private AudioDisplay As Integer
    Private AudioErroreGrave As Integer

    'Variabili globali 
    Private T2step As Integer
    Private T1sel As Integer
    Private SeleTab1 As Integer
    Private TipoECR As Integer                      '0=NO ECR; 1=FP-iD; 2=F.700FD; 3=Area51; 4=Fp-iD Esteso;
    Private FumettoAperto As Boolean
    Private FumettoTipo As Integer
    Private RichiestaDatiIniziali As Boolean
    Private RichiestaDatiInCorso As Boolean

    'Variabili per gestione scontrino/report 
    Private FileInStampa As Boolean               'Variabili file scontrino in stampa
    Private CheckInCorso As Boolean               'Variabile check coda in corso
    Private PathImporta As String
    Private PathImportaAnnullato As String
    Private PathNomeResponse As String
    Private NomeFileInStampa As String
    Private DataCreaFileInStampa As String
    Private VecchioNomeFileInStampa As String
    Private t09Xce As Boolean                     'Se = TRUE identifica il Tag Cassa-Esatta (9c/9r)
    Private t09X_buf As String                    'Buffer di memorizzazione per emulazione
    Private BufferTemp As String                  'Buffer di temporanea
    Private NumDisplay As Integer                 'Numero identificativo del display in attesa di administrator

    Private RitornaCom As String
    Private LockKey As Boolean                    'Attiva il blocco della tastiera 
    Private FlFattura As Boolean
    Private FlNotCred As Boolean
    Private FlSubTot As Boolean

    'Test di interazione
    Private DemoTecnicoAttiva As Boolean 'Attiva la finestra del Test tecnico delle periferiche

    Private LogoW As Long
    Private LogoH As Long
    Private LogoPath As String
    Private MsgCodice As String
    Private MsgDescrizione As String

    ''' <summary>
    ''' Both names on this line are Boolean, and each starts as False.
    ''' </summary>
    Private FileTecnicoDel, BMPcarico As Boolean 'Flag per la cancellazione del file di gestione grafica

    Private Logo512 As Boolean 'Switch dimensione
    'Variabile e matrice per gestione errori Separator
    Private CkEccRiga As Integer
    Private CkEccReply As String
    Private CkEccDesc As String
    Private CkEccCom As String
    'TAG XML IN INGRESSO
    'Tag Comune a tutti i comandi
    Private TAG_esito, TAG_reply, TAG_devicestatus, TAG_fiscalstatus As String

    'Elenco Codici errore X1 (matrice dinamica su cartella OTHER)
    Private TAG_Ecc_pnt As Integer

    'Tag Comando T Testine
    Private TAG_CMD_t As Integer
    Private TAG_CMD_t_data, TAG_CMD_t_ora As String

    'Tag Comando 0 = Lettura contatori
    Private TAG_CMD_0 As Integer
    ''' <summary>
    ''' In this list only aTAG_CMD_0_iva carries (), so it is a String array while every other name
    ''' on the line is a single String.
    ''' </summary>
    Private TAG_CMD_0_totivagiorno As String
    Private TAG_CMD_0_numscontrino As String
    Private TAG_CMD_0_numscontrinoNF As String
    Private TAG_CMD_0_totalevuoti As String
    Private TAG_CMD_0_totalerimborsati As String
    Private TAG_CMD_0_totaleannullati, TAG_CMD_0_totalescofiscali, TAG_CMD_0_totalefatture, TAG_CMD_0_totalenotecredito As String
    Private TAG_CMD_0_numfatture, TAG_CMD_0_numnotecredito, TAG_CMD_0_totdocannullo, TAG_CMD_0_numdocannullo As String

    '1-102-109-104-105 :Splafonatura 
    Private TAG_CMD_9 As Integer
    ''' <summary>
    ''' aTAG_CMD_9_acciva and aTAG_CMD_9_acciv are both String arrays because each carries (). The
    ''' other names on this line are single Strings.
    ''' </summary>
    Private TAG_CMD_9_numscontrino As String
    Private TAG_CMD_9_totaletransazioni As String
    Private TAG_CMD_9_totalenotacredito As String

    'Tag Comando X: Lettura Riepilogo  
    Private TAG_CMD_X As Integer
    Private TAG_CMD_X_tipotransazione, TAG_CMD_X_ultimonumscontrino, TAG_CMD_X_ultimonumscontrinoNF, TAG_CMD_X_ultimonumfattura As String
    Private TAG_CMD_X_ultimonumnotacredito, TAG_CMD_X_suffissofattura, TAG_CMD_X_numdocumentilotteria, TAG_CMD_X_statoXMLlotteria As String

    'Tag Comando i :lettura ultimo reparto 
    Private TAG_CMD_i As Integer
    Private TAG_CMD_i_zdata, TAG_CMD_i_zora, TAG_CMD_i_znumero, TAG_CMD_i_ztotalescontrini, TAG_CMD_i_zgrantotale, TAG_CMD_i_ztotalefattura, TAG_CMD_i_ztotalenotacredito As String

    'Tag Comando , lettura stato ECR
    Private TAG_CMD_virgola As Integer
    Private TAG_CMD_virgola_ECRstato, TAG_CMD_virgola_ECRdataRT As String

    'Tag Comando a lettura matricola
    Private TAG_CMD_a As Integer
    Private TAG_CMD_a_ECRmatricola, TAG_CMD_a_ECRnumero, TAG_CMD_a_ECRcodicemodello, TAG_CMD_a_ECRcodiceversione As String

    'Tag Comando Baia lettura versione 
    Private TAG_CMD_v As Integer
    Private TAG_CMD_v_ECRversioneFW, TAG_CMD_v_ECRversioneprotocollo, TAG_CMD_v_ECRmassimochiavi, TAG_CMD_v_ECRmassimoplu, TAG_CMD_v_ECRmassimoreparti, TAG_CMD_v_ECRmassimopagamenti As String
    Private TAG_CMD_v_ECRmassimoclienti, TAG_CMD_v_ECRmassimodiscmarkup, TAG_CMD_v_ECRmassimoheaderline, TAG_CMD_v_ECRmassimocategorie, TAG_CMD_v_ECRmassimocolonne, TAG_CMD_v_ECRVersioneFWfiscale As String

    'Tag lettura reparti (d)
    Private TAG_CMD_d As Integer
    Private TAG_CMD_d_DPTnumero, TAG_CMD_d_DPTdescrizione, TAG_CMD_d_DPTaliquotaiva, TAG_CMD_d_DPTflagsetting, TAG_CMD_d_DPTprezzo, TAG_CMD_d_DPTmaxprezzo As String
    Private TAG_CMD_d_DPTqtavendutacorrente, TAG_CMD_d_DPTtotalevendite, TAG_CMD_d_DPTqtavendutaaccumulata, TAG_CMD_d_DPTtotalevenditeaccumulato, TAG_CMD_d_DPTcategoria, TAG_CMD_d_DPTsecondoprezzo, TAG_CMD_d_DPTnaturaesenzione As String

    '2PUNTI
    Private TAG_CMD_2PUNTI As Integer
    Private TAG_CMD_2PUNTI_DPTnumero, TAG_CMD_2PUNTI_DPTdescrizione, TAG_CMD_2PUNTI_DPTaliquotaiva, TAG_CMD_2PUNTI_DPTcategoria, TAG_CMD_2PUNTI_DPTprezzo, TAG_CMD_2PUNTI_DPTmaxprezzo, TAG_CMD_2PUNTI_DPTsecondoprezzo As String
    Private TAG_CMD_2PUNTI_DPTflagsetting, TAG_CMD_2PUNTI_DPTqtavendutacorrente, TAG_CMD_2PUNTI_DPTtotalevendite, TAG_CMD_2PUNTI_DPTqtavendutaaccumulata, TAG_CMD_2PUNTI_DPTtotalevenditeaccumulato, TAG_CMD_2PUNTI_DPTnaturaesenzione As String

    'DISCOUNT MARKUP
    Private TAG_CMD_GRAFFA As Integer
    Private TAG_CMD_GRAFFA_numero, TAG_CMD_GRAFFA_descrizione, TAG_CMD_GRAFFA_descrizionebreve, TAG_CMD_GRAFFA_commento, TAG_CMD_GRAFFA_codicediscountmarkup, TAG_CMD_GRAFFA_stato_tipo As String
    Private TAG_CMD_GRAFFA_commentoattivo, TAG_CMD_GRAFFA_flags, TAG_CMD_GRAFFA_totalepagamento As String

    'TAG Comando z2 Copia EJ
    Private TAG_CMD_z2 As Integer
    Private TAG_CMD_z2_numeroEJ, TAG_CMD_z2_numeroscontrino, TAG_CMD_z2_numerofattura, TAG_CMD_z2_numeronotacredito As String

    'TAG Comando z3 :Stampa TUTTE le X 
    Private TAG_CMD_z3 As Integer
    Private TAG_CMD_z3_numeroazzeramento, TAG_CMD_z3_dataazzeramento, TAG_CMD_z3_statoazzeramento, TAG_CMD_z3_datatrasmissione, TAG_CMD_z3_IDtrasmissione As String

    'TAG Comando 01 Lettura Z Ivati 
    Private TAG_CMD_0_1 As Integer
    Private TAG_CMD_0_1_nextZ As String
    'Matrici

    'TAG Comando 02 Lettura T Generico
    Private TAG_CMD_0_2 As Integer
    Private TAG_CMD_0_2_Z As String
    'Matrici

    'TAG Comando 03 Lettura Z Iva senza NDR 
    Private TAG_CMD_0_3 As Integer
    'Matrici

    'TAG Comando ateco 
    Private TAG_CMD_ateco As Integer
    Private TAG_CMD_ateco_Codice1, TAG_CMD_ateco_Descrizione1, TAG_CMD_ateco_Codice2, TAG_CMD_ateco_Descrizione2, TAG_CMD_ateco_Codice3, TAG_CMD_ateco_Descrizione3, TAG_CMD_ateco_Codice4, TAG_CMD_ateco_Descrizione4, TAG_CMD_ateco_Codice5, TAG_CMD_ateco_Descrizione5, TAG_CMD_ateco_CodiceAteco_VAT_A, TAG_CMD_ateco_CodiceAteco_VAT_B, TAG_CMD_ateco_CodiceAteco_VAT_C, TAG_CMD_ateco_CodiceAteco_VAT_D, TAG_CMD_ateco_CodiceAteco_VAT_E, TAG_CMD_ateco_Codice6, TAG_CMD_ateco_Descrizione6, TAG_CMD_ateco_Codice7, TAG_CMD_ateco_Descrizione7, TAG_CMD_ateco_Codice8, TAG_CMD_ateco_Descrizione8, TAG_CMD_ateco_Codice9, TAG_CMD_ateco_Descrizione9, TAG_CMD_ateco_Codice10, TAG_CMD_ateco_Descrizione10, TAG_CMD_ateco_Codice11, TAG_CMD_ateco_Descrizione11, TAG_CMD_ateco_Codice12, TAG_CMD_ateco_Descrizione12, TAG_CMD_ateco_CodiceAteco_N1, TAG_CMD_ateco_CodiceAteco_N2, TAG_CMD_ateco_CodiceAteco_N3, TAG_CMD_ateco_CodiceAteco_N4, TAG_CMD_ateco_CodiceAteco_N5, TAG_CMD_ateco_CodiceAteco_N6, TAG_CMD_ateco_CodiceAteco_Ventilazione As String

    'TAG Comando (e) Lettura controindicazioni ECR
    Private TAG_CMD_e As Integer
    Private TAG_CMD_e_VAT_A, TAG_CMD_e_VAT_B, TAG_CMD_e_VAT_C, TAG_CMD_e_VAT_D, TAG_CMD_e_VAT_E As String

    'TAG Comando 04 Lettura X1 con dettaglio contatori lotteria 
    Private TAG_CMD_0_4 As Integer
    Private TAG_CMD_0_4_CodiceLotteria, TAG_CMD_0_4_CodiceElettronico As String

    Private TAG_CMD_0_4_totalecontanti, TAG_CMD_0_4_totaleelettronico, TAG_CMD_0_4_totalenonriscosso As String
    Private TAG_CMD_0_4_totalescontoapagare, TAG_CMD_0_4_totaleticket As String

    'Caratteri speciali Text Similator
    Private cTilde As String 'é,è,à,ì,ù,ò

    Private BufferEst As String 'Buffer ricezione

    Private ReadIva As Boolean
    Private ReadRepa As Boolean

    'Mod RT-iD 15/11/2017
    Private RTstatoMFoRT As String
    Private RTinPeriodoInattivo As Boolean 'TRUE:Non fa stampa di nessune doc fiscale; FALSE:Fa stampa dii doc fiscale
    Private DataAttivazioneMF_RT As String
    Private TastoSelo As Integer '2=OZ; 1=marca; 0= non memorizzato

    ''' <summary>
    ''' A DateTime field starts at DateTime.MinValue. An elapsed time measured from it before the
    ''' first assignment comes out as a huge span rather than zero.
    ''' </summary>
    Private DataOraImporta As DateTime

    Private lChiudiCheckCodaServer As Boolean
    Private CheckCodaServerbusy As Boolean
    Private CheckCodaServerAttivo As Boolean
    Private CodaPausata As Boolean
    Private RiavviaImporta As Boolean
    Private InvioComandoPeriodoI As Boolean
    Private AnnulloSuErrore As Boolean 'Attvia cancellazione gestita a fine comando documento fiscale
    Private AnnulloRistampaSuTimeout As Boolean
    Private BufferXML As String
    Private BufferCompleto As Boolean
    Private RispostaLeggiXML As String 'Stringa di risposta 

    'FinePI MOD 1.0
    Private ChiudiPIinAvvio As Boolean
    Private LOGattivoPIavvio As Boolean
    Private TastiMainAttivi As Boolean

    Private SeleTX As Integer

    Private SalvaCartellaXMLcorr As String
    Private SalvaCartellaXMLlott As String
    Private TimeWaitPI As Long

    Private InseManuale As Boolean

    Private PDFbuffer As String
    Private NomeFilePDF As String
    Private PathNomeFilePDF As String

End Class
