' Declares part of a DevExpress XtraForm, with its controls and its state fields. Several of the
' fields are Public, so other code can read and set them directly. Option Strict Off lets this
' class use late binding and implicit narrowing conversions without compile errors.
Option Strict Off

Imports System.Drawing.Imaging
Imports System.Security
Imports System.Security.Cryptography
Imports System.Threading
Imports System.Web
Imports DevExpress.XtraBars.Navigation
Imports GraphicsDLL
Imports MoonSharp
Imports Newtonsoft
Imports Zenrerex.ALBOPRETORIO
Imports Zenrerex.Pop3Client

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FStart
    Inherits DevExpress.XtraEditors.XtraForm

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer


    ''' <summary>
    ''' WithEvents lets handlers in other parts of this partial class attach to these controls
    ''' through Handles clauses.
    ''' </summary>
    Friend WithEvents LinkLabel17 As LinkLabel
    Friend WithEvents LinkLabel18 As LinkLabel
    Friend WithEvents LinkLabel19 As LinkLabel
    Friend WithEvents LinkLabel20 As LinkLabel
    Friend WithEvents LinkLabel21 As LinkLabel
    Friend WithEvents LinkLabel22 As LinkLabel
    Friend WithEvents LinkLabel23 As LinkLabel
    Friend WithEvents LinkLabel24 As LinkLabel
    Friend WithEvents LinkLabel25 As LinkLabel
    Friend WithEvents LinkLabel26 As LinkLabel
    Friend WithEvents LinkLabel27 As LinkLabel
    Friend WithEvents HyperlinkLabelControl4 As DevExpress.XtraEditors.HyperlinkLabelControl
    Friend WithEvents PictureBox22 As PictureBox
    Friend WithEvents LinkLabel31 As LinkLabel
    Friend WithEvents LinkLabel30 As LinkLabel
    Friend WithEvents LinkLabel29 As LinkLabel
    Friend WithEvents LinkLabel28 As LinkLabel
    Friend WithEvents CheckEdit4 As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents LinkLabel32 As LinkLabel
    Friend WithEvents CTestone6 As CTestone
    ''' <summary>
    ''' Despite its name this is a ComboBoxEdit, so it offers a drop-down list as well as free text
    ''' entry.
    ''' </summary>
    Friend WithEvents TextEdit1 As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents WebView21 As Microsoft.Web.WebView2.WinForms.WebView2
    Friend WithEvents TableLayoutPanel5 As TableLayoutPanel

    Private ContaSlide As Integer
    Private ListaTemplate As Dictionary(Of String, Object)
    ''' <summary>
    ''' Declared without WithEvents, so its Tick event can only be handled by wiring it with
    ''' AddHandler.
    ''' </summary>
    Private Timer1 As System.Windows.Forms.Timer
    ''' <summary>
    ''' Each entry is a Json.NET JObject, so its values are read by key at run time rather than
    ''' through typed properties.
    ''' </summary>
    Private Prefissi As List(Of Newtonsoft.Json.Linq.JObject)
    ''' <summary>
    ''' These Boolean fields start as False and the Integer fields start as zero until some code
    ''' assigns them.
    ''' </summary>
    Public EsisteInfo As Boolean
    Public EsisteContatori As Boolean
    Public EsisteCostanti As Boolean
    Public GGUIDAcquisto As String
    Public LinkAcquisto As String
    Public NuovoDatabase As Boolean
    Public NuovoUtenteCloud As Boolean
    Public EmailAccount As String
    Public PasswordTemporanea As Boolean
    Public LinkEmailAccount As String
    Public Mail_Invito As String
    Public contasecondimail As Integer
    Public Conferma As Boolean
    Private Sincro As CSincro
    Public Storia As TipoStoria
    Public NUOVO As Boolean
    Private AggiuntaAccount As Boolean
    ''' <summary>
    ''' The four character-set constants hold 26 uppercase, 26 lowercase, 10 digit and 9 special
    ''' characters, 71 in all.
    ''' </summary>
    Private Const Upper As String = "ABCDEFGHIJKLMNOPQRSTUVWXYZ"
    Private Const Lower As String = "abcdefghijklmnopqrstuvwxyz"
    Private Const Digits As String = "0123456789"
    Private Const Specials As String = "!@#$%&*+?"
    ''' <summary>
    ''' Being ReadOnly, it can only be assigned in its declaration or in a constructor.
    ''' RandomNumberGenerator produces cryptographically strong random bytes.
    ''' </summary>
    Private ReadOnly rng As RandomNumberGenerator
    Public SAccount As CPocketSell.CSettaggi
    Public SSistema As CSistema
    Private NuovoAccount As Boolean
    Private DbLocale As Boolean
    Private PerUtente As Boolean
    Private ParametriDataBase As Dictionary(Of String, Object)
    Private _Titolo As String
    Private LinkInizialeSceltaTemplate As String
    Private SemeSceltaTemplate As String
    Private NomeSceltaTemplate As String
    Private LinkSceltaTemplate As String
    Private ListaLinkTemplate As List(Of String)
    Private Info As CDettaglioMobile
    Private VecchioSistema As String
    Private UserVecchioSistema As String
    Private PasswordVecchioSistema As String
    Private PremutoMouse As Boolean
End Class
