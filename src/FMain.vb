' Holds the main window's form-level state: disposal of its component container plus fields for
' navigation buttons, layout panels, page controls, timers, a background thread and accordion menu
' elements. Dispose releases the container only on explicit disposal, then defers to the base
' form.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraBars
Imports System.Threading
Imports System.Drawing.Imaging
Imports System.Net
Imports System.Net.Mail
Imports NCalc
Imports DevExpress.XtraMap
Imports DevExpress.XtraReports
Imports System.ComponentModel
Imports DevExpress.XtraBars.Navigation
Imports TXTextControl
Imports TXTextControl.Windows.Forms
Imports DevExpress.LookAndFeel
Imports System.Net.Http
Imports System.Runtime.InteropServices
Imports DevExpress.XtraGauges.Core.Base
Imports DevExpress.Pdf
Imports Newtonsoft.Json
Imports System.Net.Http.Headers

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend Class FMain
    Inherits DevExpress.XtraEditors.XtraForm

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' components stays Nothing when the designer added no container components, so the check
        ' prevents a null dereference; finalizer calls (disposing False) skip managed cleanup.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' Base disposal runs in both cases and last, after the components are released.
        MyBase.Dispose(disposing)
    End Sub

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    Friend WithEvents NavButton17 As DevExpress.XtraBars.Navigation.NavButton
    Friend WithEvents NavButton19 As DevExpress.XtraBars.Navigation.NavButton
    Friend WithEvents Panel2 As Panel
    Friend WithEvents SplitContainer1 As SplitContainer

    Dim TRDSYNC As Thread

    ''' <summary>
    ''' System.Threading timers call back on pool threads, so callbacks touching controls must
    ''' marshal to the form's thread.
    ''' </summary>
    Public Orologio As System.Threading.Timer
    Public Icona As System.Threading.Timer

    Public PaginaOpzioni As COpzioni
    Public PaginaBenvenuto As CBenvenuto
    Public PaginaReport As CElencoReport
    Public PaginaMyNios As CMyNios
    Public PaginaStore As CPaginaStore
    Public FV As FVendita

    Private EtichettaPartenza As Label
    Public ContenitoreNotifiche As CNotifiche
    Public ContenitoreGuidaAI As FGuidaAI

    Private Messaggio As DatMessaggio

    Private WebPromo As Microsoft.Web.WebView2.WinForms.WebView2

    Public EtichettaDB As AccordionControlElement
    Public VoceMenuAttuale As AccordionControlElement
    Public MenuAperti As AccordionControlElement

    Private tricona As System.Timers.Timer
End Class
