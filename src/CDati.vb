Imports System.Data.OleDb
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

''' <summary>
''' The data layer (MMain.DB): metadata of tables and fields, file store, archives, trash,
''' notifications and the sync queue, on the system's OleDb connection (Jet or SQL Server).
''' </summary>
Friend Class CDati

#Region "Enums"

    ''' <summary>
    ''' Only Access selects the Jet forms in TipoSQL, ColonneCampo and PreparaCampoXSQL; SQLServer
    ''' and Nessuno both get the SQL Server forms.
    ''' </summary>
    Public Enum TipoDataBase
        Access = 0
        SQLServer = 1
        Nessuno = 2
    End Enum

    ''' <summary>Field types, as stored in so_fields.fieldtype.</summary>
    Public Enum TipoCampo
        ''' <summary>
        ''' The numbers are what so_fields.fieldtype stores and CreaCCampoDaRiga casts back with
        ''' CInt, and ElencoTipoCampi keys its entries by them as text, so renumbering a member
        ''' changes the meaning of every stored field of that type.
        ''' </summary>
        Testo = 1
        Immagine = 2
        Nota = 3
        Data = 4
        Valuta = 5
        NumeroIntero = 6
        NumeroVirgola = 7
        Percentuale = 8
        Check = 9
        Elenco = 10
        ElencoCheck = 11
        SottoTabella = 12
        File = 13
        Email = 14
        Telefono = 15
        Link = 16
        ContatoreGlobale = 17
        Albero = 18
        PosizioneGeografica = 19
        ElencoStati = 20
        StatoDocumento = 21
        RipartitoreValore = 22
        ElencoUtenti = 23
        CategorieUtenti = 24
        NumeroInteroBIG = 25
        Separatore = 26
        Pulsante = 27
        Html = 28
        TabellaAggiuntiva = 29
        Firma = 30
        Colore = 31
    End Enum

    ''' <summary>Module types, as stored in so_forms.formtype.</summary>
    Public Enum TipoModulo
        DLL = -1
        ''' <summary>
        ''' so_forms.formtype and so_tables.tabletype hold these numbers; CreaCTabellaDB converts
        ''' tabletype straight into the enum, so a stored number without a member still loads as
        ''' that number.
        ''' </summary>
        Nessuno = 0
        DashBoard = 1
        Anagrafica = 2
        Documento = 3
        Agenda = 4
        Mappa = 5
        Galleria = 6
        Tabella = 7
        Vista = 8
        WebView = 9
        CatalogoPDF = 10
        Benvenuto = 99
    End Enum

    ''' <summary>Script events beyond TipoScript (suffix of the script index keys).</summary>
    Public Enum TipoLancioExtra
        Confermadati = 51
    End Enum

#End Region

#Region "Nested types"

    ''' <summary>One value of a list field.</summary>
    Public Class CValoriElenco
        Public Property Valore As String = ""
        Public Property Descrizione As String = ""
        Public Overrides Function ToString() As String
            ' List controls show an item through ToString, so a list of these displays Descrizione
            ' while the code keeps working with Valore.
            Return Descrizione
        End Function
    End Class

    ''' <summary>A field of a table (so_fields row), or a grid column built in code.</summary>
    Public Class CCampo
        Public Enum TipLarghezza
            ''' <summary>
            ''' SalvaCampo stores the member as the integer style value "L" and CreaCCampoDaRiga
            ''' reads it back with CInt, so these numbers are part of the stored layout.
            ''' </summary>
            Totale = 0
            Mezzo = 1
            Quarto = 2
            Ottavo = 3
        End Enum

        Public Property GGUID As String = ""
        Public Property NomeCampo As String = ""
        Public Property NomeTabella As String = ""
        Public Property EtichettaCampo As String = ""
        ''' <summary>The second label of a mobile-schema field (LAB2).</summary>
        Public Property EtichettaCampo2 As String = ""
        Public Property TipoCampo As TipoCampo = TipoCampo.Testo
        Public Property Obbligatorio As Boolean = False
        ''' <summary>The height of the field in a mobile schema (style H); 0 = the section's default.</summary>
        Public Property Altezza As Integer = 0
        Public Property ToolTip As String = ""
        ''' <summary>Permission masks (see NT.NPER).</summary>
        Public Property Visualizzabile As Double = 0
        Public Property Editabile As Double = 0
        Public Property Eliminabile As Double = 0
        Public Property Indice As Integer = 0
        Public Property Pannello As String = ""
        Public Property IndicePannello As Integer = 0
        Public Property Larghezza As TipLarghezza = TipLarghezza.Totale
        ''' <summary>
        ''' CreaCCampoDaRiga replaces both dictionaries and puts an empty one back whenever the
        ''' conversion yields Nothing, so a loaded field never has them Nothing; SalvaCampo works on
        ''' copies before adding its own keys.
        ''' </summary>
        Public Property Parametri As New Dictionary(Of String, Object)
        Public Property Stile As New Dictionary(Of String, Object)
        ''' <summary>Grid column width and colours, for columns built in code.</summary>
        Public Property LarghezzaColonna As Integer = 100
        ''' <summary>
        ''' Color.Empty means keeping the grid's colour: AggiungiColonnaGriglia sets a cell colour
        ''' only when the value differs from Empty.
        ''' </summary>
        Public Property ColoreTesto As Color = Color.Empty
        Public Property ColoreSfondo As Color = Color.Empty

        Public Sub New()
        End Sub

        ''' <summary>
        ''' The three-argument form takes the name first; the longer forms take the type first and
        ''' chain down to it, so a call must follow the argument order of the overload it means.
        ''' </summary>
        Public Sub New(NomeCampo As String, EtichettaCampo As String, TipoCampo As TipoCampo)
            Me.NomeCampo = NomeCampo
            Me.EtichettaCampo = EtichettaCampo
            Me.TipoCampo = TipoCampo
        End Sub

        Public Sub New(TipoCampo As TipoCampo, NomeCampo As String, EtichettaCampo As String, LarghezzaColonna As Integer)
            Me.New(NomeCampo, EtichettaCampo, TipoCampo)
            Me.LarghezzaColonna = LarghezzaColonna
        End Sub

        Public Sub New(TipoCampo As TipoCampo, NomeCampo As String, EtichettaCampo As String, LarghezzaColonna As Integer, ColoreTesto As Color, ColoreSfondo As Color)
            Me.New(TipoCampo, NomeCampo, EtichettaCampo, LarghezzaColonna)
            Me.ColoreTesto = ColoreTesto
            Me.ColoreSfondo = ColoreSfondo
        End Sub
    End Class

    ''' <summary>A field of a record card: its value, its previous value and its editor.</summary>
    Public Class CCampoControllo
        Inherits CCampo

        ''' <summary>
        ''' A value never assigned stays DBNull, which SalvaDettaglio writes to the row as NULL.
        ''' </summary>
        Private _Valore As Object = DBNull.Value

        Public Property Controllo As IControlloCampo
        Public Property ValoreCampoOLD As Object = DBNull.Value

        ''' <summary>The field's value in the record. BloccoMODATT is kept for the callers' form.</summary>
        Default Public Property Item(BloccoMODATT As Boolean) As Object
            Get
                Return _Valore
            End Get
            Set(value As Object)
                _Valore = value
            End Set
        End Property

        ''' <summary>
        ''' ValoreRecord and ValoreCampo both go through Item, so all three names read and write the
        ''' one _Valore; CreaAbbinamenti reads it as Campo(False), and CCheck writes it through
        ''' ValoreCampo.
        ''' </summary>
        Public Property ValoreRecord(BloccoMODATT As Boolean) As Object
            Get
                Return Item(BloccoMODATT)
            End Get
            Set(value As Object)
                Item(BloccoMODATT) = value
            End Set
        End Property

        Public Property ValoreCampo(BloccoMODATT As Boolean) As Object
            Get
                Return Item(BloccoMODATT)
            End Get
            Set(value As Object)
                Item(BloccoMODATT) = value
            End Set
        End Property
    End Class

    ''' <summary>A table (so_tables row) with its fields.</summary>
    Public Class CTabellaDB
        Public Property GGUID As String = ""
        Public Property NomeTabella As String = ""
        Public Property Etichetta As String = ""
        Public Property EtichettaNuovo As String = ""
        Public Property TipoTabella As TipoModulo = TipoModulo.Nessuno
        ''' <summary>
        ''' These masks come from the displayable, editable and eliminable columns of so_tables,
        ''' while Scaricabile_SI and Scaricabile_SEL come from syncyes and syncsel, as
        ''' CreaCTabellaDB reads them.
        ''' </summary>
        Public Property Visualizzabile As Double = 0
        Public Property Editabile As Double = 0
        Public Property Eliminabile As Double = 0
        Public Property Scaricabile_SI As Double = 0
        Public Property Scaricabile_SEL As Double = 0
        Public Property RecordDerivativi As Boolean = False
        Public Property Parametri As New Dictionary(Of String, Object)
        ''' <summary>Fields by name, and their names in so_fields order (ind).</summary>
        Public Property Campi As New Dictionary(Of String, CCampo)
        ''' <summary>
        ''' Campi uses the default case-sensitive string comparer, so a lookup must spell the field
        ''' name as so_fields does; ListaCampi keeps the so_fields order (ind) that
        ''' GeneraGrigliaDati follows when it builds columns.
        ''' </summary>
        Public Property ListaCampi As New List(Of String)
    End Class

    ''' <summary>A module of the side menu (so_forms row).</summary>
    Public Class CModulo
        Public Property GGUIDModulo As String = ""
        Public Property TipoModulo As TipoModulo = TipoModulo.Nessuno
        Public Property NomeTabella As String = ""
        Public Property EtichettaModulo As String = ""
        Public Property Gruppo As String = ""
        Public Property Visualizzabile As Double = 0
        Public Property IconaBianca As Image
        Public Property IconaNera As Image
        ''' <summary>
        ''' CDashBoard reads the per-user dashboard layouts from the "USERS" entry of this
        ''' dictionary when the user has no so_dashboard row.
        ''' </summary>
        Public Property Parametri As New Dictionary(Of String, Object)
        Public Property TipoClient As Integer = 0
        Public Property Indice As Integer = 0
        Public Property TabellaDB As CTabellaDB
        Public Property Eliminato As Boolean = False
    End Class

    ''' <summary>A reminder (so_notifications row).</summary>
    Public Class CNotifica
        Public Enum TipiPromemoria
            Nessuno = 0
            Minuti5 = 1
            Minuti10 = 2
            Minuti30 = 3
            Ora1 = 4
            Ora2 = 5
            Ore12 = 6
            Giorno1 = 7
            Giorni2 = 8
            Settimana1 = 9
        End Enum

        Public Property GGUID As String = ""
        ''' <summary>Table (tap) and record (gguidp) the reminder belongs to.</summary>
        Public Property NomeTabella As String = ""
        Public Property GGUIDPadre As String = ""
        ''' <summary>
        ''' The default is the moment of construction; CreaCNotifica keeps it when noticedate is
        ''' NULL, and SalvaNotifica always writes whatever the property holds.
        ''' </summary>
        Public Property DataNotifica As Date = Now
        Public Property Titolo As String = ""
        Public Property Descrizione As String = ""
        ''' <summary>
        ''' CreaCNotifica copies Titolo and Descrizione into this pair, so both pairs start equal
        ''' after a load.
        ''' </summary>
        Public Property TemplateTitolo As String = ""
        Public Property TemplateDescrizione As String = ""
        Public Property Archivio As Integer = 0
    End Class

    ''' <summary>A file waiting to be stored with a card.</summary>
    Public Class CTEMPFile
        Public Enum TipoFile
            ''' <summary>
            ''' The number is written to lo_file.type; SalvaDettaglio only looks at Immagine entries
            ''' when it builds the thumbnails of picture fields.
            ''' </summary>
            Immagine = 0
            File = 1
        End Enum

        Public Property NomeTabella As String = ""
        ''' <summary>
        ''' lo_file rows are found by this key, and a file kept in the files folder is named after
        ''' it with the extension .filenios4.
        ''' </summary>
        Public Property GGUIDRif As String = ""
        Public Property NomeFile As String = ""
        Public Property Tipo As TipoFile = TipoFile.File
        Public Property Dati As Byte()
    End Class

    ''' <summary>A user category (so_categories row) with its bit in the permission masks.</summary>
    Public Class DatCategoriaBitWise
        Public Property NomeCategoria As String = ""
        ''' <summary>
        ''' The value is the bit itself, 2 raised to so_categories.bitwiseindex (index 9 gives 512),
        ''' not the index, so masks are combined with a plain Or and tested with And.
        ''' </summary>
        Public Property Indicebitwise As Double = 0
    End Class

    ''' <summary>A quantity movement a document state makes on a parent record.</summary>
    Public Class DatMovimentazioni
        Public Property NomeTabellaPadre As String = ""
        Public Property CampoQtaPadre As String = ""
        Public Property GGUID As String = ""
        Public Property Condizione As String = ""
        ''' <summary>
        ''' AggiungiMovimenti sets it to the movement's factor times a row's quantity; its sign
        ''' carries the direction of the change.
        ''' </summary>
        Public Property ValoreQta As Double = 0
    End Class

    ''' <summary>A movement of a bill of materials.</summary>
    Public Class DatMovDistinta
        ''' <summary>
        ''' MovimentaDistintaBase casts its argument to the private DatMovDistintaRecord, so only
        ''' entries built by AggiungiMovimenti can be passed to it; a plain DatMovDistinta makes the
        ''' cast fail and the call end with EDB28.
        ''' </summary>
        Public Property ValoreQta As Double = 0
    End Class

#End Region

#Region "State"

    ''' <summary>Table metadata cache, keyed LCase(system name &amp; "|" &amp; table).</summary>
    Public ElencoTabelleDB As New Dictionary(Of String, CTabellaDB)
    ''' <summary>Constants ($KEY → value) of so_constant.</summary>
    Public Costanti As New Dictionary(Of String, Object)
    ''' <summary>Menu icons by key: (1) white icon, (2) black icon.</summary>
    Public TipiIconeMenu As New Dictionary(Of String, Object())
    ''' <summary>Documents ("table|gguid") whose state movements must be applied again.</summary>
    Public DocumentiInSospesoDaControllare As New List(Of String)
    ''' <summary>Set when local changes wait for a cloud sync.</summary>
    Public DASINCRONIZZARE As Boolean = False

    ''' <summary>Empties the caches (a new database was opened).</summary>
    Public Sub Inizializza()
        ' TipiIconeMenu is not emptied: CaricaTabelleBase only adds keys that are missing, so
        ' icons already known stay when another database is opened.
        ElencoTabelleDB.Clear()
        Costanti.Clear()
        DocumentiInSospesoDaControllare.Clear()
        DASINCRONIZZARE = False
    End Sub

#End Region

