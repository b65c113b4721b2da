' Declares the Main form's constructor, its disposal logic, and the fixed-size arrays and endpoint
' that its other members share as form-wide state. The constructor only runs InitializeComponent,
' so the designer controls exist before any later code uses them, while every array field here is
' allocated with its fixed size when the form is constructed.
Option Explicit On
Imports System.ComponentModel
Imports System.IO.Ports
Imports System.Net
Imports System.Net.Sockets
Imports System.Windows.Forms

Partial Public Class Main
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' A VB bound of 0 gives a single element, so each of these four arrays holds exactly one byte.
    ''' </summary>
    Private bACK(0) As Byte
    Private bNAK(0) As Byte
    Private bENQ(0) As Byte
    Private bCAN(0) As Byte

    ''' <summary>
    ''' VB bounds are inclusive, so aRep holds 8 strings, aTastoF 6 and aMess 10; the trailing As
    ''' String types all three.
    ''' </summary>
    Private aRep(7), aTastoF(5), aMess(9) As String
    Private aHead(11) As String
    Private aFoot(5) As String

    ''' <summary>
    ''' Starts as any address with port 0, naming no particular remote host.
    ''' </summary>
    Private RemoteIpEndPoint As New IPEndPoint(IPAddress.Any, 0)

    Private aTAG_Ecc(9), aTAG_Eccnumriga(9) As Integer
    Private aTAG_Ecccom(9), aTAG_Eccreply(9), aTAG_Eccdevstatus(9), aTAG_Eccfiscalstatus(9), aTAG_Eccdescerr(9), aTAG_Eccazione(9) As String

    Private aTAG_CMD_0_iva(4), aTAG_CMD_9_acciva(4), aTAG_CMD_9_acciv(6) As String
    Private aTAG_CMD_0_1_NetAmount(4), aTAG_CMD_0_1_VatAmount(4), aTAG_CMD_0_1_NetAmountRM(4), aTAG_CMD_0_1_NetAmountANN(4), aTAG_CMD_0_1_TotalSales(5), aTAG_CMD_0_1_TotalRM(5), aTAG_CMD_0_1_TotalANN(5) As String
    Private aTAG_CMD_0_2_tipo(11), aTAG_CMD_0_2_imposta(4), aTAG_CMD_0_2_ammontare(11), aTAG_CMD_0_2_importoparziale(11), aTAG_CMD_0_2_totaleammontareresi(11), aTAG_CMD_0_2_totaleammontareannulli(11), aTAG_CMD_0_2_beniinsospeso(11), aTAG_CMD_0_2_nonriscossoservizi(11), aTAG_CMD_0_2_nonriscossofatture(11), aTAG_CMD_0_2_nonriscossoDCRaSSN(11), aTAG_CMD_0_2_nonriscossoomaggi(11) As String
    ''' <summary>
    ''' Typed Object rather than String, so slots may hold values of any type; bound 131 gives 132
    ''' slots.
    ''' </summary>
    Private aTAG_CMD_0_2_dati_Iva(131) As Object
    Private aTAG_CMD_0_3_totaleivatoiva(4), aTAG_CMD_0_3_totalenatura(5), aTAG_CMD_0_3_totalenromaggiiva(4), aTAG_CMD_0_3_totalenromagginatura(5), aTAG_CMD_0_3_totaleiva(11), aTAG_CMD_0_3_totalenromaggi(11) As String
    Private aTAG_CMD_0_4_totaleivato(11), aTAG_CMD_0_4_totaleivaservizi(11) As String

    ''' <summary>
    ''' Holds 512 entries, indices 0 to 511.
    ''' </summary>
    Private aLogoRow(511) As String

    Private aPOS(20) As Integer

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally block makes sure the base form is disposed even if disposing the components
        ' throws.
        Try
            ' When disposing is False the call comes from finalization, so managed components are
            ' left alone; components is Nothing if the designer created none.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
