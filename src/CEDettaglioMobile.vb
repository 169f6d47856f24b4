' Shows the mobile layout of a database table as a user control. Assigning TabellaDB, directly or
' by setting NomeTabella, first applies a stored mobile scheme from so_schemesmo to the field
' definitions. It then clears the previous layout and builds sections and detail tables according
' to the table's module type. It wraps each field in a CCampoMobileDummy kept in _ElencoCampi, and
' every section receives that same dictionary object. Additional tables listed in the so_tables
' param are added to Tabelle before InserisciCampi runs last.
Imports System.Data.SqlClient
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.Utils
Imports Microsoft.SqlServer
Imports Newtonsoft
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports MoonSharp.Interpreter
Imports DevExpress.XtraEditors
Imports DevExpress.XtraSpreadsheet
Imports DevExpress.Spreadsheet
Imports Microsoft.Web.WebView2.Core
Imports Microsoft.Web.WebView2.WinForms

Partial Class CEDettaglioMobile
    Inherits System.Windows.Forms.UserControl

    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TABPrincipale As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents TableLayoutPanel2 As System.Windows.Forms.TableLayoutPanel
    ''' <summary>
    ''' Documents that have a rows table use all four sections. Anagrafica, Nessuno and Agenda
    ''' tables, including documents without a rows table, use only this first one.
    ''' </summary>
    Friend WithEvents CeSchemaMobile1 As Zenrerex.CESezioneMobile
    Friend WithEvents TableLayoutPanel3 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents TableLayoutPanel4 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents CeSchemaMobile2 As Zenrerex.CESezioneMobile
    Friend WithEvents CeSchemaMobile3 As Zenrerex.CESezioneMobile
    Friend WithEvents CeSchemaMobile4 As Zenrerex.CESezioneMobile



    ''' <summary>
    ''' Returns True as soon as any field's MODATT is set or any table reports modified fields, and
    ''' otherwise falls back to the stored flag. The setter therefore only changes that fallback and
    ''' cannot clear pending changes held by fields or tables.
    ''' </summary>
    Public Property MODATT() As Boolean
        Get
            For Each NomeCampo As String In New List(Of String)(_ElencoCampi.Keys)
                If _ElencoCampi(NomeCampo).MODATT Then
                    Return True
                End If
            Next
            For Each NomeTabella As String In New List(Of String)(_Tabelle.Keys)
                If _Tabelle(NomeTabella).CampiModificati.Count > 0 Then
                    Return True
                End If
            Next
            Return _MODATT
        End Get
        Set(ByVal value As Boolean)
            _MODATT = value
        End Set
    End Property
    ''' <summary>
    ''' The rows table of a document is keyed by its exact name. Additional tables are keyed by a
    ''' new GUID, so their names cannot be looked up here.
    ''' </summary>
    Public Property Tabelle As Dictionary(Of String, CETabellaMobile)
        Get
            Return _Tabelle
        End Get
        Set(ByVal value As Dictionary(Of String, CETabellaMobile))
            _Tabelle = value
        End Set
    End Property
    ''' <summary>
    ''' Setting the name builds a new CTabellaDB through MMain.DB and assigns it to TabellaDB, which
    ''' runs the whole rebuild below. The rebuild then overwrites _NomeTabella with the table
    ''' object's own name.
    ''' </summary>
    Public Property NomeTabella As String
        Get
            Return _NomeTabella
        End Get
        Set(ByVal value As String)
            _NomeTabella = value
            TabellaDB = MMain.DB.CreaCTabellaDB(MMain.NT.Sistema, value)
        End Set
    End Property
    ''' <summary>
    ''' Sections were given the dictionary object in use at the last rebuild, so replacing it here
    ''' is not seen by them until TabellaDB is assigned again.
    ''' </summary>
    Public Property ElencoCampi As Dictionary(Of String, CCampoMobileDummy)
        Get
            Return _ElencoCampi
        End Get
        Set(ByVal value As Dictionary(Of String, CCampoMobileDummy))
            _ElencoCampi = value
        End Set
    End Property
    Private _TabellaDB As CDati.CTabellaDB
    Public Property TabellaDB() As CDati.CTabellaDB
        Get
            Return _TabellaDB
        End Get
        Set(value As CDati.CTabellaDB)
            ' Any exception during the rebuild is reported by message only and swallowed, so the
            ' control can be left with the layout already cleared but only partly rebuilt.
            Try

                _TabellaDB = value

                ' The scheme overlay needs both a scheme GUID and a table. With no table, the code
                ' skips straight to clearing the layout.
                If GGUIDSchemaMobile <> "" AndAlso Not IsNothing(value) Then

                    ' Single quotes in the GUID are doubled so the value stays inside the SQL
                    ' string literal.
                    Dim DtabelleSchemi = MMain.NT.Sistema.Tabella("SELECT * FROM so_schemesmo WHERE gguid='" & Replace(GGUIDSchemaMobile, "'", "''") & "'")
                    If DtabelleSchemi.Rows.Count > 0 Then
                        ' The schemetable column holds a JSON array of objects. NC names the
                        ' field, and IND, INDPA, PAN, LAB, LAB2, PARA and STYLE fill the
                        ' properties set below.
                        Dim ElencoCampiSchema As JArray = JsonConvert.DeserializeObject(Of JArray)(DtabelleSchemi.Rows(0)("schemetable"))
                        For Each CampoSchema As JObject In ElencoCampiSchema
                            ' Scheme entries naming a field the table does not have are ignored.
                            If _TabellaDB.ListaCampi.Contains(CampoSchema("NC").ToString) Then
                                _TabellaDB.Campi(CampoSchema("NC").ToString).Indice = CampoSchema("IND")
                                _TabellaDB.Campi(CampoSchema("NC").ToString).IndicePannello = CampoSchema("INDPA")
                                _TabellaDB.Campi(CampoSchema("NC").ToString).Pannello = CampoSchema("PAN").ToString
                                _TabellaDB.Campi(CampoSchema("NC").ToString).EtichettaCampo = CampoSchema("LAB").ToString
                                _TabellaDB.Campi(CampoSchema("NC").ToString).EtichettaCampo2 = CampoSchema("LAB2").ToString
                                ' PARA is optional. STYLE is read unconditionally and must contain
                                ' L, while H is applied only when present.
                                If Not IsNothing(CampoSchema("PARA")) Then
                                    _TabellaDB.Campi(CampoSchema("NC").ToString).Parametri = CampoSchema("PARA").ToObject(Of Dictionary(Of String, Object))
                                End If
                                _TabellaDB.Campi(CampoSchema("NC").ToString).Stile = CampoSchema("STYLE").ToObject(Of Dictionary(Of String, Object))
                                ' The L value of the style is cast to the TipLarghezza
                                ' enumeration.
                                _TabellaDB.Campi(CampoSchema("NC").ToString).Larghezza = CType(_TabellaDB.Campi(CampoSchema("NC").ToString).Stile("L"), CDati.CCampo.TipLarghezza)
                                If _TabellaDB.Campi(CampoSchema("NC").ToString).Stile.ContainsKey("H") Then
                                    _TabellaDB.Campi(CampoSchema("NC").ToString).Altezza = CType(_TabellaDB.Campi(CampoSchema("NC").ToString).Stile("H"), Integer)
                                End If
                            End If
                        Next

                    End If

                End If

                ' Tabelle, both section lists, the fields and TabelleAggiuntive are emptied here,
                ' and the tables' controls are removed from the layout.
                For Each TabellaVecchia As CETabellaMobile In Tabelle.Values
                    Me.TableLayoutPanel2.Controls.Remove(TabellaVecchia)
                Next
                Tabelle.Clear()
                TabelleAggiuntive.Clear()
                Sezioni.Clear()
                SezioniOrdinabili.Clear()
                _ElencoCampi.Clear()

                ' The caption is set even when the new table is Nothing. In that case, without a
                ' scheme name, it shows the translated MOBILESCHEMA text followed by a space and
                ' an empty name.
                If NomeSchemaMobile = "" Then
                    Me.Label1.Text = MMain.NT.TR("MOBILESCHEMA") & " " & If(IsNothing(_TabellaDB), "", _TabellaDB.NomeTabella)
                Else
                    Me.Label1.Text = NomeSchemaMobile
                End If

                ' A Nothing table leaves the control empty after the clearing above.
                If IsNothing(value) Then Exit Property

                _TabellaDB = value
                _NomeTabella = _TabellaDB.NomeTabella

                ' For a document table named X, the code looks for a table named X followed by
                ' SuffissoRighe. If that exists, it creates a grid for it in row 1 of the layout
                ' and registers it both in TabelleAggiuntive (lower-cased key) and in Tabelle.
                If _TabellaDB.TipoTabella = CDati.TipoModulo.Documento Then
                    If MMain.DB.EsisteTabella(_NomeTabella & MMain.NT.SuffissoRighe, MMain.NT.Sistema) Then
                        Dim TabellaPrincipale As New CETabellaMobile
                        TabellaPrincipale.PaginaTAB = Me.TABPrincipale
                        TabellaPrincipale.Margin = New System.Windows.Forms.Padding(0)
                        TabellaPrincipale.NomeTabella = _TabellaDB.NomeTabella & MMain.NT.SuffissoRighe
                        ' Filtering and sorting are turned off on the rows grid.
                        TabellaPrincipale.VistaGriglia.OptionsCustomization.AllowFilter = False
                        TabellaPrincipale.VistaGriglia.OptionsCustomization.AllowSort = False
                        TabelleAggiuntive.Add(LCase(TabellaPrincipale.NomeTabella), TabellaPrincipale)
                        Me.TableLayoutPanel2.Controls.Add(TabellaPrincipale, 0, 1)
                        TabellaPrincipale.Dock = DockStyle.Fill
                        _Tabelle.Add(TabellaPrincipale.NomeTabella, TabellaPrincipale)

                        ' The first section gets panel code "-2" and the other three get "-4".
                        CeSchemaMobile1.Pannello = "-2"
                        CeSchemaMobile2.Pannello = "-4"
                        CeSchemaMobile3.Pannello = "-4"
                        CeSchemaMobile4.Pannello = "-4"

                        ' The field dictionary is still empty at this point; the sections see the
                        ' entries added later in this setter because they hold the same object.
                        CeSchemaMobile1.ElencoCampiTotali = _ElencoCampi
                        CeSchemaMobile2.ElencoCampiTotali = _ElencoCampi
                        CeSchemaMobile3.ElencoCampiTotali = _ElencoCampi
                        CeSchemaMobile4.ElencoCampiTotali = _ElencoCampi

                        CeSchemaMobile1.Dettaglio = Me
                        CeSchemaMobile2.Dettaglio = Me
                        CeSchemaMobile3.Dettaglio = Me
                        CeSchemaMobile4.Dettaglio = Me

                        CeSchemaMobile1.PaginaTAB = TABPrincipale
                        CeSchemaMobile2.PaginaTAB = TABPrincipale
                        CeSchemaMobile3.PaginaTAB = TABPrincipale
                        CeSchemaMobile4.PaginaTAB = TABPrincipale

                        Sezioni.Add(CeSchemaMobile1)
                        Sezioni.Add(CeSchemaMobile2)
                        Sezioni.Add(CeSchemaMobile3)
                        Sezioni.Add(CeSchemaMobile4)

                    Else
                        ' The type is changed on the CTabellaDB object itself, so the downgraded
                        ' table falls into the single-section branch below.
                        _TabellaDB.TipoTabella = CDati.TipoModulo.Anagrafica
                    End If
                End If
                ' Row 0 takes the full height and rows 1 and 2 collapse to zero. A type that is
                ' neither Documento nor one of these three gets no section at all.
                If _TabellaDB.TipoTabella = CDati.TipoModulo.Anagrafica Or _TabellaDB.TipoTabella = CDati.TipoModulo.Nessuno Or _TabellaDB.TipoTabella = CDati.TipoModulo.Agenda Then
                    Me.TableLayoutPanel2.RowStyles(0).SizeType = SizeType.Percent
                    Me.TableLayoutPanel2.RowStyles(0).Height = 100.0
                    Me.TableLayoutPanel2.RowStyles(2).Height = 0.0
                    Me.TableLayoutPanel2.RowStyles(1).Height = 0.0

                    CeSchemaMobile1.Pannello = ""
                    CeSchemaMobile1.Dettaglio = Me
                    CeSchemaMobile1.PaginaTAB = TABPrincipale
                    CeSchemaMobile1.ElencoCampiTotali = _ElencoCampi
                    Sezioni.Add(CeSchemaMobile1)
                End If

                ' Every field gets a wrapper coloured from the CDS, CDT and CTE style keys. TF 0
                ' gives the regular mobile font, 1 bold and 2 italic; any other value leaves the
                ' label font unchanged.
                For Each NomeCampo As String In _TabellaDB.ListaCampi
                    Dim Campo As New CCampoMobileDummy
                    Campo.Campo = _TabellaDB.Campi(NomeCampo)
                    Campo.BackColor = MMain.NT.COLORE(Campo.Campo.Stile("CDS"))
                    Campo.LabelControl2.ForeColor = MMain.NT.COLORE(Campo.Campo.Stile("CDT"))
                    Campo.LabelControl1.ForeColor = MMain.NT.COLORE(Campo.Campo.Stile("CTE"))
                    If CType(Campo.Campo.Stile("TF"), Integer) = 0 Then
                        Campo.LabelControl2.Font = New Font(MMain.FontCampoMobile.Name, MMain.FontCampoMobile.Size)
                    End If
                    If CType(Campo.Campo.Stile("TF"), Integer) = 1 Then
                        Campo.LabelControl2.Font = New Font(MMain.FontCampoMobile.Name, MMain.FontCampoMobile.Size, FontStyle.Bold)
                    End If
                    If CType(Campo.Campo.Stile("TF"), Integer) = 2 Then
                        Campo.LabelControl2.Font = New Font(MMain.FontCampoMobile.Name, MMain.FontCampoMobile.Size, FontStyle.Italic)
                    End If

                    ' If a field name is already present, the existing entry is kept.
                    If Not _ElencoCampi.ContainsKey(Campo.Campo.NomeCampo) Then
                        _ElencoCampi.Add(Campo.Campo.NomeCampo, Campo)
                    End If
                Next


                ' The table's row in so_tables may carry a param with an additional_tables array
                ' of table names.
                Dim Dvowner As DataTable = MMain.NT.Sistema.Tabella("SELECT * FROM so_tables WHERE tablename='" & Replace(_NomeTabella, "'", "''") & "'")
                If Dvowner.Rows.Count > 0 Then
                    ' ci sono delle tabelle aggiuntive
                    Dim DatiTabella As Dictionary(Of String, Object) = MMain.NT.ConvertiInDizionario(Dvowner.Rows(0)("param"))
                    If Not IsNothing(DatiTabella) AndAlso DatiTabella.ContainsKey("additionals_tables") Then
                        Dim Atables As JArray = DatiTabella("additionals_tables")
                        ' Each name not already a key of Tabelle becomes a new table linked back
                        ' to this control. It is not placed in the layout or in TabelleAggiuntive
                        ' here. Because earlier additions are GUID-keyed, a name repeated in the
                        ' array produces one table per occurrence.
                        For Each Jtable As JValue In Atables
                            Dim Chiave As String = Jtable.ToString
                            If Not Tabelle.ContainsKey(Chiave) Then
                                Dim TabellaP As New CETabellaMobile
                                TabellaP.NomeTabella = Jtable.ToString
                                TabellaP.Dettaglio = Me
                                Tabelle.Add(Guid.NewGuid.ToString, TabellaP)
                            End If
                        Next
                    End If
                End If


                ' Runs only after fields, sections and tables are all registered, so it works on
                ' the complete set.
                InserisciCampi()

            Catch ex As Exception
                MMain.FM.VisualizzaErrore(ex.Message)
            End Try
        End Set
    End Property
End Class