#Region "Values"

    ''' <summary>A DBNull becomes the empty value of the column's type; other values pass.</summary>
    Public Function ControllaNull(Colonna As DataColumn, Valore As Object) As Object
        ' Nothing is treated like DBNull. Through GetTypeCode, Date columns (TypeCode.DateTime)
        ' and byte arrays (TypeCode.Object) fall to the last case and give Nothing. Every numeric
        ' type gives the Integer 0, which CDbl and CInt accept: DBNull in a Double column gives 0,
        ' in a String column "".
        If Not IsDBNull(Valore) AndAlso Not IsNothing(Valore) Then Return Valore
        Select Case Type.GetTypeCode(Colonna.DataType)
            Case TypeCode.String, TypeCode.Char
                Return ""
            Case TypeCode.Boolean
                Return False
            Case TypeCode.Byte, TypeCode.SByte, TypeCode.Int16, TypeCode.Int32, TypeCode.Int64, TypeCode.UInt16, TypeCode.UInt32, TypeCode.UInt64, TypeCode.Single, TypeCode.Double, TypeCode.Decimal
                Return 0
            Case Else
                Return Nothing
        End Select
    End Function

    ''' <summary>As ControllaNull, for the sync server: dates as "yyyy-MM-dd HH:mm:ss", binary as Base64.</summary>
    Public Function ControllaNullSYNC(Colonna As DataColumn, Valore As Object) As Object
        Dim V As Object = ControllaNull(Colonna, Valore)
        ' Dates are formatted with the invariant culture so the text does not depend on the user's
        ' regional settings; a Nothing from ControllaNull is neither Date nor Byte() and passes
        ' through as Nothing.
        If TypeOf V Is Date Then Return CDate(V).ToString("yyyy-MM-dd HH:mm:ss", Globalization.CultureInfo.InvariantCulture)
        If TypeOf V Is Byte() Then Return Convert.ToBase64String(CType(V, Byte()))
        Return V
    End Function

    ''' <summary>The value a new row gets in a column: its default, else the empty value of its type.</summary>
    Public Function ValoreDefaultRiga(Colonna As DataColumn) As Object
        ' A default set on the column itself always wins; only without one is the value derived
        ' from the column's type.
        If Not IsDBNull(Colonna.DefaultValue) AndAlso Not IsNothing(Colonna.DefaultValue) Then Return Colonna.DefaultValue
        ' Dates get DBNull rather than a zero date, and so do the types ControllaNull answers with
        ' Nothing, so the cell holds DBNull rather than Nothing.
        If Colonna.DataType Is GetType(Date) Then Return DBNull.Value
        Dim V As Object = ControllaNull(Colonna, DBNull.Value)
        If IsNothing(V) Then Return DBNull.Value
        Return V
    End Function

    ''' <summary>A new record key.</summary>
    Public Function GGUIDCORTO() As String
        ' Guid.ToString gives the 36-character form with hyphens; every record, file row, archive,
        ' reminder and category created in this class gets its key here.
        Return Guid.NewGuid.ToString
    End Function

    ''' <summary>A value as an SQL literal for a field type.</summary>
    Public Function PreparaCampoXSQL(Tipo As TipoCampo, TipoDB As TipoDataBase, Valore As Object) As String
        If IsNothing(Valore) OrElse IsDBNull(Valore) Then Return "NULL"
        Dim Inv As Globalization.CultureInfo = Globalization.CultureInfo.InvariantCulture
        Select Case Tipo
            Case TipoCampo.Valuta, TipoCampo.NumeroIntero, TipoCampo.NumeroVirgola, TipoCampo.Percentuale, TipoCampo.NumeroInteroBIG, TipoCampo.ContatoreGlobale
                Dim D As Double = 0
                ' The current culture is tried first, then the invariant one; if both fail D stays
                ' 0, so unparseable text is written as 0 instead of raising. In an Italian culture
                ' "1.234,5" reads as 1234.5 and is written "1234.5", the decimal form SQL expects.
                If Not Double.TryParse(CStr(Valore), Globalization.NumberStyles.Any, Globalization.CultureInfo.CurrentCulture, D) Then
                    Double.TryParse(CStr(Valore), Globalization.NumberStyles.Any, Inv, D)
                End If
                Return D.ToString(Inv)
            Case TipoCampo.Check
                Dim B As Boolean = False
                If TypeOf Valore Is Boolean Then
                    B = Valore
                Else
                    ' Text counts as true only for "1", "-1" or "true" in any letter case;
                    ' anything else, "yes" included, is written as false.
                    B = (CStr(Valore) = "1" Or LCase(CStr(Valore)) = "true" Or CStr(Valore) = "-1")
                End If
                ' Access receives the literals True and False, SQL Server the bit values 1 and 0.
                If TipoDB = TipoDataBase.Access Then Return IIf(B, "True", "False") Else Return IIf(B, "1", "0")
            Case TipoCampo.Data
                Dim D As Date
                If TypeOf Valore Is Date Then
                    D = Valore
                ElseIf Not Date.TryParse(CStr(Valore), D) Then
                    Return "NULL"
                End If
                If TipoDB = TipoDataBase.Access Then
                    Return "#" & D.ToString("yyyy-MM-dd HH:mm:ss", Inv) & "#"
                Else
                    ' yyyyMMdd without separators is read by SQL Server the same way whatever its
                    ' language setting; Access gets the #…# literal with dashes.
                    Return "'" & D.ToString("yyyyMMdd HH:mm:ss", Inv) & "'"
                End If
            Case Else
                ' Every other type is written as a quoted string with each single quote doubled:
                ' it's becomes 'it''s'.
                Return "'" & Replace(CStr(Valore), "'", "''") & "'"
        End Select
    End Function

    ''' <summary>As PreparaCampoXSQL, for a value received from the sync server.</summary>
    Public Function PreparaCampoDaSincronizzatore(Tipo As TipoCampo, TipoDB As TipoDataBase, Valore As JToken) As String
        If IsNothing(Valore) OrElse Valore.Type = JTokenType.Null Then Return "NULL"
        ' A JSON date counts as a date only for Data fields; for any other type the token goes on
        ' as its text.
        If Tipo = TipoCampo.Data AndAlso Valore.Type = JTokenType.Date Then
            Return PreparaCampoXSQL(Tipo, TipoDB, Valore.ToObject(Of Date))
        End If
        If Valore.Type = JTokenType.Float Or Valore.Type = JTokenType.Integer Then
            ' JSON numbers are turned into invariant text before the common path; booleans keep
            ' their Boolean type so the Check branch takes them directly.
            Return PreparaCampoXSQL(Tipo, TipoDB, Valore.ToObject(Of Double).ToString(Globalization.CultureInfo.InvariantCulture))
        End If
        If Valore.Type = JTokenType.Boolean Then Return PreparaCampoXSQL(Tipo, TipoDB, Valore.ToObject(Of Boolean))
        Return PreparaCampoXSQL(Tipo, TipoDB, Valore.ToString)
    End Function

    ''' <summary>A counter value in its mask: the run of '#' takes the number, zero-padded to its length.</summary>
    Public Function FormattaMascheraContatore(Valore As Double, Maschera As String) As String
        ' CLng rounds half to even, so 2.5 gives 2 and 3.5 gives 4 before any padding.
        Dim Numero As String = CLng(Valore).ToString
        ' A mask that is Nothing or has no '#' simply gets the number appended: "N-" and 7 give
        ' "N-7".
        If IsNothing(Maschera) OrElse InStr(Maschera, "#") = 0 Then Return Maschera & Numero
        Dim Inizio As Integer = InStr(Maschera, "#")
        Dim Fine As Integer = Inizio
        While Fine < Len(Maschera) AndAlso Mid(Maschera, Fine + 1, 1) = "#"
            Fine += 1
        End While
        ' Only the first run of '#' is replaced and the number is never cut: 42 in "INV-####/A"
        ' finds the run at positions 5 to 8 and gives "INV-" & "0042" & "/A"; 12345 in "##" gives
        ' "12345".
        Return Mid(Maschera, 1, Inizio - 1) & Numero.PadLeft(Fine - Inizio + 1, "0"c) & Mid(Maschera, Fine + 1)
    End Function

    ''' <summary>A field value as text, for templates.</summary>
    Public Function ConvertiValoreCampoInStringa(Sistema As CSistema, Campo As CCampoControllo, Valore As Object, Formattato As Boolean) As String
        If IsNothing(Valore) OrElse IsDBNull(Valore) Then Return ""
        Select Case Campo.TipoCampo
            Case TipoCampo.Data
                ' A Date value gives the short date when Formattato is set, otherwise date and
                ' time; a Data field holding text falls through to CStr.
                If TypeOf Valore Is Date Then Return IIf(Formattato, CDate(Valore).ToShortDateString, CDate(Valore).ToString)
            Case TipoCampo.Check
                Return IIf(CBool(Valore), MMain.NT.TR("YES"), MMain.NT.TR("NO"))
            Case TipoCampo.Valuta, TipoCampo.NumeroVirgola, TipoCampo.Percentuale
                ' Decimal types are formatted N2 only when Formattato is set, so 1234.5 gives
                ' "1,234.50" in an English culture; integer field types fall through to CStr
                ' unformatted.
                If IsNumeric(Valore) And Formattato Then Return CDbl(Valore).ToString("N2")
        End Select
        Return CStr(Valore)
    End Function

    ''' <summary>A row value as text, for templates.</summary>
    Public Function ConvertiValoreRigaInStringa(Sistema As CSistema, Colonna As DataColumn, Valore As Object, Formattato As Boolean) As String
        If IsNothing(Valore) OrElse IsDBNull(Valore) Then Return ""
        ' Unlike the field version this one decides by the value's runtime type, since a row
        ' carries no field type; integers and text go to CStr.
        If TypeOf Valore Is Date Then Return IIf(Formattato, CDate(Valore).ToShortDateString, CDate(Valore).ToString)
        If TypeOf Valore Is Boolean Then Return IIf(CBool(Valore), MMain.NT.TR("YES"), MMain.NT.TR("NO"))
        If (TypeOf Valore Is Double Or TypeOf Valore Is Single Or TypeOf Valore Is Decimal) And Formattato Then Return CDbl(Valore).ToString("N2")
        Return CStr(Valore)
    End Function

    ''' <summary>The currencies: culture name → {currency name, symbol}.</summary>
    Public Function ElencoTipoValute() As Dictionary(Of String, Object())
        Dim Elenco As New Dictionary(Of String, Object())
        ' Cultures whose RegionInfo cannot be built are skipped by the empty Catch. Each specific
        ' culture gives one entry, e.g. "it-IT" gives {"Euro (it-IT)", "€"}; several cultures
        ' share one currency and so appear with the same currency name.
        For Each C As Globalization.CultureInfo In Globalization.CultureInfo.GetCultures(Globalization.CultureTypes.SpecificCultures)
            Try
                Dim R As New Globalization.RegionInfo(C.Name)
                If Not Elenco.ContainsKey(C.Name) Then Elenco.Add(C.Name, New Object() {R.CurrencyEnglishName & " (" & C.Name & ")", C.NumberFormat.CurrencySymbol})
            Catch ex As Exception
            End Try
        Next
        Return Elenco
    End Function

    ''' <summary>The field types: key = type number, value = {type, label, group}.</summary>
    Public Function ElencoTipoCampi(Tutti As Boolean) As Dictionary(Of String, Object())
        Dim Elenco As New Dictionary(Of String, Object())
        For Each T As TipoCampo In [Enum].GetValues(GetType(TipoCampo))
            ' With Tutti False the four layout types that hold no data are left out. The label key
            ' is the member name in capitals, e.g. NUMEROINTERO, translated through NT.TR.
            If Not Tutti And (T = TipoCampo.Separatore Or T = TipoCampo.Pulsante Or T = TipoCampo.Html Or T = TipoCampo.TabellaAggiuntiva) Then Continue For
            Elenco.Add(CInt(T).ToString, New Object() {T, MMain.NT.TR(UCase(T.ToString)), GruppoTipo(T)})
        Next
        Return Elenco
    End Function

    Private Function GruppoTipo(T As TipoCampo) As String
        Select Case T
            Case TipoCampo.Valuta, TipoCampo.NumeroIntero, TipoCampo.NumeroVirgola, TipoCampo.Percentuale, TipoCampo.NumeroInteroBIG, TipoCampo.ContatoreGlobale
                Return "N"
            Case TipoCampo.Data
                Return "D"
            Case TipoCampo.Check
                Return "B"
            Case TipoCampo.Immagine, TipoCampo.Firma
                Return "I"
            Case TipoCampo.File
                Return "F"
            Case TipoCampo.SottoTabella, TipoCampo.Albero
                Return "S"
            Case TipoCampo.PosizioneGeografica
                Return "G"
            Case TipoCampo.Separatore, TipoCampo.Pulsante, TipoCampo.Html, TipoCampo.TabellaAggiuntiva
                Return "X"
            Case Else
                Return "T"
        End Select
    End Function

    ''' <summary>The group of a field type: values copy only between types of one group.</summary>
    Public Function GruppoCampo(Tipo As TipoCampo, ElencoTipi As Dictionary(Of String, Object())) As String
        ' The group stored at index 2 of the given list wins, and a type the list lacks, such as a
        ' layout type left out by ElencoTipoCampi(False), falls back to GruppoTipo. ElencoTipi
        ' must not be Nothing.
        Dim K As String = CInt(Tipo).ToString
        If ElencoTipi.ContainsKey(K) Then Return CStr(ElencoTipi(K)(2))
        Return GruppoTipo(Tipo)
    End Function

    ''' <summary>Placeholders [field] and $KEY of a template filled from a row.</summary>
    Public Function CreaAbbinamenti(Sistema As CSistema, Riga As DataRow, Abbinamento As String, Formattato As Boolean) As String
        If IsNothing(Abbinamento) Then Return ""
        Dim Testo As String = Abbinamento
        ' NT.EstraiListaCondizioni yields the placeholders; Replace changes every occurrence of
        ' each, so a placeholder used twice is filled twice.
        For Each C As String In MMain.NT.EstraiListaCondizioni(Abbinamento)
            If Mid(C, 1, 1) = "$" Then
                ' A constant found in the Costanti cache wins over NT.CPARAMETRO, which is asked
                ' only for keys the cache lacks.
                If Costanti.ContainsKey(C) Then
                    Testo = Replace(Testo, C, CStr(Costanti(C)))
                Else
                    Testo = Replace(Testo, C, MMain.NT.CPARAMETRO(C))
                End If
            ElseIf Mid(C, 1, 1) = "[" Then
                ' The brackets are stripped by position, "[price]" giving "price"; a name that is
                ' not a column of the row leaves its placeholder in the text unchanged.
                Dim NomeCampo As String = Mid(C, 2, Len(C) - 2)
                If Not IsNothing(Riga) AndAlso Riga.Table.Columns.Contains(NomeCampo) Then
                    Testo = Replace(Testo, C, ConvertiValoreRigaInStringa(Sistema, Riga.Table.Columns(NomeCampo), Riga(NomeCampo), Formattato))
                End If
            End If
        Next
        Return Testo
    End Function

    Public Function CreaAbbinamenti(Sistema As CSistema, Tabella As CTabella, Riga As DataRow, Abbinamento As String) As String
        Return CreaAbbinamenti(Sistema, Riga, Abbinamento, True)
    End Function

    ''' <summary>Placeholders [field] and $KEY of a template filled from a card.</summary>
    Public Function CreaAbbinamenti(Sistema As CSistema, Dettaglio As IDettaglio, Abbinamento As String) As String
        If IsNothing(Abbinamento) Then Return ""
        Dim Testo As String = Abbinamento
        For Each C As String In MMain.NT.EstraiListaCondizioni(Abbinamento)
            If Mid(C, 1, 1) = "$" Then
                If Costanti.ContainsKey(C) Then
                    Testo = Replace(Testo, C, CStr(Costanti(C)))
                Else
                    Testo = Replace(Testo, C, MMain.NT.CPARAMETRO(C))
                End If
            ElseIf Mid(C, 1, 1) = "[" Then
                Dim NomeCampo As String = Mid(C, 2, Len(C) - 2)
                ' Values come from the card's fields and are always formatted; a name the card
                ' does not carry leaves its placeholder in the text.
                If Not IsNothing(Dettaglio) AndAlso Dettaglio.ElencoCampi.ContainsKey(NomeCampo) Then
                    Dim Campo As CCampoControllo = Dettaglio.ElencoCampi(NomeCampo)
                    Testo = Replace(Testo, C, ConvertiValoreCampoInStringa(Sistema, Campo, Campo(False), True))
                End If
            End If
        Next
        Return Testo
    End Function

    ''' <summary>The title of a card: the table's title template (param TITLE) or the table label.</summary>
    Public Function CreaTitolo(Sistema As CSistema, Dettaglio As IDettaglio) As String
        Dim TDB As CTabellaDB = Dettaglio.TabellaDB
        ' The card's own metadata is preferred; the cached table metadata is only the fallback.
        If IsNothing(TDB) Then TDB = CreaCTabellaDB(Sistema, Dettaglio.NomeTabella)
        If Not IsNothing(TDB) AndAlso TDB.Parametri.ContainsKey("TITLE") AndAlso CStr(TDB.Parametri("TITLE")) <> "" Then
            Return CreaAbbinamenti(Sistema, Dettaglio, CStr(TDB.Parametri("TITLE")))
        End If
        ' Without a TITLE template the translated table label is used, and only without any
        ' metadata the bare table name.
        If Not IsNothing(TDB) Then Return MMain.NT.TRD(TDB.Etichetta)
        Return Dettaglio.NomeTabella
    End Function

    ''' <summary>The title of a record: the table's title template (param TITLE) or the table's name.</summary>
    Public Function CreaTitolo(Sistema As CSistema, NomeTabella As String, Riga As DataRow) As String
        Dim TDB As CTabellaDB = CreaCTabellaDB(Sistema, NomeTabella)
        If Not IsNothing(TDB) AndAlso TDB.Parametri.ContainsKey("TITLE") AndAlso CStr(TDB.Parametri("TITLE")) <> "" Then
            Return CreaAbbinamenti(Sistema, Riga, CStr(TDB.Parametri("TITLE")), True)
        End If
        ' Unlike the card version, a table without a TITLE template yields its name, not its
        ' label.
        Return NomeTabella
    End Function

