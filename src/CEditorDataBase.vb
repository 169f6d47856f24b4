''' <summary>
''' The database panel of the options page: the databases (systems) of the current account,
''' deleted ones left out as in the database menu: label, name, cloud or local, and the file of a
''' local one. It is reloaded when a template adds a database. The list is read only:
''' databases are made, opened and removed from the start window and the database menu.
''' </summary>
Partial Friend Class CEditorDataBase
    Implements IOpzioni

    Public Sub New()
        InitializeComponent()
        Me.BackColor = MMain.NT.ColoreSfondo
        CTabella1.Sfondo = MMain.NT.ColoreSfondo
    End Sub

    Friend ReadOnly Property MODATT As Boolean Implements IOpzioni.MODATT
        Get
            Return CTabella1.MODATT
        End Get
    End Property

    ''' <summary>Loads the databases of the current account into the grid.</summary>
    Friend Function CaricaDataBase(ByRef errore As CPocketSell.CErrore) As Boolean
        errore.Reset()
        Try
            ' Columns and buttons are built only on the first call; later calls only reload the data.
            If CTabella1.VistaGriglia.Columns.Count = 0 Then
                CTabella1.VistaGriglia.OptionsCustomization.AllowColumnMoving = False
                CTabella1.VistaGriglia.OptionsCustomization.AllowColumnResizing = False
                CTabella1.VistaGriglia.OptionsCustomization.AllowFilter = False
                CTabella1.VistaGriglia.OptionsCustomization.AllowSort = False

                CTabella1.VisualizzaBottoni = False
                CTabella1.SelezioneMultipla = False

                For Each Colonna As Object() In {New Object() {CDati.TipoCampo.Testo, "label", "LABEL", 250},
                                                 New Object() {CDati.TipoCampo.Testo, "name", "DBNAME", 200},
                                                 New Object() {CDati.TipoCampo.Check, "cloud", "CLOUD", 70},
                                                 New Object() {CDati.TipoCampo.Testo, "path", "DBPATH", 400}}
                    Dim Campo As New CDati.CCampo(CType(Colonna(0), CDati.TipoCampo), CStr(Colonna(1)), MMain.NT.TR(CStr(Colonna(2))), CInt(Colonna(3)), MMain.NT.ColoreTestoColonna, MMain.NT.ColoreDisattivatoCampo)
                    Dim c As DevExpress.XtraGrid.Columns.GridColumn = MMain.DB.AggiungiColonnaGriglia(MMain.NT.Sistema, CTabella1.VistaGriglia, CTabella1, Campo, False, errore, False)
                    If IsNothing(c) Then Return False
                    c.ToolTip = ""
                Next
            End If

            Dim Tabella As New DataTable("databases")
            Tabella.Columns.Add("label", GetType(String))
            Tabella.Columns.Add("name", GetType(String))
            Tabella.Columns.Add("cloud", GetType(Boolean))
            Tabella.Columns.Add("path", GetType(String))
            If MMain.NT.AccountMCP.ContainsKey(MMain.NT.AccountAttuale) Then
                For Each Sistema As CSistema In MMain.NT.AccountMCP(MMain.NT.AccountAttuale).Sistemi
                    If Sistema.Eliminato Then Continue For
                    ' Only a local Access database has a file to show.
                    Tabella.Rows.Add(Sistema.Etichetta, Sistema.NomeSistema, Sistema.Cloud, If(Sistema.Cloud, "", Sistema.PercorsoDataBase))
                Next
            End If
            CTabella1.TabellaDati = Tabella
        Catch ex As Exception
            errore.CodiceErrore = "E284"
            errore.MessaggioErrore = ex.Message
            Return False
        End Try
        Return True
    End Function

    ''' <summary>The list is read only, so there is nothing to write.</summary>
    Friend Function Salva(ByRef errore As CPocketSell.CErrore) As Boolean Implements IOpzioni.Salva
        errore.Reset()
        CTabella1.MODATT = False
        Return True
    End Function
End Class
