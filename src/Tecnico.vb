Imports System.Net
Imports Microsoft.Win32
Imports System.Net.Sockets
Imports iTextSharp
Imports iTextSharp.text.pdf
Imports Microsoft.VisualBasic.FileIO
Imports System.ComponentModel
Partial Public Class Tecnico
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Each array holds exactly one byte, because a VB bound is the upper index; sized for a single
    ''' control byte.
    ''' </summary>
    Dim bACK(0) As Byte
    Dim bNAK(0) As Byte
    Dim bENQ(0) As Byte
    Dim bCAN(0) As Byte
    Dim RemoteIpEndPoint As IPEndPoint = New IPEndPoint(IPAddress.Any, 0)
    Dim aAliqIVA(4) As Integer          'Aliquote IVA esistenti
    ''' <summary>
    ''' Index i of both arrays is the same department, with 20 entries (0 to 19), so keep them in
    ''' step.
    ''' </summary>
    Dim aRepIVA(19), aRepNat(19) As Integer   'Aliquote IVA e Natura assegnate ai Reparti
    Dim aAliIVA(11), aIVAnat(11) As Integer 'Aliquote esistenti
    Dim aRepTip(19) As Integer ':Reparti differenziati 
    Dim aPagamTipo(19) As String  'Valore da associare alla prima opzione di Riga associata ai pagamenti (PagamPT)
    Dim aPagamTipoDett(19) As String  'Valore da associare ai campi Margine degli oggetti clsPagamPT
    Dim aPagamDesc(19) As String  'Descrizione del pagamento da stampare sullo scontrino

    Public Sub New()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' Runs in Finally so the base form is disposed even if disposing the components
            ' throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub
End Class