#End Region

#Region "Schema"

    Public Function EsisteTabella(NomeTabella As String, Sistema As CSistema) As Boolean
        Try
            ' The four restrictions are catalog, schema, table name and table type, so only base
            ' tables of that name match, not views. Any error, a closed connection included,
            ' answers False.
            Dim T As DataTable = Sistema.CN.GetOleDbSchemaTable(OleDbSchemaGuid.Tables, New Object() {Nothing, Nothing, NomeTabella, "TABLE"})
            Return T.Rows.Count > 0
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function EsisteCampo(NomeTabella As String, NomeCampo As String, Sistema As CSistema) As Boolean
        Try
            ' The restrictions are catalog, schema, table and column; an error answers False, so
            ' CreaTabellaBase and SalvaCampo would then issue an ALTER for that column.
            Dim T As DataTable = Sistema.CN.GetOleDbSchemaTable(OleDbSchemaGuid.Columns, New Object() {Nothing, Nothing, NomeTabella, NomeCampo})
            Return T.Rows.Count > 0
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>The next row index (ind) of a table.</summary>
    Public Function RecuperaIND(NomeTabella As String, Sistema As CSistema) As Integer
        Dim T As DataTable = Sistema.Tabella("SELECT MAX(ind) AS mx FROM " & NomeTabella)
        ' An empty table, where MAX gives NULL, starts at 1; a highest ind of 7 gives 8. Only
        ' stored rows count, so rows added in memory and not yet saved do not raise the number.
        If IsNothing(T) OrElse T.Rows.Count = 0 OrElse IsDBNull(T.Rows(0)("mx")) Then Return 1
        Return CInt(T.Rows(0)("mx")) + 1
    End Function

    ''' <summary>The columns every data table has, added to a DataTable that lacks them.</summary>
    Public Sub CreaColonneBase(Tabella As DataTable)
        If IsNothing(Tabella) Then Exit Sub
        ' NN and CC exist only in memory: SalvaDatiRiga never writes them to the database.
        Dim Base As Object()() = {
            New Object() {"gguid", GetType(String)}, New Object() {"ind", GetType(Integer)}, New Object() {"tid", GetType(Double)}, New Object() {"eli", GetType(Integer)},
            New Object() {"NN", GetType(Boolean)}, New Object() {"CC", GetType(Integer)},
            New Object() {"arc", GetType(Integer)}, New Object() {"ut", GetType(String)}, New Object() {"uta", GetType(String)}, New Object() {"utc", GetType(String)}, New Object() {"tidc", GetType(Double)}}
        For Each C As Object() In Base
            If Not Tabella.Columns.Contains(C(0)) Then
                Dim Col As New DataColumn(C(0), C(1))
                ' The default comes from a throwaway column of the same type through
                ' ValoreDefaultRiga: "" for strings, 0 for numbers, False for NN.
                Col.DefaultValue = ValoreDefaultRiga(New DataColumn("x", C(1)))
                Tabella.Columns.Add(Col)
            End If
        Next
    End Sub

    ''' <summary>The metadata of a table (so_tables, so_fields), cached per system.</summary>
    Public Function CreaCTabellaDB(Sistema As CSistema, NomeTabella As String) As CTabellaDB
        ' Lower-casing makes "Clienti" and "clienti" share an entry. A hit returns the cached
        ' instance itself, so all callers share one CTabellaDB; a table that is not found is not
        ' cached and is queried again on the next call.
        Dim Chiave As String = LCase(Sistema.NomeSistema & "|" & NomeTabella)
        If ElencoTabelleDB.ContainsKey(Chiave) Then Return ElencoTabelleDB(Chiave)
        Dim TT As DataTable = Sistema.Tabella("SELECT * FROM so_tables WHERE tablename=?", NomeTabella)
        If IsNothing(TT) OrElse TT.Rows.Count = 0 Then Return Nothing
        Dim R As DataRow = TT.Rows(0)
        Dim T As New CTabellaDB With {.NomeTabella = NomeTabella}
        T.GGUID = CStr(ControllaNull(TT.Columns("gguid"), R("gguid")))
        ' Each optional column is read only when so_tables has it, so a database without it leaves
        ' the property's default.
        If TT.Columns.Contains("tablelabel") Then T.Etichetta = CStr(ControllaNull(TT.Columns("tablelabel"), R("tablelabel")))
        If TT.Columns.Contains("displayable") Then T.Visualizzabile = CDbl(ControllaNull(TT.Columns("displayable"), R("displayable")))
        If TT.Columns.Contains("editable") Then T.Editabile = CDbl(ControllaNull(TT.Columns("editable"), R("editable")))
        If TT.Columns.Contains("eliminable") Then T.Eliminabile = CDbl(ControllaNull(TT.Columns("eliminable"), R("eliminable")))
        If TT.Columns.Contains("syncyes") Then T.Scaricabile_SI = CDbl(ControllaNull(TT.Columns("syncyes"), R("syncyes")))
        If TT.Columns.Contains("syncsel") Then T.Scaricabile_SEL = CDbl(ControllaNull(TT.Columns("syncsel"), R("syncsel")))
        If TT.Columns.Contains("tabletype") Then T.TipoTabella = CInt(ControllaNull(TT.Columns("tabletype"), R("tabletype")))
        If TT.Columns.Contains("param") Then T.Parametri = MMain.NT.ConvertiInDizionario(ControllaNull(TT.Columns("param"), R("param")))
        If IsNothing(T.Parametri) Then T.Parametri = New Dictionary(Of String, Object)
        If T.Parametri.ContainsKey("LABELNEW") Then T.EtichettaNuovo = MMain.NT.TRD(CStr(T.Parametri("LABELNEW"))) Else T.EtichettaNuovo = MMain.NT.TRD(T.Etichetta)
        If T.Parametri.ContainsKey("DERIVATIVE") Then T.RecordDerivativi = MMain.NT.CONVBO(CStr(T.Parametri("DERIVATIVE")))
        Dim TF As DataTable = Sistema.Tabella("SELECT * FROM so_fields WHERE tablename=? AND eli=0 ORDER BY ind", NomeTabella)
        If Not IsNothing(TF) Then
            For Each RF As DataRow In TF.Rows
                Dim C As CCampo = CreaCCampoDaRiga(TF, RF)
                ' A duplicate field name keeps its first row, the one with the lower ind.
                If Not T.Campi.ContainsKey(C.NomeCampo) Then
                    T.Campi.Add(C.NomeCampo, C)
                    T.ListaCampi.Add(C.NomeCampo)
                End If
            Next
        End If
        ' The entry is stored only after all fields are loaded, so an exception part-way leaves
        ' nothing in the cache.
        ElencoTabelleDB(Chiave) = T
        Return T
    End Function

    Private Function CreaCCampoDaRiga(TF As DataTable, RF As DataRow) As CCampo
        Dim C As New CCampo
        ' gguid, tablename and fieldname are read without a Contains check, so so_fields must have
        ' these columns.
        C.GGUID = CStr(ControllaNull(TF.Columns("gguid"), RF("gguid")))
        C.NomeTabella = CStr(ControllaNull(TF.Columns("tablename"), RF("tablename")))
        C.NomeCampo = CStr(ControllaNull(TF.Columns("fieldname"), RF("fieldname")))
        If TF.Columns.Contains("fieldlabel") Then C.EtichettaCampo = CStr(ControllaNull(TF.Columns("fieldlabel"), RF("fieldlabel")))
        If TF.Columns.Contains("fieldtype") Then C.TipoCampo = CInt(ControllaNull(TF.Columns("fieldtype"), RF("fieldtype")))
        If TF.Columns.Contains("displayable") Then C.Visualizzabile = CDbl(ControllaNull(TF.Columns("displayable"), RF("displayable")))
        If TF.Columns.Contains("editable") Then C.Editabile = CDbl(ControllaNull(TF.Columns("editable"), RF("editable")))
        If TF.Columns.Contains("eliminable") Then C.Eliminabile = CDbl(ControllaNull(TF.Columns("eliminable"), RF("eliminable")))
        If TF.Columns.Contains("ind") Then C.Indice = CInt(ControllaNull(TF.Columns("ind"), RF("ind")))
        If TF.Columns.Contains("param") Then C.Parametri = MMain.NT.ConvertiInDizionario(ControllaNull(TF.Columns("param"), RF("param")))
        If IsNothing(C.Parametri) Then C.Parametri = New Dictionary(Of String, Object)
        If C.Parametri.ContainsKey("STYLE") Then
            Dim St As Object = C.Parametri("STYLE")
            ' STYLE is a JObject when param held it as a nested object; any other form goes
            ' through NT.ConvertiInDizionario.
            If TypeOf St Is JObject Then C.Stile = CType(St, JObject).ToObject(Of Dictionary(Of String, Object)) Else C.Stile = MMain.NT.ConvertiInDizionario(St)
        End If
        If IsNothing(C.Stile) Then C.Stile = New Dictionary(Of String, Object)
        ' Width and height come from the style, while panel, panel index, second label, tooltip
        ' and required flag come from param itself: the same keys SalvaCampo writes.
        If C.Stile.ContainsKey("L") Then C.Larghezza = CInt(C.Stile("L"))
        If C.Stile.ContainsKey("H") Then C.Altezza = CInt(C.Stile("H"))
        If C.Parametri.ContainsKey("PAN") Then C.Pannello = CStr(C.Parametri("PAN"))
        If C.Parametri.ContainsKey("INDPA") Then C.IndicePannello = CInt(C.Parametri("INDPA"))
        If C.Parametri.ContainsKey("LAB2") Then C.EtichettaCampo2 = CStr(C.Parametri("LAB2"))
        If C.Parametri.ContainsKey("TOOLTIP") Then C.ToolTip = CStr(C.Parametri("TOOLTIP"))
        If C.Parametri.ContainsKey("REQ") Then C.Obbligatorio = MMain.NT.CONVBO(CStr(C.Parametri("REQ")))
        Return C
    End Function

    ''' <summary>One field of a table.</summary>
    Public Function CreaCCampo(Sistema As CSistema, NomeTabella As String, NomeCampo As String) As CCampo
        Dim T As CTabellaDB = CreaCTabellaDB(Sistema, NomeTabella)
        ' Nothing when the table or the field is unknown; the field name must match in case.
        If Not IsNothing(T) AndAlso T.Campi.ContainsKey(NomeCampo) Then Return T.Campi(NomeCampo)
        Return Nothing
    End Function

    ''' <summary>Loads the metadata of every table of the system into the cache.</summary>
    Public Function CaricaTabelleBase(Sistema As CSistema, ByRef errore As CPocketSell.CErrore) As Boolean
        errore.Reset()
        Try
            ' The keys are copied first because a Dictionary cannot change while it is enumerated;
            ' only this system's entries, with the lower-cased prefix "name|", are dropped, and
            ' other systems' entries stay.
            Dim Chiavi As New List(Of String)(ElencoTabelleDB.Keys)
            For Each K As String In Chiavi
                If K.StartsWith(LCase(Sistema.NomeSistema & "|")) Then ElencoTabelleDB.Remove(K)
            Next
            ' Tables marked deleted are not preloaded here, though CreaCTabellaDB still loads them
            ' on demand.
            Dim T As DataTable = Sistema.Tabella("SELECT tablename FROM so_tables WHERE eli=0 ORDER BY ind")
            If IsNothing(T) Then Throw New Exception(MMain.NT.TR("NODBCORRECT"))
            For Each R As DataRow In T.Rows
                CreaCTabellaDB(Sistema, CStr(R("tablename")))
            Next
            ' The menu icons the modules name ({key, white, black}); the program ships no icon set, so each is the empty image.
            Dim I As DataTable = Sistema.Tabella("SELECT DISTINCT formicon FROM so_forms")
            For Each Chiave As String In I.Rows.Cast(Of DataRow).Select(Function(R) CStr(ControllaNull(I.Columns("formicon"), R("formicon")))).Concat({"0"})
                If Not TipiIconeMenu.ContainsKey(Chiave) Then TipiIconeMenu.Add(Chiave, {Chiave, My.Resources.vuoto32, My.Resources.vuoto32})
            Next
        Catch ex As Exception
            errore.CodiceErrore = "EDB01"
            errore.MessaggioErrore = ex.Message
            Return False
        End Try
        Return True
    End Function

    ''' <summary>The encrypted fields of the system, as "table|field" (param CRYPT of so_fields).</summary>
    Public Function RecuperaCampiCriptati(Sistema As CSistema) As List(Of String)
        Dim Lista As New List(Of String)
        Dim T As DataTable = Sistema.Tabella("SELECT tablename,fieldname,param FROM so_fields WHERE eli=0")
        If IsNothing(T) Then Return Lista
        For Each R As DataRow In T.Rows
            ' A field counts as encrypted when its param has CRYPT and NT.CONVBO reads it as true;
            ' fields marked deleted are skipped.
            Dim P As Dictionary(Of String, Object) = MMain.NT.ConvertiInDizionario(ControllaNull(T.Columns("param"), R("param")))
            If Not IsNothing(P) AndAlso P.ContainsKey("CRYPT") AndAlso MMain.NT.CONVBO(CStr(P("CRYPT"))) Then
                Lista.Add(R("tablename") & "|" & R("fieldname"))
            End If
        Next
        Return Lista
    End Function

#End Region

#Region "Files"

    ''' <summary>The bytes of a stored file (lo_file), from the database or from the files folder.</summary>
    Public Function RecuperaFile(Sistema As CSistema, NomeTabella As String, GGUIDFile As String) As Byte()
        Try
            ' The lookup is by gguidrif alone. A row whose bytes went to the folder has a NULL
            ' [file], so ExecuteScalar gives DBNull and the search goes on to the folder.
            Using Cmd As New OleDbCommand("SELECT [file] FROM lo_file WHERE gguidrif=?", Sistema.CN)
                Cmd.Parameters.AddWithValue("@g", GGUIDFile)
                Dim V As Object = Cmd.ExecuteScalar()
                If Not IsNothing(V) AndAlso Not IsDBNull(V) Then Return CType(V, Byte())
            End Using
            Dim Percorso As String = Sistema.PercorsoSalvataggioFile & "\" & GGUIDFile & ".filenios4"
            ' With no row and no file, or on any error, the answer is Nothing.
            If Sistema.PercorsoSalvataggioFile <> "" AndAlso IO.File.Exists(Percorso) Then Return IO.File.ReadAllBytes(Percorso)
        Catch ex As Exception
        End Try
        Return Nothing
    End Function

    ''' <summary>Stores an image (as PNG) in lo_file.</summary>
    Public Function InserisciFile(Sistema As CSistema, NomeTabella As String, GGUIDRif As String, NomeFile As String, Immagine As Image, Tipo As CTEMPFile.TipoFile, TID As Double, ByRef errore As CPocketSell.CErrore) As Boolean
        Dim Dati As Byte()
        Using MS As New IO.MemoryStream
            ' The image is always stored as PNG, whatever its source format; a Nothing image
            ' throws here, before the Try of the byte overload.
            Immagine.Save(MS, Imaging.ImageFormat.Png)
            Dati = MS.ToArray
        End Using
        Return InserisciFile(Sistema, NomeTabella, GGUIDRif, NomeFile, Dati, Tipo, TID, errore)
    End Function

    ''' <summary>Stores a file in lo_file (a row per gguidrif), in the database or in the files folder.</summary>
    Public Function InserisciFile(Sistema As CSistema, NomeTabella As String, GGUIDRif As String, NomeFile As String, Dati As Byte(), Tipo As CTEMPFile.TipoFile, TID As Double, ByRef errore As CPocketSell.CErrore) As Boolean
        errore.Reset()
        Try
            ' Deleting first keeps one lo_file row per gguidrif. If a later step fails, the old
            ' row stays deleted and EDB02 is returned.
            Using Cmd As New OleDbCommand("DELETE FROM lo_file WHERE gguidrif=?", Sistema.CN)
                Cmd.Parameters.AddWithValue("@g", GGUIDRif)
                Cmd.ExecuteNonQuery()
            End Using
            ' Bytes go into the database when SalvaFileInDB is set or no folder is configured;
            ' otherwise they go to the folder and the row's [file] is NULL.
            Dim NelDB As Boolean = Sistema.SalvaFileInDB Or Sistema.PercorsoSalvataggioFile = ""
            If Not NelDB Then
                ' CreateDirectory does nothing when the folder exists, and WriteAllBytes
                ' overwrites an older file of the same key.
                IO.Directory.CreateDirectory(Sistema.PercorsoSalvataggioFile)
                IO.File.WriteAllBytes(Sistema.PercorsoSalvataggioFile & "\" & GGUIDRif & ".filenios4", Dati)
            End If
            Using Cmd As New OleDbCommand("INSERT INTO lo_file (gguid,gguidrif,tablename,filename,[type],tid,ut,uta,arc,[file]) VALUES (?,?,?,?,?,?,?,?,?,?)", Sistema.CN)
                ' OleDb parameters are positional: their order must follow the ? marks of the
                ' statement, whatever their names.
                Cmd.Parameters.AddWithValue("@gguid", GGUIDCORTO())
                Cmd.Parameters.AddWithValue("@gguidrif", GGUIDRif)
                Cmd.Parameters.AddWithValue("@tablename", NomeTabella)
                Cmd.Parameters.AddWithValue("@filename", NomeFile)
                Cmd.Parameters.AddWithValue("@type", CInt(Tipo))
                Cmd.Parameters.AddWithValue("@tid", TID)
                Cmd.Parameters.AddWithValue("@ut", Sistema.NomeUtente)
                Cmd.Parameters.AddWithValue("@uta", "")
                Cmd.Parameters.AddWithValue("@arc", 0)
                Dim P As OleDbParameter = Cmd.Parameters.Add("@file", OleDbType.LongVarBinary)
                ' The blob parameter is typed LongVarBinary so it also accepts the NULL written
                ' for files kept in the folder.
                If NelDB Then P.Value = Dati Else P.Value = DBNull.Value
                Cmd.ExecuteNonQuery()
            End Using
        Catch ex As Exception
            errore.CodiceErrore = "EDB02"
            errore.MessaggioErrore = ex.Message
            Return False
        End Try
        Return True
    End Function

    ''' <summary>A stored image as a Bitmap.</summary>
    Public Function RecuperaEScaricaImmagine(Sistema As CSistema, NomeTabella As String, NomeCampo As String, GGUIDRecord As String, Valore As Object, Predefinita As String) As Bitmap
        Try
            Dim J As Dictionary(Of String, Object) = MMain.NT.ConvertiInDizionario(Valore)
            If IsNothing(J) OrElse Not J.ContainsKey("gguidfile") Then Return Nothing
            ' The field's value is JSON holding gguidfile, trimmed before the lookup; a value
            ' without that key, or a file not found, gives Nothing.
            Dim B As Byte() = RecuperaFile(Sistema, NomeTabella, Trim(CStr(J("gguidfile"))))
            If IsNothing(B) Then Return Nothing
            Using MS As New IO.MemoryStream(B)
                ' Copying into a new Bitmap keeps the image usable after the stream is disposed at
                ' End Using, which an image from Image.FromStream alone does not allow.
                Return New Bitmap(Image.FromStream(MS))
            End Using
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

#End Region

#Region "Sync queue"

    ''' <summary>Queues a changed row (by gguid, or "*table|field" for fields) for the cloud sync.</summary>
    Public Sub SalvainSyncBOX(Sistema As CSistema, NomeTabella As String, Chiave As String, TipoOperazione As Integer)
        Try
            ' Chiave is a record's gguid or, from SalvaCampo, "*table|field". The callers in this
            ' class pass 1 after a delete and 0 after a save.
            Using Cmd As New OleDbCommand("INSERT INTO lo_syncbox (tablename,gguid,typeoperation) VALUES (?,?,?)", Sistema.CN)
                Cmd.Parameters.AddWithValue("@t", NomeTabella)
                Cmd.Parameters.AddWithValue("@g", Chiave)
                Cmd.Parameters.AddWithValue("@o", TipoOperazione)
                Cmd.ExecuteNonQuery()
            End Using
            ' The flag is set only once the row is queued; a failure is logged and not passed on,
            ' so the caller's save still counts as done.
            DASINCRONIZZARE = True
        Catch ex As Exception
            MMain.ScriviErrorLog("SalvainSyncBOX: " & ex.Message, False)
        End Try
    End Sub

#End Region

#Region "Users and categories"

    ''' <summary>Reads the named rows of so_categories into Sistema.CategorieUtenti.</summary>
    Public Function CaricaCategorieUtenti(Sistema As CSistema, ByRef errore As CPocketSell.CErrore) As Boolean
        errore.Reset()
        Try
            Dim T As DataTable = Sistema.Tabella("SELECT categoryname,bitwiseindex FROM so_categories WHERE eli=0 ORDER BY bitwiseindex")
            ' A failed query throws before Clear, so the earlier list survives and EDB03 is
            ' returned.
            If IsNothing(T) Then Throw New Exception("so_categories")
            Sistema.CategorieUtenti.Clear()
            For Each R As DataRow In T.Rows
                ' Unnamed categories, like the placeholder rows CreaCategorie adds, are left out
                ' of the list.
                If Trim(CStr(ControllaNull(T.Columns("categoryname"), R("categoryname")))) = "" Then Continue For
                Sistema.CategorieUtenti.Add(New DatCategoriaBitWise With {
                    .NomeCategoria = CStr(ControllaNull(T.Columns("categoryname"), R("categoryname"))),
                    .Indicebitwise = 2 ^ CInt(ControllaNull(T.Columns("bitwiseindex"), R("bitwiseindex")))})
            Next
        Catch ex As Exception
            errore.CodiceErrore = "EDB03"
            errore.MessaggioErrore = ex.Message
            Return False
        End Try
        Return True
    End Function

    ''' <summary>The permission mask of a comma-separated list of category names.</summary>
    Public Function GeneraBitWiseCategorieUtenti(Sistema As CSistema, Categorie As Object) As Double
        If IsNothing(Categorie) OrElse IsDBNull(Categorie) Then Return 0
        ' The categories are loaded on first need; a failed load leaves the list empty and the
        ' mask 0.
        If Sistema.CategorieUtenti.Count = 0 Then CaricaCategorieUtenti(Sistema, New CPocketSell.CErrore)
        Dim Maschera As Long = 0
        For Each Nome As String In Split(CStr(Categorie), ",")
            For Each C As DatCategoriaBitWise In Sistema.CategorieUtenti
                ' Names are compared trimmed and case-insensitively: with alpha at index 0 and
                ' beta at index 9, "Alpha, beta" gives 1 Or 512 = 513. Unknown names add nothing,
                ' and a name given twice sets its bit once.
                If Trim(C.NomeCategoria) <> "" AndAlso LCase(Trim(C.NomeCategoria)) = LCase(Trim(Nome)) Then Maschera = Maschera Or CLng(C.Indicebitwise)
            Next
        Next
        Return Maschera
    End Function

    ''' <summary>The comma-separated category names of a permission mask.</summary>
    Public Function GeneraStringaCategorieUtenti(Sistema As CSistema, Maschera As Object) As String
        If IsNothing(Maschera) OrElse IsDBNull(Maschera) Then Return ""
        If Sistema.CategorieUtenti.Count = 0 Then CaricaCategorieUtenti(Sistema, New CPocketSell.CErrore)
        Dim Nomi As New List(Of String)
        For Each C As DatCategoriaBitWise In Sistema.CategorieUtenti
            ' The reverse of GeneraBitWiseCategorieUtenti: 513 gives "alpha,beta", in the list's
            ' bitwiseindex order. A mask that is not numeric makes CLng throw.
            If (CLng(Maschera) And CLng(C.Indicebitwise)) <> 0 Then Nomi.Add(C.NomeCategoria)
        Next
        Return String.Join(",", Nomi)
    End Function

#End Region

#Region "Lists and constants"

    ''' <summary>The values of a list (so_lists row by gguid): its param "values" array.</summary>
    Public Function RecuperaElenco(GGUIDElenco As String, Sistema As CSistema, ByRef errore As CPocketSell.CErrore) As List(Of Dictionary(Of String, Object))
        errore.Reset()
        Dim Lista As New List(Of Dictionary(Of String, Object))
        Try
            ' A list that is not found gives an empty list with no error.
            Dim T As DataTable = Sistema.Tabella("SELECT * FROM so_lists WHERE gguid=?", GGUIDElenco)
            If IsNothing(T) OrElse T.Rows.Count = 0 Then Return Lista
            ' param must hold an object whose "values" array holds objects; an empty or invalid
            ' param ends in EDB04, and the entries read before the failure are still returned.
            Dim P As JObject = JObject.Parse(CStr(ControllaNull(T.Columns("param"), T.Rows(0)("param"))))
            If P.ContainsKey("values") Then
                For Each V As JObject In P("values")
                    Lista.Add(V.ToObject(Of Dictionary(Of String, Object)))
                Next
            End If
        Catch ex As Exception
            errore.CodiceErrore = "EDB04"
            errore.MessaggioErrore = ex.Message
        End Try
        Return Lista
    End Function

    ''' <summary>The constants of so_constant, keyed "$" &amp; constantkey.</summary>
    Public Function ElencoCostanti(Sistema As CSistema) As Dictionary(Of String, Object)
        Dim Elenco As New Dictionary(Of String, Object)
        Dim T As DataTable = Sistema.Tabella("SELECT constantkey,constantvalue FROM so_constant WHERE eli=0")
        If IsNothing(T) Then Return Elenco
        For Each R As DataRow In T.Rows
            Dim K As String = CStr(ControllaNull(T.Columns("constantkey"), R("constantkey")))
            ' A key stored without "$" gets it, VAT becoming $VAT, the form CreaAbbinamenti looks
            ' for; the first row wins on duplicates. The result is returned, not put into
            ' Costanti.
            If Not K.StartsWith("$") Then K = "$" & K
            If Not Elenco.ContainsKey(K) Then Elenco.Add(K, ControllaNull(T.Columns("constantvalue"), R("constantvalue")))
        Next
        Return Elenco
    End Function

#End Region

#Region "Rows, archives, trash, notifications"

    ''' <summary>Writes a DataRow back to its table (insert when its gguid is new), queuing it for sync.</summary>
    Public Function SalvaDatiRiga(NomeTabella As String, Riga As DataRow, Sistema As CSistema, ByRef errore As CPocketSell.CErrore, Colonne As List(Of String), Sincronizza As Boolean) As Boolean
        errore.Reset()
        Try
            Dim Nomi As New List(Of String)
            For Each C As DataColumn In Riga.Table.Columns
                ' NN and CC are never written: they are the in-memory columns CreaColonneBase
                ' adds.
                If C.ColumnName = "NN" Or C.ColumnName = "CC" Then Continue For
                If IsNothing(Colonne) OrElse Colonne.Contains(C.ColumnName) Then Nomi.Add(C.ColumnName)
            Next
            Dim GGUID As String = CStr(Riga("gguid"))
            Dim Esiste As Boolean
            ' Insert or update is decided by whether the gguid is stored, not by the row's
            ' RowState.
            Using Cmd As New OleDbCommand("SELECT COUNT(*) FROM " & NomeTabella & " WHERE gguid=?", Sistema.CN)
                Cmd.Parameters.AddWithValue("@g", GGUID)
                Esiste = CInt(Cmd.ExecuteScalar()) > 0
            End Using
            Dim SQL As String
            If Esiste Then
                ' Columns gguid and name give "UPDATE t SET [gguid]=?,[name]=? WHERE gguid=?"; the
                ' values follow in column order and the gguid comes last, matching the positional
                ' marks. An empty column list produces invalid SQL and EDB05.
                SQL = "UPDATE " & NomeTabella & " SET " & Join(Nomi.Select(Function(n) "[" & n & "]=?").ToArray, ",") & " WHERE gguid=?"
            Else
                SQL = "INSERT INTO " & NomeTabella & " (" & Join(Nomi.Select(Function(n) "[" & n & "]").ToArray, ",") & ") VALUES (" & Join(Nomi.Select(Function(n) "?").ToArray, ",") & ")"
            End If
            Using Cmd As New OleDbCommand(SQL, Sistema.CN)
                For Each N As String In Nomi
                    Cmd.Parameters.AddWithValue("@" & N, Riga(N))
                Next
                If Esiste Then Cmd.Parameters.AddWithValue("@gguid", GGUID)
                Cmd.ExecuteNonQuery()
            End Using
            ' The row is queued with operation 0 when Sincronizza is asked or the system is a
            ' cloud one.
            If Sincronizza Or Sistema.Cloud Then SalvainSyncBOX(Sistema, NomeTabella, GGUID, 0)
        Catch ex As Exception
            errore.CodiceErrore = "EDB05"
            errore.MessaggioErrore = ex.Message
            Return False
        End Try
        Return True
    End Function

    ''' <summary>A new row of a table with the default values, not yet saved.</summary>
    Public Function AggiungiRigaVuota(Sistema As CSistema, Tabella As DataTable, ByRef errore As CPocketSell.CErrore) As DataRow
        errore.Reset()
        Try
            Dim R As DataRow = Tabella.NewRow
            For Each C As DataColumn In Tabella.Columns
                ' Defaults come first; the key, timestamp, ind and user then override them.
                R(C.ColumnName) = ValoreDefaultRiga(C)
            Next
            If Tabella.Columns.Contains("gguid") Then R("gguid") = GGUIDCORTO()
            If Tabella.Columns.Contains("tid") Then R("tid") = MMain.NT.NTID()
            ' ind is read from the database only when the DataTable is named, and RecuperaIND
            ' counts stored rows only.
            If Tabella.Columns.Contains("ind") AndAlso Tabella.TableName <> "" Then R("ind") = RecuperaIND(Tabella.TableName, Sistema)
            If Tabella.Columns.Contains("ut") Then R("ut") = Sistema.NomeUtente
            ' Adding the row gives it the Added state, which SalvaDettaglio uses to decide what to
            ' write.
            Tabella.Rows.Add(R)
            Return R
        Catch ex As Exception
            errore.CodiceErrore = "EDB06"
            errore.MessaggioErrore = ex.Message
            Return Nothing
        End Try
    End Function

    ''' <summary>Fills a new row's columns with their default values.</summary>
    Public Sub RigaConValoriDefault(NomeTabella As String, Riga As DataRow, Sistema As CSistema, ByRef errore As CPocketSell.CErrore)
        errore.Reset()
        Try
            For Each C As DataColumn In Riga.Table.Columns
                ' Only DBNull cells are filled; values already set are kept.
                If IsDBNull(Riga(C.ColumnName)) Then Riga(C.ColumnName) = ValoreDefaultRiga(C)
            Next
        Catch ex As Exception
            errore.CodiceErrore = "EDB07"
            errore.MessaggioErrore = ex.Message
        End Try
    End Sub

    ''' <summary>Deletes rows for good by gguid, without scripts.</summary>
    Public Function EliminaDefinitivamenteLight(Sistema As CSistema, NomeTabella As String, GGUID As String, ByRef errore As CPocketSell.CErrore) As Boolean
        errore.Reset()
        Try
            ' No movements are undone and no child rows are removed here, unlike
            ' EliminaDefinitivamente.
            Using Cmd As New OleDbCommand("DELETE FROM " & NomeTabella & " WHERE gguid=?", Sistema.CN)
                Cmd.Parameters.AddWithValue("@g", GGUID)
                Cmd.ExecuteNonQuery()
            End Using
            If Sistema.Cloud Then SalvainSyncBOX(Sistema, NomeTabella, GGUID, 1)
        Catch ex As Exception
            errore.CodiceErrore = "EDB08"
            errore.MessaggioErrore = ex.Message
            Return False
        End Try
        Return True
    End Function

    ''' <summary>Deletes for good every row a SELECT gives (by its gguid and table).</summary>
    Public Function EliminaDefinitivamenteDaSQLLight(Sistema As CSistema, SQL As String, ByRef errore As CPocketSell.CErrore) As Boolean
        errore.Reset()
        Dim T As DataTable = Sistema.Tabella(SQL)
        If IsNothing(T) Then
            errore.CodiceErrore = "EDB09"
            errore.MessaggioErrore = SQL
            Return False
        End If
        For Each R As DataRow In T.Rows
            ' Every row must carry gguid, and the DataTable's TableName is taken as the table to
            ' delete from. The loop stops at the first failure, and rows already deleted stay
            ' deleted.
            If Not EliminaDefinitivamenteLight(Sistema, T.TableName, CStr(R("gguid")), errore) Then Return False
        Next
        Return True
    End Function

    ''' <summary>Deletes a card for good: its row and the rows of its rows table (gguidp).</summary>
    Public Function EliminaDefinitivamente(Sistema As CSistema, NomeTabella As String, GGUID As String, ByRef errore As CPocketSell.CErrore) As Boolean
        errore.Reset()
        Try
            ' The stored document's movements are undone first, while its row still exists to be
            ' read.
            If Not AnnullaMovimenti(Sistema, NomeTabella, GGUID, errore) Then Return False
            Using Cmd As New OleDbCommand("DELETE FROM " & NomeTabella & " WHERE gguid=?", Sistema.CN)
                Cmd.Parameters.AddWithValue("@g", GGUID)
                Cmd.ExecuteNonQuery()
            End Using
            ' The lines table is the card's table name plus NT.SuffissoRighe; its rows are removed
            ' by gguidp and are not queued one by one for sync.
            If EsisteTabella(NomeTabella & MMain.NT.SuffissoRighe, Sistema) Then
                Using Cmd As New OleDbCommand("DELETE FROM " & NomeTabella & MMain.NT.SuffissoRighe & " WHERE gguidp=?", Sistema.CN)
                    Cmd.Parameters.AddWithValue("@g", GGUID)
                    Cmd.ExecuteNonQuery()
                End Using
            End If
            ' Only the card's own gguid is queued, with operation 1.
            If Sistema.Cloud Then SalvainSyncBOX(Sistema, NomeTabella, GGUID, 1)
        Catch ex As Exception
            errore.CodiceErrore = "EDB15"
            errore.MessaggioErrore = ex.Message
            Return False
        End Try
        Return True
    End Function

    ''' <summary>Moves a card to the trash (eli=1).</summary>
    Public Function EliminaPerCestino(Sistema As CSistema, Dettaglio As IDettaglio, ByRef errore As CPocketSell.CErrore) As Boolean
        Return ImpostaCestino(Sistema, Dettaglio, 1, errore)
    End Function

    ''' <summary>Takes a card back from the trash (eli=0).</summary>
    Public Function RipristinaDaCestino(Dettaglio As IDettaglio, ByRef errore As CPocketSell.CErrore) As Boolean
        If Not ImpostaCestino(MMain.NT.Sistema, Dettaglio, 0, errore) Then Return False
        ' The open lists show it back, as the trash's caller refreshes them after EliminaPerCestino.
        Return IsNothing(MMain.FM) OrElse MMain.FM.AggiornaAnagrafiche(Dettaglio, errore)
    End Function

    Private Function ImpostaCestino(Sistema As CSistema, Dettaglio As IDettaglio, Eli As Integer, ByRef errore As CPocketSell.CErrore) As Boolean
        errore.Reset()
        Try
            ' The card must have a "gguid" field; otherwise the lookup throws and EDB16 is
            ' returned.
            Dim GGUID As String = CStr(Dettaglio.ElencoCampi("gguid")(False))
            ' Only a move into the trash undoes movements; a restore queues the document below so
            ' that ControllaDocumentiInSospeso applies them again.
            If Eli = 1 AndAlso Not AnnullaMovimenti(Sistema, Dettaglio.NomeTabella, GGUID, errore) Then Return False
            Using Cmd As New OleDbCommand("UPDATE " & Dettaglio.NomeTabella & " SET eli=?, tid=?, ut=? WHERE gguid=?", Sistema.CN)
                Cmd.Parameters.AddWithValue("@e", Eli)
                Cmd.Parameters.AddWithValue("@t", MMain.NT.NTID())
                Cmd.Parameters.AddWithValue("@u", Sistema.NomeUtente)
                Cmd.Parameters.AddWithValue("@g", GGUID)
                Cmd.ExecuteNonQuery()
            End Using
            ' The card's eli is kept in step with the stored row.
            If Dettaglio.ElencoCampi.ContainsKey("eli") Then Dettaglio.ElencoCampi("eli")(False) = Eli
            If Eli = 0 Then
                DocumentiInSospesoDaControllare.Add(Dettaglio.NomeTabella & "|" & GGUID)
                If Not ControllaDocumentiInSospeso(Sistema, errore) Then Return False
            End If
            If Sistema.Cloud Then SalvainSyncBOX(Sistema, Dettaglio.NomeTabella, GGUID, 0)
        Catch ex As Exception
            errore.CodiceErrore = "EDB16"
            errore.MessaggioErrore = ex.Message
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Saves a card: its fields into its row (insert when new), its extra tables' rows (linked by
    ''' gguidp; the deleted ones removed) and its waiting files; then the card is no longer modified
    ''' and the open lists show it.
    ''' </summary>
    Public Function SalvaDettaglio(Sistema As CSistema, Dettaglio As IDettaglio, ByRef errore As CPocketSell.CErrore, Sincronizza As Boolean) As Boolean
        errore.Reset()
        Try
            ' WHERE 1=0 returns no rows but the full column schema, which gives the new row its
            ' shape and types.
            Dim Schema As DataTable = Sistema.Tabella("SELECT * FROM " & Dettaglio.NomeTabella & " WHERE 1=0")
            If IsNothing(Schema) Then Throw New Exception(MMain.NT.TR("NOTABLE") & " " & Dettaglio.NomeTabella)
            ' A new card gets its gguid here and in the card itself, so the extra tables' rows and
            ' the queued document use the same key.
            If CStr(Dettaglio.ElencoCampi("gguid")(False)) = "" Then Dettaglio.ElencoCampi("gguid")(False) = GGUIDCORTO()
            Dim GGUID As String = CStr(Dettaglio.ElencoCampi("gguid")(False))
            Dim Riga As DataRow = Schema.NewRow
            For Each C As DataColumn In Schema.Columns
                If Dettaglio.ElencoCampi.ContainsKey(C.ColumnName) Then
                    Dim V As Object = Dettaglio.ElencoCampi(C.ColumnName)(False)
                    Riga(C.ColumnName) = If(IsNothing(V), DBNull.Value, V)
                Else
                    ' Columns the card lacks get defaults; for a stored record Colonne later keeps
                    ' them out of the UPDATE.
                    Riga(C.ColumnName) = ValoreDefaultRiga(C)
                End If
            Next
            Riga("gguid") = GGUID
            If Schema.Columns.Contains("tid") Then Riga("tid") = MMain.NT.NTID()
            If Schema.Columns.Contains("ut") Then Riga("ut") = Sistema.NomeUtente
            ' The stored version's movements are undone before it is overwritten;
            ' ControllaDocumentiInSospeso applies the new version's at the end.
            If Not AnnullaMovimenti(Sistema, Dettaglio.NomeTabella, GGUID, errore) Then Return False
            Dim Esiste As DataTable = Sistema.Tabella("SELECT gguid FROM " & Dettaglio.NomeTabella & " WHERE gguid=?", GGUID)
            ' ind is assigned only to a record not yet stored whose ind is empty or 0, and copied
            ' back into the card so a later save keeps it.
            If (IsNothing(Esiste) OrElse Esiste.Rows.Count = 0) AndAlso Schema.Columns.Contains("ind") AndAlso (IsDBNull(Riga("ind")) OrElse CInt(Riga("ind")) = 0) Then
                Riga("ind") = RecuperaIND(Dettaglio.NomeTabella, Sistema)
                If Dettaglio.ElencoCampi.ContainsKey("ind") Then Dettaglio.ElencoCampi("ind")(False) = Riga("ind")
            End If
            ' A stored record keeps the columns its card does not carry (creation, derivation).
            Dim Colonne As List(Of String) = Nothing
            If Not IsNothing(Esiste) AndAlso Esiste.Rows.Count > 0 Then Colonne = Schema.Columns.Cast(Of DataColumn).Select(Function(C) C.ColumnName).Where(Function(N) Dettaglio.ElencoCampi.ContainsKey(N) OrElse N = "tid" OrElse N = "ut").ToList
            ' A picture picked or drawn since the load goes with its thumbnail into thumb_<field>, which the lists show.
            For Each Campo As CCampoControllo In Dettaglio.ElencoCampi.Values
                If (Campo.TipoCampo <> TipoCampo.Immagine And Campo.TipoCampo <> TipoCampo.Firma) OrElse Not Schema.Columns.Contains("thumb_" & Campo.NomeCampo) Then Continue For
                ' A waiting picture is matched when the field's value text contains its GGUIDRif;
                ' its thumbnail is scaled to DimensioneThumb on both sides. The thumb column is
                ' added to Colonne because it is not a card field.
                Dim Nuovo As CTEMPFile = Dettaglio.ElencoTEMPFile.Find(Function(T) T.Tipo = CTEMPFile.TipoFile.Immagine AndAlso Convert.ToString(Campo(False)).Contains(T.GGUIDRif))
                If IsNothing(Nuovo) Then Continue For
                Using Miniatura As Bitmap = MMain.NT.ScalaImmagine(Nuovo.Dati, MMain.NT.Sistema.DimensioneThumb, MMain.NT.Sistema.DimensioneThumb, False), Flusso As New IO.MemoryStream
                    Miniatura.Save(Flusso, MMain.NT.TipoImmagine(Miniatura))
                    Riga("thumb_" & Campo.NomeCampo) = Flusso.ToArray
                End Using
                If Not IsNothing(Colonne) Then Colonne.Add("thumb_" & Campo.NomeCampo)
            Next
            If Not SalvaDatiRiga(Dettaglio.NomeTabella, Riga, Sistema, errore, Colonne, Sincronizza) Then Return False

            For Each T As CTabella In Dettaglio.TabelleAggiuntive.Values
                If IsNothing(T.TabellaDati) Then Continue For
                ' Rows removed on the card are deleted first, then the list is emptied so they are
                ' not deleted again.
                For Each R As DataRow In T.RigheEliminate
                    If Not EliminaDefinitivamenteLight(Sistema, T.NomeTabella, CStr(R("gguid")), errore) Then Return False
                Next
                T.RigheEliminate.Clear()
                For Each R As DataRow In T.TabellaDati.Rows
                    ' Only Added and Modified rows are written; each gets the card's gguid as
                    ' gguidp and a fresh tid, and is written with all its columns.
                    Select Case R.RowState
                        Case DataRowState.Added, DataRowState.Modified
                            If R.Table.Columns.Contains("gguidp") Then R("gguidp") = GGUID
                            If R.Table.Columns.Contains("tid") Then R("tid") = MMain.NT.NTID()
                            If Not SalvaDatiRiga(T.NomeTabella, R, Sistema, errore, Nothing, Sincronizza) Then Return False
                            If R.Table.Columns.Contains("NN") Then R("NN") = False
                    End Select
                Next
                ' AcceptChanges marks the rows Unchanged, so the next save skips them unless they
                ' change again.
                T.TabellaDati.AcceptChanges()
            Next

            For Each F As CTEMPFile In Dettaglio.ElencoTEMPFile
                ' Files go in after the rows. On a failure the list keeps every file, so a later
                ' save writes them again; InserisciFile replaces a row of the same key, so none is
                ' doubled.
                If Not InserisciFile(Sistema, Dettaglio.NomeTabella, F.GGUIDRif, F.NomeFile, F.Dati, F.Tipo, MMain.NT.NTID(), errore) Then Return False
            Next
            Dettaglio.ElencoTEMPFile.Clear()
            DocumentiInSospesoDaControllare.Add(Dettaglio.NomeTabella & "|" & GGUID)
            If Not ControllaDocumentiInSospeso(Sistema, errore) Then Return False
            ' MODATT is cleared only when every step has succeeded; any early return leaves the
            ' card marked as modified.
            Dettaglio.MODATT = False
            ' The open lists of the table show the saved record, and the card its title.
            If Not IsNothing(MMain.FM) AndAlso Not MMain.FM.AggiornaAnagrafiche(Dettaglio, errore) Then Return False
        Catch ex As Exception
            errore.CodiceErrore = "EDB17"
            errore.MessaggioErrore = ex.Message
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Undoes the stock movements that a stored document's state made (as sync undoes a changed
    ''' document's), before the document is saved again, trashed or deleted.
    ''' </summary>
    Private Function AnnullaMovimenti(Sistema As CSistema, NomeTabella As String, GGUID As String, ByRef errore As CPocketSell.CErrore) As Boolean
        ' A new CSincro is built on each call. EstraiDocumentiStato fills TabelleRicalcolo for the
        ' system, and AggiungiARicalcoliInversi adds to Inversi what concerns this record.
        Dim Sincro As New CSincro
        Dim TabelleRicalcolo As New Dictionary(Of String, CSincro.DatTabellaRicalcolo)
        Sincro.EstraiDocumentiStato(Sistema, TabelleRicalcolo, New Dictionary(Of String, String), New List(Of String))
        Dim Inversi As New Dictionary(Of String, CSincro.DatRicalcoloInverso)
        Sincro.AggiungiARicalcoliInversi(Sistema, Inversi, NomeTabella, GGUID, TabelleRicalcolo)
        ' When nothing concerns the record, the call succeeds without touching the data.
        Return Inversi.Count = 0 OrElse Sincro.RicalcolaDocumentoInverso(Sistema, Inversi, errore)
    End Function

    ''' <summary>
    ''' Recalculates the documents waiting for a check (DocumentiInSospesoDaControllare, entries
    ''' "table|gguid"): their state movements are applied again, then the list is emptied.
    ''' </summary>
    Public Function ControllaDocumentiInSospeso(Sistema As CSistema, ByRef errore As CPocketSell.CErrore) As Boolean
        errore.Reset()
        Dim Sincro As New CSincro
        ' The list is copied before the loop so that CalcolaDocumento may add entries without
        ' breaking the enumeration.
        For Each D As String In New List(Of String)(DocumentiInSospesoDaControllare)
            Dim P() As String = Split(D, "|")
            If P.Length < 2 Then Continue For
            ' "orders|abc" splits into table orders and gguid abc, handed to CalcolaDocumento
            ' gguid first. At the first failure the list is not cleared, so the pending documents
            ' wait for the next call.
            If Not Sincro.CalcolaDocumento(Sistema, P(1), P(0), errore) Then Return False
        Next
        DocumentiInSospesoDaControllare.Clear()
        Return True
    End Function

    ''' <summary>The archives of a table: "name|number" → number (so_archives.arcindex).</summary>
    Public Function ElencoArchivi(Sistema As CSistema, NomeTabella As String) As Dictionary(Of String, Object)
        Dim Elenco As New Dictionary(Of String, Object)
        Dim T As DataTable = Sistema.Tabella("SELECT * FROM so_archives WHERE tablename=? AND eli=0 ORDER BY archivename", NomeTabella)
        If IsNothing(T) Then Return Elenco
        For Each R As DataRow In T.Rows
            ' "name|number" keeps two archives of the same name apart: "Old" with arcindex 3 gives
            ' "Old|3", whose value is 3.
            Dim K As String = R("archivename") & "|" & R("arcindex")
            If Not Elenco.ContainsKey(K) Then Elenco.Add(K, R("arcindex"))
        Next
        Return Elenco
    End Function

    ''' <summary>Asks a name and adds an archive to the table; returns its number, or -1 when cancelled.</summary>
    Public Function CreaArchivio(Sistema As CSistema, NomeTabella As String, ByRef Nome As String, ByRef errore As CPocketSell.CErrore) As Integer
        errore.Reset()
        Try
            Nome = Trim(MMain.NT.CINPUT(MMain.NT.TR("ARCHIVENAME")))
            ' A blank or cancelled name returns -1 with no error set, so callers tell a cancel
            ' from a failure by errore; Nome returns the trimmed name.
            If Nome = "" Then Return -1
            Dim T As DataTable = Sistema.Tabella("SELECT MAX(arcindex) AS mx FROM so_archives WHERE tablename=?", NomeTabella)
            Dim Numero As Integer = 1
            ' Numbers count per table from 1: a MAX(arcindex) of 2 gives 3. Deleted archives count
            ' too, so their numbers are not reused.
            If Not IsNothing(T) AndAlso T.Rows.Count > 0 AndAlso Not IsDBNull(T.Rows(0)("mx")) Then Numero = CInt(T.Rows(0)("mx")) + 1
            Dim GGUID As String = GGUIDCORTO()
            Using Cmd As New OleDbCommand("INSERT INTO so_archives (gguid,tablename,archivename,arcindex,ind,eli,arc,tid,ut) VALUES (?,?,?,?,?,0,0,?,?)", Sistema.CN)
                Cmd.Parameters.AddWithValue("@g", GGUID)
                Cmd.Parameters.AddWithValue("@t", NomeTabella)
                Cmd.Parameters.AddWithValue("@n", Nome)
                Cmd.Parameters.AddWithValue("@a", Numero)
                Cmd.Parameters.AddWithValue("@i", RecuperaIND("so_archives", Sistema))
                Cmd.Parameters.AddWithValue("@tid", MMain.NT.NTID())
                Cmd.Parameters.AddWithValue("@u", Sistema.NomeUtente)
                Cmd.ExecuteNonQuery()
            End Using
            If Sistema.Cloud Then SalvainSyncBOX(Sistema, "so_archives", GGUID, 0)
            Return Numero
        Catch ex As Exception
            errore.CodiceErrore = "EDB18"
            errore.MessaggioErrore = ex.Message
            Return -1
        End Try
    End Function

    ''' <summary>Moves a card to archive n (0 = out of archives): its field arc.</summary>
    Public Function InserisciInArchivio(Sistema As CSistema, Dettaglio As IDettaglio, Archivio As Integer, ByRef errore As CPocketSell.CErrore) As Boolean
        errore.Reset()
        Try
            ' Only arc and tid change; no movements are undone, unlike a move to the trash.
            Using Cmd As New OleDbCommand("UPDATE " & Dettaglio.NomeTabella & " SET arc=?, tid=? WHERE gguid=?", Sistema.CN)
                Cmd.Parameters.AddWithValue("@a", Archivio)
                Cmd.Parameters.AddWithValue("@t", MMain.NT.NTID())
                Cmd.Parameters.AddWithValue("@g", CStr(Dettaglio.ElencoCampi("gguid")(False)))
                Cmd.ExecuteNonQuery()
            End Using
            If Dettaglio.ElencoCampi.ContainsKey("arc") Then Dettaglio.ElencoCampi("arc")(False) = Archivio
            If Sistema.Cloud Then SalvainSyncBOX(Sistema, Dettaglio.NomeTabella, CStr(Dettaglio.ElencoCampi("gguid")(False)), 0)
        Catch ex As Exception
            errore.CodiceErrore = "EDB10"
            errore.MessaggioErrore = ex.Message
            Return False
        End Try
        Return True
    End Function

    ''' <summary>The prints of a table (so_prints): gguid → {label, kind}.</summary>
    Public Function ElencoStampe(Sistema As CSistema, NomeTabella As String) As Dictionary(Of String, Object())
        Dim Elenco As New Dictionary(Of String, Object())
        Dim T As DataTable = Sistema.Tabella("SELECT * FROM so_prints WHERE tablename=? AND eli=0 ORDER BY ind", NomeTabella)
        If IsNothing(T) Then Return Elenco
        For Each R As DataRow In T.Rows
            Dim Tipo As Object = 0
            If T.Columns.Contains("printtype") Then Tipo = ControllaNull(T.Columns("printtype"), R("printtype"))
            ' printtype is optional, 0 when the column is missing or NULL; the label is translated
            ' through NT.TRD.
            If Not Elenco.ContainsKey(CStr(R("gguid"))) Then Elenco.Add(CStr(R("gguid")), New Object() {MMain.NT.TRD(CStr(ControllaNull(T.Columns("printname"), R("printname")))), Tipo})
        Next
        Return Elenco
    End Function

    ''' <summary>A reminder from its so_notifications row.</summary>
    Public Function CreaCNotifica(Riga As DataRow, ByRef errore As CPocketSell.CErrore) As CNotifica
        errore.Reset()
        Try
            Dim N As New CNotifica
            Dim T As DataTable = Riga.Table
            N.GGUID = CStr(Riga("gguid"))
            N.NomeTabella = CStr(ControllaNull(T.Columns("tap"), Riga("tap")))
            N.GGUIDPadre = CStr(ControllaNull(T.Columns("gguidp"), Riga("gguidp")))
            ' A NULL noticedate keeps the default, the moment the object was made.
            If Not IsDBNull(Riga("noticedate")) Then N.DataNotifica = CDate(Riga("noticedate"))
            N.Titolo = CStr(ControllaNull(T.Columns("notificationtitle"), Riga("notificationtitle")))
            N.Descrizione = CStr(ControllaNull(T.Columns("notificationdescription"), Riga("notificationdescription")))
            ' arc is optional; tap, gguidp and the two texts must exist in the row.
            If T.Columns.Contains("arc") Then N.Archivio = CInt(ControllaNull(T.Columns("arc"), Riga("arc")))
            N.TemplateTitolo = N.Titolo
            N.TemplateDescrizione = N.Descrizione
            Return N
        Catch ex As Exception
            errore.CodiceErrore = "EDB11"
            errore.MessaggioErrore = ex.Message
            Return Nothing
        End Try
    End Function

    ''' <summary>Writes a reminder to so_notifications (insert when new).</summary>
    Public Function SalvaNotifica(Sistema As CSistema, Notifica As CNotifica, ByRef errore As CPocketSell.CErrore) As Boolean
        errore.Reset()
        Try
            ' A reminder without a key gets one before the existence check, so it is then
            ' inserted.
            If Notifica.GGUID = "" Then Notifica.GGUID = GGUIDCORTO()
            Dim Esiste As Boolean
            Using Cmd As New OleDbCommand("SELECT COUNT(*) FROM so_notifications WHERE gguid=?", Sistema.CN)
                Cmd.Parameters.AddWithValue("@g", Notifica.GGUID)
                Esiste = CInt(Cmd.ExecuteScalar()) > 0
            End Using
            Dim SQL As String
            If Esiste Then
                SQL = "UPDATE so_notifications SET tap=?,gguidp=?,noticedate=?,notificationtitle=?,notificationdescription=?,arc=?,tid=?,ut=? WHERE gguid=?"
            Else
                SQL = "INSERT INTO so_notifications (tap,gguidp,noticedate,notificationtitle,notificationdescription,arc,tid,ut,gguid,eli,dsp,ind) VALUES (?,?,?,?,?,?,?,?,?,0,'',?)"
            End If
            ' Both statements take the same nine values in the same order: in the UPDATE the last
            ' one is the WHERE gguid, in the INSERT the gguid column; ind is added only for the
            ' INSERT, matching its tenth mark.
            Using Cmd As New OleDbCommand(SQL, Sistema.CN)
                Cmd.Parameters.AddWithValue("@tap", Notifica.NomeTabella)
                Cmd.Parameters.AddWithValue("@gguidp", Notifica.GGUIDPadre)
                ' The date parameter is given OleDbType.Date explicitly instead of an inferred
                ' type.
                Cmd.Parameters.Add("@d", OleDbType.Date).Value = Notifica.DataNotifica
                Cmd.Parameters.AddWithValue("@t", Notifica.Titolo)
                Cmd.Parameters.AddWithValue("@ds", Notifica.Descrizione)
                Cmd.Parameters.AddWithValue("@arc", Notifica.Archivio)
                Cmd.Parameters.AddWithValue("@tid", MMain.NT.NTID())
                Cmd.Parameters.AddWithValue("@ut", Sistema.NomeUtente)
                Cmd.Parameters.AddWithValue("@g", Notifica.GGUID)
                If Not Esiste Then Cmd.Parameters.AddWithValue("@ind", RecuperaIND("so_notifications", Sistema))
                Cmd.ExecuteNonQuery()
            End Using
            If Sistema.Cloud Then SalvainSyncBOX(Sistema, "so_notifications", Notifica.GGUID, 0)
        Catch ex As Exception
            errore.CodiceErrore = "EDB12"
            errore.MessaggioErrore = ex.Message
            Return False
        End Try
        Return True
    End Function

#End Region

#Region "Base structure"

    ''' <summary>
    ''' The base structure of a system's database: table → its own columns (name, kind: T text,
    ''' M memo, I integer, D double, B yes/no, DT date, BIN binary). so_ tables also get the record
    ''' columns of ColonneRecord.
    ''' </summary>
    Private Shared ReadOnly StrutturaBase As New Dictionary(Of String, String()()) From {
        {"so_tables", {({"tablename", "T"}), ({"tablelabel", "T"}), ({"tabletype", "I"}), ({"displayable", "D"}), ({"editable", "D"}), ({"eliminable", "D"}), ({"syncyes", "D"}), ({"syncsel", "D"})}},
        {"so_fields", {({"tablename", "T"}), ({"fieldname", "T"}), ({"fieldlabel", "T"}), ({"fieldtype", "I"}), ({"displayable", "D"}), ({"editable", "D"}), ({"eliminable", "D"})}},
        {"so_forms", {({"tablename", "T"}), ({"formtype", "I"}), ({"formlabel", "T"}), ({"formgroup", "T"}), ({"formicon", "T"}), ({"displayable", "D"}), ({"clienttype", "I"}), ({"barbutton", "I"})}},
        {"so_settings", {}},
        {"so_localusers", {({"id", "I"}), ({"username", "T"}), ({"usermail", "T"}), ({"password_hash", "T"}), ({"optionsadmin", "I"}), ({"optionsbase", "I"}), ({"color", "I"}), ({"categories", "D"}), ({"usercloud", "I"}), ({"admin", "I"})}},
        {"so_users", {({"id", "I"}), ({"username", "T"}), ({"password_hash", "T"}), ({"admin", "I"}), ({"categories", "D"})}},
        {"so_categories", {({"categoryname", "T"}), ({"bitwiseindex", "I"})}},
        {"so_lists", {({"listname", "T"})}},
        {"so_trees", {({"nodename", "T"})}},
        {"so_counters", {({"counterlabel", "T"}), ({"countervalue", "D"}), ({"countermask", "T"})}},
        {"so_constant", {({"constantkey", "T"}), ({"constantvalue", "M"}), ({"constantdescription", "M"})}},
        {"so_prints", {({"tablename", "T"}), ({"printname", "T"}), ({"printtype", "I"}), ({"displayable", "D"})}},
        {"so_mails", {({"tablename", "T"}), ({"mailname", "T"}), ({"mailwindows", "I"})}},
        {"so_notifications", {({"noticedate", "DT"}), ({"notificationtitle", "M"}), ({"notificationdescription", "M"})}},
        {"so_archives", {({"tablename", "T"}), ({"archivename", "T"}), ({"arcindex", "I"})}},
        {"so_schemes", {({"tablename", "T"}), ({"schemename", "T"}), ({"schemetype", "I"}), ({"displayable", "D"}), ({"schemetable", "M"})}},
        {"so_schemesmo", {({"tablename", "T"}), ({"schemename", "T"}), ({"schemetype", "I"}), ({"displayable", "D"}), ({"schemetable", "M"})}},
        {"so_scripts", {({"tablename", "T"}), ({"scriptname", "T"}), ({"scripttype", "I"}), ({"scriptbody", "M"}), ({"scriptenable", "D"})}},
        {"so_scriptslua", {({"tablename", "T"}), ({"scriptname", "T"}), ({"scripttype", "I"}), ({"scriptbody", "M"}), ({"scriptenable", "D"}), ({"scriptclient", "I"})}},
        {"so_dashboard", {({"username", "T"})}},
        {"so_gridusers", {({"username", "T"}), ({"tablename", "T"})}},
        {"so_allocators", {({"allocatorname", "T"})}},
        {"so_reports", {({"reportname", "T"})}},
        {"so_my", {({"name", "T"}), ({"product_code", "T"}), ({"type", "I"}), ({"url", "M"}), ({"seed", "T"}), ({"system", "T"}), ({"installed", "I"}), ({"updated", "I"}), ({"released", "T"}), ({"used", "I"})}},
        {"so_dbversion", {({"version", "I"})}},
        {"lo_file", {({"gguid", "T"}), ({"gguidrif", "T"}), ({"tablename", "T"}), ({"filename", "T"}), ({"type", "I"}), ({"file", "BIN"}), ({"tid", "D"}), ({"ut", "T"}), ({"uta", "M"}), ({"arc", "I"})}},
        {"lo_syncbox", {({"tablename", "T"}), ({"gguid", "T"}), ({"typeoperation", "I"}), ({"hav", "I"})}},
        {"lo_cleanbox", {({"gguidrif", "T"}), ({"tablename", "T"}), ({"tid", "D"}), ({"arc", "I"}), ({"ut", "T"}), ({"uta", "M"})}},
        {"lo_cleanfile", {({"gguidrif", "T"}), ({"tablename", "T"}), ({"tid", "D"})}}}

    ''' <summary>The record columns every so_ table and every data table has.</summary>
    Friend Shared ReadOnly ColonneRecord As String()() = {({"gguid", "T"}), ({"ind", "I"}), ({"tid", "D"}), ({"eli", "I"}), ({"arc", "I"}), ({"ut", "T"}), ({"uta", "M"}), ({"utc", "T"}), ({"tidc", "D"}), ({"exp", "M"}), ({"gguidp", "T"}), ({"tap", "T"}), ({"dsp", "T"}), ({"dsc", "M"}), ({"dsq1", "D"}), ({"dsq2", "D"}), ({"param", "M"})}

    Private Function TipoSQL(Tipo As String, TipoDB As TipoDataBase) As String
        ' "T", and any other unknown code, gives 255-character text; "I" is INTEGER on both
        ' databases.
        Dim Access As Boolean = (TipoDB = TipoDataBase.Access)
        Select Case Tipo
            Case "M" : Return IIf(Access, "MEMO", "NVARCHAR(MAX)")
            Case "I" : Return "INTEGER"
            Case "D" : Return IIf(Access, "DOUBLE", "FLOAT")
            Case "B" : Return IIf(Access, "YESNO", "BIT")
            Case "DT" : Return "DATETIME"
            Case "BIN" : Return IIf(Access, "LONGBINARY", "VARBINARY(MAX)")
            Case Else : Return IIf(Access, "TEXT(255)", "NVARCHAR(255)")
        End Select
    End Function

    ''' <summary>Creates a table, or adds the columns it lacks.</summary>
    Friend Function CreaTabellaBase(Sistema As CSistema, NomeTabella As String, Colonne As IEnumerable(Of String()), ByRef errore As CPocketSell.CErrore) As Boolean
        ' A missing table is created in one statement with the first occurrence of each column
        ' name; an existing table gets each missing column by its own ALTER. The types of existing
        ' columns are never changed.
        If Not EsisteTabella(NomeTabella, Sistema) Then
            Dim Elenco As New List(Of String)
            Dim Fatte As New List(Of String)
            For Each C As String() In Colonne
                If Fatte.Contains(C(0)) Then Continue For
                Fatte.Add(C(0))
                Elenco.Add("[" & C(0) & "] " & TipoSQL(C(1), Sistema.TipoDB))
            Next
            Return Sistema.EseguiSQL("CREATE TABLE " & NomeTabella & " (" & Join(Elenco.ToArray, ", ") & ")", errore, "EDB23", True)
        End If
        For Each C As String() In Colonne
            If Not EsisteCampo(NomeTabella, C(0), Sistema) Then
                ' The first failing ALTER stops the loop with EDB24; columns added before it
                ' remain.
                If Not Sistema.EseguiSQL("ALTER TABLE " & NomeTabella & " ADD [" & C(0) & "] " & TipoSQL(C(1), Sistema.TipoDB), errore, "EDB24", True) Then Return False
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' Makes sure the system's database has the base structure (StrutturaBase), and, for a local
    ''' system, the given user: when so_localusers holds no user yet, the user is created as the
    ''' administrator (MonoUtente: also the system's default user). A cloud system (Cloud) gets its
    ''' users from the server.
    ''' </summary>
    Public Function CreaDataBaseBase(Sistema As CSistema, NomeUtente As String, PassWordUtente As String, MonoUtente As Boolean, ByRef errore As CPocketSell.CErrore, Cloud As Boolean) As Boolean
        errore.Reset()
        Try
            ' A new system (FStart.CreaSistemaLocale) comes with its connection string only.
            If IsNothing(Sistema.CN) Then Sistema.CN = New OleDbConnection
            If Sistema.CN.State = ConnectionState.Closed Then
                ' The connection string's **VOLUME** placeholder is replaced by
                ' NT.VolumeProgramma; a connection already open is used as it is.
                Sistema.CN.ConnectionString = Replace(Sistema.StringaDataBase, "**VOLUME**", MMain.NT.VolumeProgramma)
                Sistema.CN.Open()
            End If
            For Each T As KeyValuePair(Of String, String()()) In StrutturaBase
                Dim Colonne As IEnumerable(Of String()) = T.Value
                ' so_ tables get ColonneRecord ahead of their own columns; lo_ tables get only
                ' their own.
                If T.Key.StartsWith("so_") Then Colonne = ColonneRecord.Concat(T.Value)
                If Not CreaTabellaBase(Sistema, T.Key, Colonne, errore) Then Return False
            Next
            ' The configuration tables (those a package copies, CSincro.EstraiDataBase) stand in so_tables too, so that sync sends their rows (CSincro.Estrai_SynBOX).
            For Each Nome As String In {"so_counters", "so_lists", "so_schemes", "so_schemesmo", "so_prints", "so_scripts", "so_scriptslua", "so_forms", "so_allocators", "so_constant", "so_archives", "so_mails", "so_trees", "so_categories", "so_reports"}
                ' A table already listed, deleted or not, is not added again, so each run adds
                ' only the missing entries.
                If Sistema.Tabella("SELECT gguid FROM so_tables WHERE tablename=?", Nome).Rows.Count > 0 Then Continue For
                Using Cmd As New OleDbCommand("INSERT INTO so_tables (gguid,ind,tid,eli,arc,ut,tablename,tablelabel,tabletype,displayable,editable,eliminable,syncyes,syncsel) VALUES (?,0,?,0,0,?,?,?,0,-1,-1,0,-1,-1)", Sistema.CN)
                    Cmd.Parameters.AddWithValue("@g", GGUIDCORTO())
                    Cmd.Parameters.AddWithValue("@t", MMain.NT.NTID())
                    Cmd.Parameters.AddWithValue("@u", NomeUtente)
                    Cmd.Parameters.AddWithValue("@n", Nome)
                    Cmd.Parameters.AddWithValue("@l", Nome)
                    Cmd.ExecuteNonQuery()
                End Using
            Next
            ' A cloud system, or a call without a user name, skips the user step.
            If Not Cloud AndAlso NomeUtente <> "" Then
                Dim U As DataTable = Sistema.Tabella("SELECT COUNT(*) AS nr FROM so_localusers WHERE eli=0")
                ' Only a user table without active rows gets the first user, created as
                ' administrator with id 1.
                If Not IsNothing(U) AndAlso CInt(U.Rows(0)("nr")) = 0 Then
                    Dim GGUID As String = GGUIDCORTO()
                    ' The initials are the first two letters in capitals: "demo" gives "DE".
                    Dim Param As New JObject From {{"is_user", 1}, {"is_admin", 1}, {"easy", 0}, {"initials", UCase(Left(NomeUtente, 2))}, {"display_name", NomeUtente}}
                    Using Cmd As New OleDbCommand("INSERT INTO so_localusers (gguid,ind,tid,eli,arc,ut,uta,utc,tidc,id,username,usermail,password_hash,optionsadmin,optionsbase,color,categories,usercloud,[param],admin) VALUES (?,1,?,0,0,?,'',?,?,1,?,'',?,1,1,0,?,0,?,1)", Sistema.CN)
                        Dim Tid As Double = MMain.NT.NTID()
                        Cmd.Parameters.AddWithValue("@g", GGUID)
                        Cmd.Parameters.AddWithValue("@tid", Tid)
                        Cmd.Parameters.AddWithValue("@ut", NomeUtente)
                        Cmd.Parameters.AddWithValue("@utc", NomeUtente)
                        Cmd.Parameters.AddWithValue("@tidc", Tid)
                        Cmd.Parameters.AddWithValue("@u", NomeUtente)
                        ' Callers hand on either the typed password (FStart) or an open system's stored hash (NT.Sistema.PassWordUtente).
                        Cmd.Parameters.AddWithValue("@p", If(PassWordUtente.StartsWith("$2"), PassWordUtente, MMain.NT.ConvertiPassWordPHP(PassWordUtente)))
                        Cmd.Parameters.AddWithValue("@c", CDbl(-1))
                        Cmd.Parameters.AddWithValue("@param", Param.ToString(Formatting.None))
                        Cmd.ExecuteNonQuery()
                    End Using
                    If MonoUtente Then Sistema.UtenteDefault = NomeUtente
                End If
            End If
        Catch ex As Exception
            errore.CodiceErrore = "EDB25"
            errore.MessaggioErrore = ex.Message
            Return False
        End Try
        Return True
    End Function

    ''' <summary>Creates so_localusers when the database lacks it.</summary>
    Public Function crea_so_localusers(Sistema As CSistema, ByRef errore As CPocketSell.CErrore) As Boolean
        errore.Reset()
        ' The same column list CreaDataBaseBase uses, so either path gives so_localusers the same
        ' shape.
        Return CreaTabellaBase(Sistema, "so_localusers", ColonneRecord.Concat(StrutturaBase("so_localusers")), errore)
    End Function

    ''' <summary>The first user category of a new system (so_categories), when it has none.</summary>
    Public Function CreaCategorie(Sistema As CSistema, ByRef errore As CPocketSell.CErrore) As Boolean
        errore.Reset()
        Try
            Dim T As DataTable = Sistema.Tabella("SELECT COUNT(*) AS nr FROM so_categories")
            If IsNothing(T) Then Throw New Exception("so_categories")
            ' Any row, deleted ones included, means the categories exist and nothing is added.
            If CInt(T.Rows(0)("nr")) > 0 Then Return True
            ' Admin at 0 (mask 1); then the unnamed rows the User categories panel names, 9 to 30 (the highest bit a mask keeps as an Integer).
            For Each Indice As Integer In {0}.Concat(Enumerable.Range(9, 22))
                Using Cmd As New OleDbCommand("INSERT INTO so_categories (gguid,ind,tid,eli,arc,ut,categoryname,bitwiseindex) VALUES (?,?,?,0,0,?,?,?)", Sistema.CN)
                    Cmd.Parameters.AddWithValue("@g", GGUIDCORTO())
                    ' ind and bitwiseindex both take the index, so the loop writes 23 rows in all.
                    Cmd.Parameters.AddWithValue("@i", Indice)
                    Cmd.Parameters.AddWithValue("@t", MMain.NT.NTID())
                    Cmd.Parameters.AddWithValue("@u", Sistema.NomeUtente)
                    Cmd.Parameters.AddWithValue("@n", If(Indice = 0, MMain.NT.TR("ADMINB"), ""))
                    Cmd.Parameters.AddWithValue("@b", Indice)
                    Cmd.ExecuteNonQuery()
                End Using
            Next
            ' The cached list is emptied so that the next use of categories reloads them with the
            ' new rows.
            Sistema.CategorieUtenti.Clear()
        Catch ex As Exception
            errore.CodiceErrore = "EDB26"
            errore.MessaggioErrore = ex.Message
            Return False
        End Try
        Return True
    End Function

#End Region

#Region "Larger jobs"

    ''' <summary>
    ''' Adds a column for a field to a grid view: caption, width, colours, editability, and an editor
    ''' that fits the field type. The column's Tag is the field.
    ''' </summary>
    Public Function AggiungiColonnaGriglia(Sistema As CSistema, VistaGriglia As DevExpress.XtraGrid.Views.Grid.GridView, Tabella As CTabella, Campo As CCampo, Editabile As Boolean, ByRef errore As CPocketSell.CErrore, Optional Nascosta As Boolean = False) As DevExpress.XtraGrid.Columns.GridColumn
        errore.Reset()
        Try
            Dim Col As New DevExpress.XtraGrid.Columns.GridColumn
            ' FieldName is the field's own column unless the File, Immagine or Firma branches
            ' redirect it below; Name is "col" plus the field name.
            Col.FieldName = Campo.NomeCampo
            Col.Name = "col" & Campo.NomeCampo
            Col.Caption = MMain.NT.TRD(Campo.EtichettaCampo)
            Col.ToolTip = Campo.ToolTip
            ' The field is kept in Tag so code that handles the column can get back to its
            ' metadata.
            Col.Tag = Campo
            Col.Width = Campo.LarghezzaColonna
            ' AllowEdit and ReadOnly are both set from Editabile, so they always agree.
            Col.OptionsColumn.AllowEdit = Editabile
            Col.OptionsColumn.ReadOnly = Not Editabile
            If Campo.ColoreTesto <> Color.Empty Then Col.AppearanceCell.ForeColor = Campo.ColoreTesto
            If Campo.ColoreSfondo <> Color.Empty Then Col.AppearanceCell.BackColor = Campo.ColoreSfondo
            Select Case Campo.TipoCampo
                Case TipoCampo.Check
                    Col.ColumnEdit = New DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit
                Case TipoCampo.Colore
                    Col.ColumnEdit = New DevExpress.XtraEditors.Repository.RepositoryItemColorEdit
                Case TipoCampo.Link, TipoCampo.Email
                    Col.ColumnEdit = New DevExpress.XtraEditors.Repository.RepositoryItemHyperLinkEdit
                Case TipoCampo.NumeroIntero, TipoCampo.NumeroInteroBIG, TipoCampo.NumeroVirgola, TipoCampo.Valuta, TipoCampo.Percentuale
                    Col.ColumnEdit = New DevExpress.XtraEditors.Repository.RepositoryItemSpinEdit
                Case TipoCampo.SottoTabella, TipoCampo.Albero
                    ' A sub-table or tree cell is written by the field's picker, opened by its button.
                    Dim Scelta As New DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit With {.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor}
                    ' The handler captures Tabella and Campo; without a Tabella the button opens
                    ' nothing.
                    If Not IsNothing(Tabella) Then AddHandler Scelta.ButtonPressed, Sub(S, E) Tabella.ApriSceltaCampo(Campo, CType(S, Control))
                    Col.ColumnEdit = Scelta
                Case TipoCampo.CategorieUtenti
                    ' A categories cell drops down the named categories with check boxes; the users panel refills it by its tag.
                    Dim Categorie As New DevExpress.XtraEditors.Repository.RepositoryItemCheckedComboBoxEdit With {.Tag = "##categorieutenti##"}
                    ' The categories are loaded on first need; the items list only the named ones
                    ' CaricaCategorieUtenti keeps.
                    If Sistema.CategorieUtenti.Count = 0 Then CaricaCategorieUtenti(Sistema, New CPocketSell.CErrore)
                    For Each C As DatCategoriaBitWise In Sistema.CategorieUtenti
                        Categorie.Items.Add(C.NomeCategoria)
                    Next
                    ' This repository item is registered with the grid control, unlike the others,
                    ' which are only set on the column.
                    VistaGriglia.GridControl.RepositoryItems.Add(Categorie)
                    Col.ColumnEdit = Categorie
                Case TipoCampo.File
                    ' A file cell shows the file's name, which the table keeps in file_<field>.
                    Col.FieldName = "file_" & Campo.NomeCampo
                Case TipoCampo.Immagine, TipoCampo.Firma
                    ' An image or signature cell shows the thumbnail the table keeps in thumb_<field>.
                    Col.FieldName = "thumb_" & Campo.NomeCampo
            End Select
            VistaGriglia.Columns.Add(Col)
            ' Visible is set after the column is in the view.
            Col.Visible = Not Nascosta
            Return Col
        Catch ex As Exception
            errore.CodiceErrore = "EDB13"
            errore.MessaggioErrore = ex.Message
            Return Nothing
        End Try
    End Function

    ''' <summary>The grid view gets a column for every field of the table the user may see, in field order; Tabella, when given, opens the link cells' pickers.</summary>
    Public Function GeneraGrigliaDati(Sistema As CSistema, NomeTabella As String, VistaGriglia As DevExpress.XtraGrid.Views.Grid.GridView, Editabile As Boolean, ByRef errore As CPocketSell.CErrore, Optional Tabella As CTabella = Nothing) As Boolean
        errore.Reset()
        Dim TDB As CTabellaDB = CreaCTabellaDB(Sistema, NomeTabella)
        If IsNothing(TDB) Then
            errore.CodiceErrore = "EDB14"
            errore.MessaggioErrore = MMain.NT.TR("NOTABLE") & " " & NomeTabella
            Return False
        End If
        ' Existing columns are removed first, so a second call rebuilds the view instead of adding
        ' to it.
        VistaGriglia.Columns.Clear()
        For Each K As String In TDB.ListaCampi
            Dim C As CCampo = TDB.Campi(K)
            ' Fields the user may not see get no column at all, not a hidden one.
            If Not MMain.NT.NPER(C.Visualizzabile, Sistema) Then Continue For
            Select Case C.TipoCampo
                Case TipoCampo.Separatore, TipoCampo.Pulsante, TipoCampo.Html, TipoCampo.TabellaAggiuntiva
                    Continue For
            End Select
            ' A cell is editable only when the caller allows editing and NT.NPER grants the
            ' field's edit mask. The loop stops at the first failing column, leaving the columns
            ' already added.
            If IsNothing(AggiungiColonnaGriglia(Sistema, VistaGriglia, Tabella, C, Editabile And MMain.NT.NPER(C.Editabile, Sistema), errore)) Then Return False
        Next
        Return True
    End Function

    ''' <summary>
    ''' Writes a field to so_fields (label, type, permissions, param with style, panel and labels);
    ''' a field not yet in so_fields also gets its column in the table.
    ''' </summary>
    Public Function SalvaCampo(Campo As CCampo, Sistema As CSistema, ByRef errore As CPocketSell.CErrore, Nuovo As Boolean, Sincronizza As Boolean, Ricarica As Boolean) As Boolean
        errore.Reset()
        Try
            ' Copies are taken so the field's own dictionaries are not changed; a Nothing
            ' dictionary becomes an empty one.
            Dim P As New Dictionary(Of String, Object)(If(Campo.Parametri, New Dictionary(Of String, Object)))
            Dim Stile As New Dictionary(Of String, Object)(If(Campo.Stile, New Dictionary(Of String, Object)))
            ' L is always written; H only when a height is set, so 0 keeps the section's default.
            Stile("L") = CInt(Campo.Larghezza)
            If Campo.Altezza > 0 Then Stile("H") = Campo.Altezza
            P("STYLE") = Stile
            P("PAN") = Campo.Pannello
            P("INDPA") = Campo.IndicePannello
            P("TOOLTIP") = Campo.ToolTip
            P("LAB2") = Campo.EtichettaCampo2
            P("REQ") = MMain.NT.CONVBO(Campo.Obbligatorio)
            Dim Param As String = JsonConvert.SerializeObject(P)
            ' The row is found by table and field name, not by the field's GGUID.
            Dim T As DataTable = Sistema.Tabella("SELECT gguid FROM so_fields WHERE tablename=? AND fieldname=?", Campo.NomeTabella, Campo.NomeCampo)
            If IsNothing(T) Then Throw New Exception("so_fields")
            If T.Rows.Count > 0 Then
                Using Cmd As New OleDbCommand("UPDATE so_fields SET fieldlabel=?, fieldtype=?, displayable=?, editable=?, eliminable=?, [param]=?, tid=?, ut=? WHERE tablename=? AND fieldname=?", Sistema.CN)
                    Cmd.Parameters.AddWithValue("@l", Campo.EtichettaCampo)
                    Cmd.Parameters.AddWithValue("@t", CInt(Campo.TipoCampo))
                    Cmd.Parameters.AddWithValue("@d", Campo.Visualizzabile)
                    Cmd.Parameters.AddWithValue("@e", Campo.Editabile)
                    Cmd.Parameters.AddWithValue("@x", Campo.Eliminabile)
                    Cmd.Parameters.AddWithValue("@p", Param)
                    Cmd.Parameters.AddWithValue("@tid", MMain.NT.NTID())
                    Cmd.Parameters.AddWithValue("@u", Sistema.NomeUtente)
                    Cmd.Parameters.AddWithValue("@tn", Campo.NomeTabella)
                    Cmd.Parameters.AddWithValue("@fn", Campo.NomeCampo)
                    Cmd.ExecuteNonQuery()
                End Using
            Else
                ' A field not yet in so_fields first gets its columns, only the missing ones; a
                ' failing ALTER stops before the so_fields row is written.
                For Each Colonna As String() In ColonneCampo(Campo, Sistema.TipoDB)
                    If Not EsisteCampo(Campo.NomeTabella, Colonna(0), Sistema) Then
                        If Not Sistema.EseguiSQL("ALTER TABLE " & Campo.NomeTabella & " ADD [" & Colonna(0) & "] " & Colonna(1), errore, "EDB19", True) Then Return False
                    End If
                Next
                If Campo.GGUID = "" Then Campo.GGUID = GGUIDCORTO()
                Using Cmd As New OleDbCommand("INSERT INTO so_fields (gguid,tablename,fieldname,fieldlabel,fieldtype,displayable,editable,eliminable,[param],ind,eli,arc,tid,ut) VALUES (?,?,?,?,?,?,?,?,?,?,0,0,?,?)", Sistema.CN)
                    Cmd.Parameters.AddWithValue("@g", Campo.GGUID)
                    Cmd.Parameters.AddWithValue("@tn", Campo.NomeTabella)
                    Cmd.Parameters.AddWithValue("@fn", Campo.NomeCampo)
                    Cmd.Parameters.AddWithValue("@l", Campo.EtichettaCampo)
                    Cmd.Parameters.AddWithValue("@t", CInt(Campo.TipoCampo))
                    Cmd.Parameters.AddWithValue("@d", Campo.Visualizzabile)
                    Cmd.Parameters.AddWithValue("@e", Campo.Editabile)
                    Cmd.Parameters.AddWithValue("@x", Campo.Eliminabile)
                    Cmd.Parameters.AddWithValue("@p", Param)
                    Cmd.Parameters.AddWithValue("@i", RecuperaIND("so_fields", Sistema))
                    Cmd.Parameters.AddWithValue("@tid", MMain.NT.NTID())
                    Cmd.Parameters.AddWithValue("@u", Sistema.NomeUtente)
                    Cmd.ExecuteNonQuery()
                End Using
            End If
            ' The table's cache entry is dropped so the next CreaCTabellaDB reads the new
            ' definition; Ricarica rebuilds it at once.
            ElencoTabelleDB.Remove(LCase(Sistema.NomeSistema & "|" & Campo.NomeTabella))
            ' The sync entry names the field as "*table|field" instead of a gguid.
            If Sincronizza Then SalvainSyncBOX(Sistema, "so_fields", "*" & Campo.NomeTabella & "|" & Campo.NomeCampo, 0)
            If Ricarica Then CreaCTabellaDB(Sistema, Campo.NomeTabella)
        Catch ex As Exception
            errore.CodiceErrore = "EDB20"
            errore.MessaggioErrore = ex.Message
            Return False
        End Try
        Return True
    End Function

    ''' <summary>The columns (name, SQL type) a field type needs in its table.</summary>
    Friend Function ColonneCampo(Campo As CCampo, TipoDB As TipoDataBase) As List(Of String())
        Dim Access As Boolean = (TipoDB = TipoDataBase.Access)
        Dim Testo As String = IIf(Access, "TEXT(255)", "NVARCHAR(255)")
        Dim Memo As String = IIf(Access, "MEMO", "NVARCHAR(MAX)")
        Dim Binario As String = IIf(Access, "LONGBINARY", "VARBINARY(MAX)")
        Dim Lista As New List(Of String())
        Dim N As String = Campo.NomeCampo
        Select Case Campo.TipoCampo
            ' Separators, buttons and extra tables hold no data and get no column, while Html does
            ' get a memo.
            Case TipoCampo.Separatore, TipoCampo.Pulsante, TipoCampo.TabellaAggiuntiva
            Case TipoCampo.Data
                Lista.Add({N, "DATETIME"})
            Case TipoCampo.Check
                Lista.Add({N, IIf(Access, "YESNO", "BIT")})
            Case TipoCampo.NumeroIntero, TipoCampo.Colore
                Lista.Add({N, "INTEGER"})
            ' CategorieUtenti is stored as a floating-point number, the same type as the masks
            ' GeneraBitWiseCategorieUtenti returns.
            Case TipoCampo.NumeroVirgola, TipoCampo.Valuta, TipoCampo.Percentuale, TipoCampo.NumeroInteroBIG, TipoCampo.CategorieUtenti
                Lista.Add({N, IIf(Access, "DOUBLE", "FLOAT")})
            Case TipoCampo.Nota, TipoCampo.Html, TipoCampo.ElencoCheck, TipoCampo.RipartitoreValore
                Lista.Add({N, Memo})
            Case TipoCampo.File
                Lista.Add({N, Memo})
                ' Companion columns follow the field name: a file field "doc" gets doc and
                ' file_doc, an image or signature "photo" gets photo and thumb_photo, the columns
                ' AggiungiColonnaGriglia and SalvaDettaglio use.
                Lista.Add({"file_" & N, Testo})
            Case TipoCampo.PosizioneGeografica
                ' lat_, lng_ and dat_ keep the position the field finds (CPosizioneGeografica).
                Lista.Add({N, Memo})
                Lista.Add({"lat_" & N, IIf(Access, "DOUBLE", "FLOAT")})
                Lista.Add({"lng_" & N, IIf(Access, "DOUBLE", "FLOAT")})
                Lista.Add({"dat_" & N, Memo})
            Case TipoCampo.Immagine, TipoCampo.Firma
                Lista.Add({N, Memo})
                Lista.Add({"thumb_" & N, Binario})
            Case TipoCampo.SottoTabella, TipoCampo.Albero
                Lista.Add({N, Testo})
                ' Sub-table and tree fields keep the shown text in the field and the linked
                ' record's gguid in gguid_<field>, which AggiungiMovimenti reads.
                Lista.Add({"gguid_" & N, Testo})
            Case TipoCampo.StatoDocumento
                ' dat_ keeps the movements applied for the state (CSincro.CalcolaDocumento).
                Lista.Add({N, Testo})
                Lista.Add({"dat_" & N, Memo})
            Case Else
                ' Testo, Email, Telefono, Link, the list types, ContatoreGlobale and ElencoUtenti
                ' take 255-character text. The SQL type names repeat those of TipoSQL, so a change
                ' of type must be made in both.
                Lista.Add({N, Testo})
        End Select
        Return Lista
    End Function

    ''' <summary>
    ''' The condition the lists add after their WHERE for the records the user may see: none for
    ''' administrators; otherwise records assigned to nobody (uta empty or "0") or to the user (uta
    ''' holds the user's id, as the data import writes it).
    ''' </summary>
    Public Function CreaStringaRicercaUta(Sistema As CSistema, ByRef errore As CPocketSell.CErrore) As String
        errore.Reset()
        ' Any of administrator, admin options or NT.SuperU removes the condition.
        If Sistema.Amministratore Or Sistema.OpzioniAdmin Or MMain.NT.SuperU Then Return ""
        ' The text starts with " AND", so it must follow an existing WHERE condition: for id 7 it
        ' is " AND (uta IS NULL OR uta='' OR uta='0' OR uta='7')".
        Return " AND (uta IS NULL OR uta='' OR uta='0' OR uta='" & Sistema.IDUtente.ToString & "')"
    End Function

    ''' <summary>
    ''' The free-version limits (Sistema.LimitiDati: table → most records) against the records each
    ''' table holds: rows {tablename, NR, LIM, CC}, CC 1 = over the limit, 4 = at the limit, 0 = under.
    ''' </summary>
    Public Function EstraiLimitiGratis(Sistema As CSistema, ByRef errore As CPocketSell.CErrore) As DataTable
        errore.Reset()
        Dim T As New DataTable
        T.Columns.Add("tablename", GetType(String))
        T.Columns.Add("NR", GetType(Integer))
        T.Columns.Add("LIM", GetType(Integer))
        T.Columns.Add("CC", GetType(Integer))
        Try
            If IsNothing(Sistema.LimitiDati) Then Return T
            For Each P As JProperty In Sistema.LimitiDati.Properties
                Dim Limite As Integer
                ' Limits that are not whole numbers, and tables that do not exist, are skipped.
                If Not Integer.TryParse(P.Value.ToString, Limite) Then Continue For
                If Not EsisteTabella(P.Name, Sistema) Then Continue For
                ' Only records not in the trash (eli=0) count.
                Dim C As DataTable = Sistema.Tabella("SELECT COUNT(*) AS nr FROM " & P.Name & " WHERE eli=0")
                If IsNothing(C) OrElse C.Rows.Count = 0 Then Continue For
                Dim NR As Integer = CInt(C.Rows(0)("nr"))
                Dim CC As Integer = 0
                ' With a limit of 50: 51 records give CC 1, 50 give 4, 49 give 0.
                If NR > Limite Then CC = 1 Else If NR = Limite Then CC = 4
                T.Rows.Add(P.Name, NR, Limite, CC)
            Next
        Catch ex As Exception
            errore.CodiceErrore = "EDB21"
            errore.MessaggioErrore = ex.Message
            ' An error returns Nothing, not the rows collected so far.
            Return Nothing
        End Try
        Return T
    End Function

    ''' <summary>The instalments {P, G, F} of an allocator (so_allocators.param, by allocatorname).</summary>
    Public Function RecuperaRipartitore(Sistema As CSistema, NomeRipartitore As String, ByRef errore As CPocketSell.CErrore) As JArray
        errore.Reset()
        Try
            Dim T As DataTable = Sistema.Tabella("SELECT [param] FROM so_allocators WHERE allocatorname=? AND eli=0", NomeRipartitore)
            ' No allocator, or a NULL param, gives Nothing with no error code.
            If IsNothing(T) OrElse T.Rows.Count = 0 OrElse IsDBNull(T.Rows(0)("param")) Then Return Nothing
            Dim J As JToken = JToken.Parse(CStr(T.Rows(0)("param")))
            ' param may be the array itself or an object; in the latter case the first
            ' array-valued property is returned.
            If J.Type = JTokenType.Array Then Return J
            For Each P As JProperty In CType(J, JObject).Properties
                If P.Value.Type = JTokenType.Array Then Return P.Value
            Next
            Return Nothing
        Catch ex As Exception
            errore.CodiceErrore = "EDB22"
            errore.MessaggioErrore = ex.Message
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' The movements of a document-state field for its value: the "mov" array of the entry of
    ''' param "state" whose value ("v") is the field's value; empty when none matches.
    ''' </summary>
    Public Function EstraiMovimentazione(Parametri As Dictionary(Of String, Object), Valore As Object) As JArray
        If IsNothing(Parametri) OrElse Not Parametri.ContainsKey("state") OrElse IsNothing(Valore) OrElse IsDBNull(Valore) Then Return New JArray
        ' Each "state" entry must be a JObject. Values are compared as text, so a value 2 matches
        ' "v": 2 as well as "v": "2"; the first match wins.
        For Each Stato As JObject In CType(Parametri("state"), IEnumerable)
            If Stato.ContainsKey("v") AndAlso Stato("v").ToString = CStr(Valore) AndAlso Stato.ContainsKey("mov") AndAlso Stato("mov").Type = JTokenType.Array Then Return Stato("mov")
        Next
        Return New JArray
    End Function

    ''' <summary>A bill-of-materials movement with what MovimentaDistintaBase reads: the movement and its moved record.</summary>
    Private Class DatMovDistintaRecord
        Inherits DatMovDistinta
        Public Property Movimento As JObject
        Public Property GGUID As String = ""
    End Class

    ''' <summary>
    ''' Adds to Movimentazioni (parent quantity changes) and MovimentiDistinta (bill-of-materials
    ''' changes) what one movement {TA, M, MD, CR, CQ, TP, CP, TD} of a document state makes with
    ''' the rows of TA (Tabella): each row moves the record of TP its link field CR points at
    ''' (gguid_CR) on the field CP by M times the row's quantity CQ, and that record's bill of
    ''' materials by MD times it ("0": no move). Inverso undoes the movement.
    ''' </summary>
    Public Function AggiungiMovimenti(Sistema As CSistema, Movimento As JObject, Movimentazioni As List(Of DatMovimentazioni), MovimentiDistinta As List(Of DatMovDistinta), Tabella As DataTable, Inverso As Boolean, Filtro As Object, RigaPadre As DataRow, ByRef errore As CPocketSell.CErrore) As Boolean
        errore.Reset()
        Try
            ' Val reads the leading number of the text: "2" gives 2, "-1" gives -1, "" gives 0, so
            ' an empty factor means no move.
            Dim Fattore As Double = Val(Movimento("M").ToString)
            Dim FattoreDistinta As Double = Val(Movimento("MD").ToString)
            If Inverso Then
                ' Inverso flips both signs, so the same movement applied inverted cancels it.
                Fattore = -Fattore
                FattoreDistinta = -FattoreDistinta
            End If
            Dim CampoRiferimento As String = "gguid_" & Movimento("CR").ToString
            Dim CampoQta As String = Movimento("CQ").ToString
            For Each Riga As DataRow In Tabella.Rows
                Dim GGUID As String = CStr(ControllaNull(Tabella.Columns(CampoRiferimento), Riga(CampoRiferimento)))
                If GGUID = "" Then Continue For
                ' With M "-1" and a row quantity of 3, CP of the linked record changes by -3;
                ' inverted, by +3. Rows without a linked record are skipped.
                Dim Qta As Double = CDbl(ControllaNull(Tabella.Columns(CampoQta), Riga(CampoQta)))
                If Fattore <> 0 Then
                    Movimentazioni.Add(New DatMovimentazioni With {.NomeTabellaPadre = Movimento("TP").ToString, .CampoQtaPadre = Movimento("CP").ToString, .GGUID = GGUID, .ValoreQta = Fattore * Qta})
                End If
                If FattoreDistinta <> 0 Then
                    ' The movement object and the moved record's gguid go with the entry, so
                    ' MovimentaDistintaBase can find the components.
                    MovimentiDistinta.Add(New DatMovDistintaRecord With {.Movimento = Movimento, .GGUID = GGUID, .ValoreQta = FattoreDistinta * Qta})
                End If
            Next
        Catch ex As Exception
            errore.CodiceErrore = "EDB27"
            errore.MessaggioErrore = ex.Message
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Moves the components of a bill of materials by Movimento.ValoreQta: the rows of the
    ''' movement's table TD whose gguidp is the moved record, each pointing at a component of TP
    ''' through CR and holding its quantity for one in CQ; the component's CP moves by ValoreQta
    ''' times that quantity.
    ''' </summary>
    Public Function MovimentaDistintaBase(Sistema As CSistema, Movimento As DatMovDistinta, ByRef errore As CPocketSell.CErrore) As Boolean
        errore.Reset()
        Try
            ' The cast requires an entry AggiungiMovimenti built; any other DatMovDistinta ends in
            ' EDB28.
            Dim Record As DatMovDistintaRecord = DirectCast(Movimento, DatMovDistintaRecord)
            Dim Mov As JObject = Record.Movimento
            Dim CampoRiferimento As String = "gguid_" & Mov("CR").ToString
            Dim CampoQta As String = Mov("CQ").ToString
            Dim CampoQtaComponente As String = Mov("CP").ToString
            ' Only component rows not in the trash and linked to the moved record by gguidp are
            ' read from TD.
            Dim Componenti As DataTable = Sistema.Tabella("SELECT * FROM " & Mov("TD").ToString & " WHERE gguidp=? AND eli=0", Record.GGUID)
            If IsNothing(Componenti) Then Throw New Exception(Mov("TD").ToString)
            For Each Riga As DataRow In Componenti.Rows
                Dim GGUID As String = CStr(ControllaNull(Componenti.Columns(CampoRiferimento), Riga(CampoRiferimento)))
                If GGUID = "" Then Continue For
                ' Each component is changed in place, CP = CP + ?, by its own UPDATE: ValoreQta -3
                ' and a component quantity of 2 lower CP by 6. Updates already run are not undone
                ' if a later one fails.
                Using Cmd As New OleDbCommand("UPDATE " & Mov("TP").ToString & " SET tid=?, ut=?, [" & CampoQtaComponente & "]=[" & CampoQtaComponente & "]+? WHERE gguid=?", Sistema.CN)
                    Cmd.Parameters.AddWithValue("@t", MMain.NT.NTID())
                    Cmd.Parameters.AddWithValue("@u", Sistema.NomeUtente)
                    Cmd.Parameters.AddWithValue("@q", Movimento.ValoreQta * CDbl(ControllaNull(Componenti.Columns(CampoQta), Riga(CampoQta))))
                    Cmd.Parameters.AddWithValue("@g", GGUID)
                    Cmd.ExecuteNonQuery()
                End Using
            Next
        Catch ex As Exception
            errore.CodiceErrore = "EDB28"
            errore.MessaggioErrore = ex.Message
            Return False
        End Try
        Return True
    End Function

#End Region

End Class
