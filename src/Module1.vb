''' <summary>
''' Holds the program-wide settings and state that forms read and write directly as module fields:
''' the printer link (transport, address, port, timeouts), identity and tax data read from the
''' printer, configuration counts, flags for the Importa and DaiFumetto threads, technician access,
''' and mail provider settings. CL_ENUM gives names to the transport codes and DGFE reading formats,
''' so they can be compared with the plain integers kept here. The transmission form, for example,
''' opens its link from CommType, IPprint and PortaUDP, and sets RestartComunicazione when it
''' closes. LeggiFil and RiavviaServ declare parameterless callback signatures.
''' </summary>
Public Module CL_ENUM

    ''' <summary>Collegamento con la stampante: il valore coincide con CommType.</summary>
    Public Enum CommTypeEnum
        SERIALE = 1
        UDP = 2
        TCP = 3
        TCP_DCR = 4
    End Enum

    ''' <summary>Formato della lettura DGFE (campo T dei comandi @/): 0 solo descrizione estesa, 2 record con TAG.</summary>
    Public Enum TipoPrnDFGE
        PrinterLISTA = 0
        PrinterLISTARICEVUTA = 2
    End Enum

End Module

Public Delegate Sub LeggiFil()
Public Delegate Sub RiavviaServ()

Public Module Module1

    ' percorso e versione programma
    Public Property AppPath As String = ""
    Public AppVersion As String = ""

    ' collegamento con la stampante
    Public CommType As Integer = 1          ' 1 RS232 / 2 UDP / 3 TCP / 4 TCP_DCR
    Public PortaCOM As Integer = 1
    Public PortaSpeed As Integer = 115200
    ''' <summary>
    ''' IPprint and PortaUDP address the printer for both transports; the TCP path connects to the
    ''' same port number as the UDP one.
    ''' </summary>
    Public IPprint As String = "0.0.0.0"
    Public PortaUDP As Integer = 9101       ' porta UDP e TCP
    Public TimeoutRisposta As Long = 60000
    Public DefProtoTimeout As Integer = 60000
    Public InviaCAN As Integer = 1
    ''' <summary>
    ''' Prepended to every UDP command before it is framed.
    ''' </summary>
    Public PrimoCarattere As String = ""
    Public StampanteConnessa As Boolean = False
    ''' <summary>
    ''' Set True by the transmission form as it closes, after it has closed its own socket.
    ''' </summary>
    Public RestartComunicazione As Boolean = False

    ' dati stampante
    Public Modello As String = ""
    Public Matricola As String = ""
    Public VersioneFW As String = ""
    Public VersioneFWfiscale As String = ""
    ''' <summary>
    ''' When False, a printer reply coded 52 counts as success and raises AltreChiusureInData; when
    ''' True, the same code is a failure.
    ''' </summary>
    Public ModelloNewFW As Boolean = False
    Public StatoStampanteMF_RT As String = ""
    Public MaxColScontrinoHydra As Integer = 0
    ''' <summary>
    ''' VB array bounds are inclusive upper indexes, so aVAT holds 5 entries (0 to 4), AlIVA holds
    ''' 20, and aNewVAT and aNewNat hold 12 each.
    ''' </summary>
    Public aVAT(4) As Integer
    Public AlIVA(19) As Integer
    Public aNewVAT(11) As Integer
    Public aNewNat(11) As String

    ' parametri stampante (ImpostaParaStampante)
    Public NrigheHeader As Integer
    Public NrigheFooter As Integer
    Public LogoHeader As Boolean
    Public LogoFooter As Boolean
    Public Npagamenti As Integer
    Public Nmessaggi As Integer
    Public Nreparti As Integer
    Public NPlu As Integer
    Public aParametriS(25) As Integer
    Public NumColoDisplay As Integer
    Public MaxColScontrino As Integer
    Public MaxR1 As Integer
    Public MaxR2 As Integer

    ' thread Importa e DaiFumetto
    Public ImportaAttivo As Boolean = False
    Public Importabusy As Boolean = False
    Public lChiudiImporta As Boolean = False
    Public DaiFumettoAttivo As Boolean = False
    Public DaiFumettobusy As Boolean = False
    Public lChiudiDaiFumetto As Boolean = False

    ' audio e fumetti
    Public BloccaAudio As Boolean = False
    Public BloccaFumetto As Boolean = False

    ' tecnico
    Public PassTecnico As String = ""
    Public TecnicoAttiva As String = "111111111111"
    Public TecnicoLoggato As Boolean = False
    Public AttivazioniCambiate As Boolean = False
    Public RicaricaIVARepartiPagamenti As Boolean = True
    Public aStepProcedura(5) As Integer
    Public nStepProcedura As Integer = 1
    Public WaitTecnico As Boolean = False
    Public WaitAggiornamentoFW As Boolean = False
    Public ModiAggiornamentoFW As Boolean = False

    ' etichette intestazione passate alle finestre figlie
    Public SalvaLabel1 As String = ""
    Public SalvaLabel2 As String = ""
    Public SalvaLabel327 As String = ""

    ' finestre figlie
    Public TipoDFGE As Integer = 0
    Public WaitDFGE As Boolean = False
    Public WaitTXLotteria As Boolean = False
    Public SalvaChiusuraMax As Integer = 0
    Public DocuSele As Integer = 0
    Public SeleDocumento As Integer = 0
    Public WaitEstensioni As Boolean = False
    Public ModiEstensioni As Boolean = False

    ' pagamenti "non riscosso" per reso (UsoComeECR)
    Public PagamentoNRservizi As String = ""
    Public PagamentoNRfatture As String = ""

    ' provider mail (Mail_parametri.ini)
    Public Mail_Mittente As String = ""
    Public Mail_Username As String = ""
    Public Mail_Password As String = ""
    Public Mail_SMTP As String = ""
    Public Mail_Porta As Integer = 0

End Module
