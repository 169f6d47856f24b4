Imports MoonSharp.Interpreter

''' <summary>
''' The Lua host (MMain.LUA, MoonSharp): builds scripts with the program's objects as globals and
''' runs them.
''' </summary>
Friend Class CLUA
    Implements IDisposable

    ''' <summary>A Lua script of a table or of the program (so_scriptslua row).</summary>
    Friend Class CScriptLUA
        Public Property GGUID As String = ""
        Public Property NomeTabella As String = ""
        Public Property NomeScript As String = ""
        Public Property TipoScript As CPocketSell.TipoScript = CPocketSell.TipoScript.Nessuno
        Public Property Abilitati As Object = 0
        Public Property CorpoScript As String = ""
        Public Property Script As Script
    End Class

    ''' <summary>The record card a script sees as "dataview".</summary>
    <MoonSharpUserData>
    Friend Class DataView
        Public Property Dettaglio As IDettaglio
    End Class

    ''' <summary>The field a script sees as "datafield".</summary>
    <MoonSharpUserData>
    Friend Class DataField
        Public Property Campo As CDati.CCampoControllo
    End Class

    ''' <summary>The table row a script sees as "datarow".</summary>
    <MoonSharpUserData>
    Friend Class DataRow
        Public Property Riga As System.Data.DataRow
    End Class

    ''' <summary>The table grid a script sees as "tableview".</summary>
    <MoonSharpUserData>
    Friend Class TableView
        Public Property Tabella As CTabella
    End Class

    ''' <summary>The user a script sees as "datauser".</summary>
    <MoonSharpUserData>
    Friend Class DataUser
        Public _iduser As Double = 0
        Public _username As String = ""
        Public _usercategory As Double = 0
        Public _usereasy As Boolean = False
        Public _userinitials As String = ""
        Public _userdisplayname As String = ""
    End Class

    ''' <summary>The grid row a report row script sees as "viewrow": the cell style and the row's data.</summary>
    <MoonSharpUserData>
    Friend Class ViewRow
        Public Property RigaStile As Object
        Public Property RigaDati As System.Data.DataRow
    End Class

    ''' <summary>The filter grid of a script report ("filtertable").</summary>
    <MoonSharpUserData>
    Friend Class FilterTable
        Public Property Controllo As Object
    End Class

    ''' <summary>The result grid of a script report ("reporttable").</summary>
    <MoonSharpUserData>
    Friend Class ReportTable
        Public Property VistaGriglia As DevExpress.XtraGrid.Views.Grid.GridView
    End Class

    ''' <summary>A document a print script builds ("document"), with the documents appended to it.</summary>
    <MoonSharpUserData>
    Friend Class Document
        Public Property Stampa As Byte()
        Public Property landscape As Boolean = False
        Public Property pagewidth As Single = 595
        Public Property pageheight As Single = 842
        Public Property pagenumber As Integer = 0
        Public Property npagine As Integer = 0
        Public Property calcolato As Boolean = False
        Public Property Stampe As New List(Of Document)

        ''' <summary>
        ''' Fills the page-number fields of the text (names starting with "<", other than "<P>",
        ''' which the caller fills with the total) with the number of the page each stands on,
        ''' counted over the whole text, and removes them keeping that text, so a later call only
        ''' meets the fields of what was appended since.
        ''' </summary>
        Public Sub SistemaPagine(Testo As TXTextControl.TextControl)
            ' One character of the private use area marks the field's place in the text.
            Dim Segno As String = ChrW(&HE000)
            Dim Trovato As Boolean = True
            Do While Trovato
                Trovato = False
                For Each Campo As TXTextControl.TextField In Testo.TextFields
                    If Mid(Campo.Name, 1, 1) <> "<" Or Campo.Name = "<P>" Then Continue For
                    Campo.Text = Segno
                    Dim Posizione As Integer = InStr(Testo.Text, Segno)
                    Dim Pagina As Integer = 0
                    Dim Pagine As TXTextControl.PageCollection.PageEnumerator = Testo.GetPages.GetEnumerator
                    Dim Numero As Integer = 0
                    Do While Pagine.MoveNext()
                        Numero += 1
                        If Posizione >= Pagine.Current.Start And Posizione < Pagine.Current.Start + Pagine.Current.Length Then
                            Pagina = Numero
                            Exit Do
                        End If
                    Loop
                    Campo.Text = Pagina.ToString
                    Testo.TextFields.Remove(Campo, True)
                    Trovato = True
                    Exit For
                Next
            Loop
        End Sub
    End Class

    ''' <summary>The database a script works on ("database"): the open system (NT.Sistema).</summary>
    <MoonSharpUserData>
    Friend Class CGestoreDataBase
        Public Property Sistema As CSistema
            Get
                Return MMain.NT.Sistema
            End Get
            Set(value As CSistema)
                MMain.NT.Sistema = value
            End Set
        End Property
    End Class

    ''' <summary>The error a script reports ("error"): empty or "E000" = none.</summary>
    <MoonSharpUserData>
    Friend Class CGestoreErrore
        Public errorcode As String = ""
        Public errormessage As String = ""
    End Class

    Public Property GestoreDataBase As New CGestoreDataBase
    Public Property GestoreErrore As New CGestoreErrore
    ''' <summary>The console of the Lua editor, where scripts print.</summary>
    Public Property TestoConsole As TextBoxBase

    Public Sub New()
        UserData.RegisterAssembly(GetType(CLUA).Assembly)
        ' The objects the wrappers hold (a card, a grid, the system ...) are reachable as their members name them.
        UserData.RegistrationPolicy = Interop.InteropRegistrationPolicy.Automatic
    End Sub

    ''' <summary>A script with the program's globals and no body yet.</summary>
    Public Function InizializzaScript(GGUID As String) As CScriptLUA
        Dim S As New Script(CoreModules.Preset_SoftSandbox)
        S.Options.DebugPrint = Sub(t As String) ScriviConsole(t)
        S.Globals("dataview") = New DataView
        S.Globals("datafield") = New DataField
        S.Globals("datarow") = New DataRow
        S.Globals("tableview") = New TableView
        S.Globals("datauser") = New DataUser
        S.Globals("database") = GestoreDataBase
        S.Globals("error") = GestoreErrore
        Return New CScriptLUA With {.GGUID = GGUID, .Script = S}
    End Function

    ''' <summary>A script from its body (decrypted when the body is encrypted).</summary>
    Public Function GeneraScript(GGUID As String, CorpoScript As String, Tipo As CPocketSell.TipoScript, ByRef errore As CPocketSell.CErrore) As CScriptLUA
        errore.Reset()
        Try
            Dim S As CScriptLUA = InizializzaScript(GGUID)
            S.CorpoScript = CorpoScript
            S.TipoScript = Tipo
            Return S
        Catch ex As Exception
            errore.CodiceErrore = "eLUA1"
            errore.MessaggioErrore = ex.Message
            Return Nothing
        End Try
    End Function

    ''' <summary>The body as Lua runs it.</summary>
    Public Function PreparaScript(CorpoScript As String) As String
        If IsNothing(CorpoScript) Then Return ""
        Return Replace(CorpoScript, vbCrLf, vbLf)
    End Function

    ''' <summary>Runs a script. A Lua error or an error the script set gives False with errore filled.</summary>
    Public Function Esegui(Script As CScriptLUA, ByRef errore As CPocketSell.CErrore, MostraErrore As Boolean) As Boolean
        errore.Reset()
        If IsNothing(Script) OrElse IsNothing(Script.Script) Then Return True
        GestoreErrore.errorcode = ""
        GestoreErrore.errormessage = ""
        Try
            Script.Script.DoString(PreparaScript(Script.CorpoScript))
        Catch ex As InterpreterException
            errore.CodiceErrore = "eLUA2"
            errore.MessaggioErrore = ex.DecoratedMessage
            If MostraErrore Then ScriviConsole(ex.DecoratedMessage)
            Return False
        Catch ex As Exception
            errore.CodiceErrore = "eLUA2"
            errore.MessaggioErrore = ex.Message
            If MostraErrore Then ScriviConsole(ex.Message)
            Return False
        End Try
        If GestoreErrore.errorcode <> "" And GestoreErrore.errorcode <> "E000" Then
            errore.CodiceErrore = GestoreErrore.errorcode
            errore.MessaggioErrore = GestoreErrore.errormessage
            If MostraErrore Then ScriviConsole(GestoreErrore.errormessage)
            Return False
        End If
        Return True
    End Function

    Private Sub ScriviConsole(Testo As String)
        If IsNothing(TestoConsole) Then Exit Sub
        TestoConsole.Text &= Testo & vbCrLf
        TestoConsole.SelectionStart = TestoConsole.Text.Length
        TestoConsole.ScrollToCaret()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        TestoConsole = Nothing
    End Sub

End Class
