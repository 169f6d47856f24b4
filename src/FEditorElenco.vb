Partial Friend Class FEditorElenco
    ''' <summary>The list field whose value list (parameter glist, a so_lists row) is edited.</summary>
    Public Campo As CDati.CCampoControllo = Nothing
    ''' <summary>True when OK saved the list.</summary>
    Public ElencoSalvato As Boolean = False

    ''' <summary>The values, one row each: column "v" and any other key the list's values carry.</summary>
    Private ReadOnly Valori As New DataTable
    ''' <summary>The keys whose values were all whole numbers, written back as numbers.</summary>
    Private ReadOnly ChiaviNumeriche As New HashSet(Of String)

    Public Sub New()
        InitializeComponent()
        SimpleButtonOK.Text = MMain.NT.TR("SAVE")
        SimpleButtonAnnulla.Text = MMain.NT.TR("CANCEL")
        ' Esc presses this button, whose handler sets ElencoSalvato to False and closes the
        ' window.
        CancelButton = SimpleButtonAnnulla
    End Sub

    Private ReadOnly Property GGUIDElenco As String
        Get
            ' Campo must be set before the window loads, since this reads Campo.Parametri on every
            ' access.
            Return CStr(Campo.Parametri("glist"))
        End Get
    End Property

    ''' <summary>Loads the values of the field's list into the grid.</summary>
    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        Text = Campo.EtichettaCampo
        ' "v" is added first, so it exists and leads the grid even when the list has no values;
        ' saving drops any row without it.
        Valori.Columns.Add("v", GetType(String))
        Dim Elenco As List(Of Dictionary(Of String, Object)) = MMain.DB.RecuperaElenco(GGUIDElenco, MMain.NT.Sistema, MMain.Errore)
        ' A load error is shown, but loading goes on with whatever Elenco holds.
        If MMain.Errore.CodiceErrore <> "" Then MMain.FM.VisualizzaErrore(MMain.Errore.MessaggioErrore)
        Dim NonNumeriche As New HashSet(Of String)
        For Each Voce As Dictionary(Of String, Object) In Elenco
            For Each k As String In Voce.Keys
                If Not Valori.Columns.Contains(k) Then Valori.Columns.Add(k, GetType(String))
                ' A key counts as numeric only if every value under it is Long or Integer. A
                ' Nothing value fails both tests, so one Nothing or one string under "id" makes
                ' "id" non-numeric.
                If TypeOf Voce(k) Is Long Or TypeOf Voce(k) Is Integer Then ChiaviNumeriche.Add(k) Else NonNumeriche.Add(k)
            Next
        Next
        ChiaviNumeriche.ExceptWith(NonNumeriche)
        For Each Voce As Dictionary(Of String, Object) In Elenco
            Dim r As DataRow = Valori.NewRow
            For Each k As String In Voce.Keys
                ' Nothing values leave the cell DBNull, and every other value becomes text,
                ' because all columns are String.
                If Not IsNothing(Voce(k)) Then r(k) = Voce(k).ToString
            Next
            Valori.Rows.Add(r)
        Next
        Griglia.DataSource = Valori
    End Sub

    ''' <summary>
    ''' Writes the values back into the "values" of the list's param and saves the so_lists row
    ''' (queued for sync on a cloud database), then closes.
    ''' </summary>
    Private Sub SimpleButtonOK_Click(sender As Object, e As EventArgs) Handles SimpleButtonOK.Click
        ' Commits the cell still being typed, so its text is in Valori before the rows are read.
        Griglia.EndEdit()
        Try
            Dim Sistema As CSistema = MMain.NT.Sistema
            Dim Testo As Object
            ' The param text is read fresh from so_lists, so keys other than "values" are kept as
            ' the database holds them.
            Using Cmd As New OleDb.OleDbCommand("SELECT param FROM so_lists WHERE gguid=?", Sistema.CN)
                Cmd.Parameters.AddWithValue("@g", GGUIDElenco)
                Testo = Cmd.ExecuteScalar()
            End Using
            Dim Parametri As New Newtonsoft.Json.Linq.JObject
            ' A null or empty param starts from an empty object.
            If Not IsNothing(Testo) AndAlso Not IsDBNull(Testo) AndAlso CStr(Testo) <> "" Then
                Parametri = Newtonsoft.Json.Linq.JObject.Parse(CStr(Testo))
            End If
            Dim Elenco As New Newtonsoft.Json.Linq.JArray
            For Each r As DataRow In Valori.Rows
                ' Reading a deleted row's values throws, so such rows are skipped.
                If r.RowState = DataRowState.Deleted Then Continue For
                ' Rows with a blank "v" are dropped, so an empty new grid row is never saved.
                If IsDBNull(r("v")) OrElse Trim(CStr(r("v"))) = "" Then Continue For
                Dim Voce As New Newtonsoft.Json.Linq.JObject
                For Each c As DataColumn In Valori.Columns
                    If IsDBNull(r(c)) Then Continue For
                    ' A numeric key's cell that no longer reads as a number is written as a
                    ' string; a fractional entry is rounded by CLng.
                    If ChiaviNumeriche.Contains(c.ColumnName) AndAlso IsNumeric(r(c)) Then
                        Voce.Add(c.ColumnName, CLng(r(c)))
                    Else
                        Voce.Add(c.ColumnName, CStr(r(c)))
                    End If
                Next
                Elenco.Add(Voce)
            Next
            Parametri("values") = Elenco
            Using Cmd As New OleDb.OleDbCommand("UPDATE so_lists SET param=?, tid=?, ut=? WHERE gguid=?", Sistema.CN)
                Cmd.Parameters.AddWithValue("@p", Parametri.ToString(Newtonsoft.Json.Formatting.None))
                Cmd.Parameters.AddWithValue("@tid", MMain.NT.NTID())
                Cmd.Parameters.AddWithValue("@ut", Sistema.NomeUtente)
                Cmd.Parameters.AddWithValue("@g", GGUIDElenco)
                Cmd.ExecuteNonQuery()
            End Using
            ' The sync queue entry is made only after the UPDATE has succeeded.
            If Sistema.Cloud Then MMain.DB.SalvainSyncBOX(Sistema, "so_lists", GGUIDElenco, 0)
        Catch ex As Exception
            ' On any failure the window stays open, and ElencoSalvato keeps its previous value.
            MMain.FM.VisualizzaErrore(ex.Message)
            Exit Sub
        End Try
        ElencoSalvato = True
        Close()
    End Sub

    Private Sub SimpleButtonAnnulla_Click(sender As Object, e As EventArgs) Handles SimpleButtonAnnulla.Click
        ElencoSalvato = False
        Close()
    End Sub
End Class
