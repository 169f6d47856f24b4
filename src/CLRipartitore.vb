' Builds split rows from one detail record: it reads a date, an amount, a confirmation flag and a
' distribution code, then fetches that code's distribution table. For each nonzero percentage
' share it writes one grid row with a shifted date, the share of the amount and copied linked
' fields. Struttura must be set before Dettaglio, because Struttura fills the field names that the
' Dettaglio setter and every calculation read. ValoreCambiato rebuilds the grid from the detail's
' controls, while CalcolaRigaDettaglio builds rows from a plain DataRow. BloccaRicalcolo stops the
' grid's confirmation write-back from triggering another recalculation.
Imports DevExpress.XtraGrid.Views.Base
Imports Newtonsoft.Json.Linq

Partial Friend Class CLRipartitore

    ''' <summary>
    ''' Source row for CalcolaRigaDettaglio, and the fallback source in CreaAbbinamenti when
    ''' Dettaglio is Nothing.
    ''' </summary>
    Public RigaDettaglio As DataRow = Nothing
    Private _Dettaglio As IDettaglio = Nothing
    Public Property Dettaglio() As IDettaglio
        Get
            Return _Dettaglio
        End Get
        Set(ByVal Value As IDettaglio)
            _Dettaglio = Value
            ' The label lists a translated heading and the captions of the date, distribution and
            ' value fields, so CampoData, CampoRipartitore and CampoValore must already hold names
            ' from Struttura.
            Label1.Text = MMain.NT.TR("FORCALCRIP") & vbNewLine & vbNewLine &
                            MMain.NT.TRD(_Dettaglio.ElencoCampi(CampoData).EtichettaCampo) & vbNewLine &
                            _Dettaglio.ElencoCampi(CampoRipartitore).EtichettaCampo & vbNewLine &
                            _Dettaglio.ElencoCampi(CampoValore).EtichettaCampo
        End Set
    End Property

    Sub New()
        ' Chiamata richiesta da Progettazione Windows Form.
        InitializeComponent()
        ' Aggiungere le eventuali istruzioni di inizializzazione dopo la chiamata InitializeComponent().

        BackColor = MMain.NT.ColoreSfondoFinestre

        ' Row add, delete and move buttons are hidden because rows only come from the split
        ' calculation.
        CTabella1.VisualizzaBottone(CTabella.TipoBottone.Aggiungi) = False
        CTabella1.VisualizzaBottone(CTabella.TipoBottone.Elimina) = False
        CTabella1.VisualizzaBottone(CTabella.TipoBottone.Su) = False
        CTabella1.VisualizzaBottone(CTabella.TipoBottone.Giu) = False
        CTabella1.Sfondo = MMain.NT.ColoreSfondoFinestre
        ' The grid stays hidden and the label fills the space until ValoreCambiato finds every
        ' source field filled.
        CTabella1.Visible = False
        CTabella1.Dock = DockStyle.Fill

        Label1.Dock = DockStyle.Fill
    End Sub

    ''' <summary>
    ''' Names of detail fields the split depends on: the four source fields plus each link's FROM
    ''' expression after NPAR. Entries are appended and never cleared, so setting Struttura twice
    ''' duplicates them.
    ''' </summary>
    Public ListaCampi As New List(Of String)
    Private _Struttura As JObject
    Property Struttura() As JObject
        Get
            Return _Struttura
        End Get
        Set(ByVal Value As JObject)
            _Struttura = Value
            ' DAT keys: TAA is the grid table, CDP/CVP/PAP/CRIP are the source fields in the
            ' detail, and CDA/CVA/PAA are the matching target columns in the grid.
            Dim ds As JObject = _Struttura("DAT")
            CTabella1.NomeTabella = ds("TAA").ToString
            CampoData = MMain.NT.NPAR(ds("CDP").ToString)
            CampoValore = MMain.NT.NPAR(ds("CVP").ToString)
            CampoConferma = MMain.NT.NPAR(ds("PAP").ToString)
            CampoRipartitore = MMain.NT.NPAR(ds("CRIP").ToString)

            ListaCampi.Add(CampoData)
            ListaCampi.Add(CampoValore)
            ListaCampi.Add(CampoConferma)
            ListaCampi.Add(CampoRipartitore)

            CData = MMain.NT.NPAR(ds("CDA").ToString)
            CValore = MMain.NT.NPAR(ds("CVA").ToString)
            CConferma = MMain.NT.NPAR(ds("PAA").ToString)

            ' A nonzero RIB becomes True, which negates every computed amount.
            Ribalta = ds("RIB").ToObject(Of Integer)

            ' Each ABBI entry pairs a FROM expression with a TO grid column. The expression is
            ' evaluated once and copied into every generated row.
            Abbinamenti = ds("ABBI")
            For Each o As JObject In Abbinamenti
                ListaCampi.Add(MMain.NT.NPAR(o("FROM").ToString))
            Next

            ' ABBIV is optional; when it is absent, AbbinamentiValori stays an empty array and no
            ' value links are applied.
            If ds.TryGetValue("ABBIV", Nothing) Then
                AbbinamentiValori = ds("ABBIV")
            End If
        End Set
    End Property
    Private Ribalta As Boolean = False
    Private CData As String = ""
    Private CValore As String = ""
    Private CConferma As String = ""
    Public CampoData As String = ""
    Private CampoValore As String = ""
    Private CampoConferma As String = ""
    Private CampoRipartitore As String = ""
    Private RigheDaEliminare As New List(Of String)
    Private Abbinamenti As JArray = New JArray
    Private AbbinamentiValori As JArray = New JArray
    Private BloccaRicalcolo As Boolean = False

    ''' <summary>
    ''' Re-applies every configured link to all current grid rows, for example after the detail's
    ''' values change outside ValoreCambiato.
    ''' </summary>
    Public Sub RifaiAbbinamenti()
        For Each o As JObject In Abbinamenti
            ImpostaAbbinamenti(o("FROM").ToString, o("TO").ToString)
        Next
    End Sub

    ''' <summary>
    ''' Evaluates the FROM expression once, then writes it into the TO column of each row. NN is set
    ''' only on rows whose value was null or different, so unchanged rows stay unflagged. Failures
    ''' go to MMain.Errore with code E321B instead of being thrown.
    ''' </summary>
    Public Sub ImpostaAbbinamenti(ByVal CampoPartenza As String, ByVal CampoArrivo As String)
        Try
            Dim v As String = CreaAbbinamenti(CampoPartenza)

            CampoArrivo = MMain.NT.NPAR(CampoArrivo)
            ' EndDataUpdate sits in Finally, so grid refresh resumes even if a row write throws.
            CTabella1.VistaGriglia.BeginDataUpdate()
            Try

            With CTabella1.TabellaDati
                For Each r As DataRow In .Rows
                    If Not IsDBNull(r(CampoArrivo)) Then
                        If r(CampoArrivo) <> v Then
                            r("NN") = True
                            r(CampoArrivo) = v
                        End If
                    Else
                        r("NN") = True
                        r(CampoArrivo) = v
                    End If
                Next
            End With

            Finally
                CTabella1.VistaGriglia.EndDataUpdate()
            End Try
        Catch ex As Exception
            MMain.Errore.CodiceErrore = "E321B"
            MMain.Errore.MessaggioErrore = ex.Message
        End Try
    End Sub

    ''' <summary>
    ''' Expands an expression by replacing each condition token with a value. A "[Name]" token
    ''' becomes the string form of that field, and a "$..." token becomes a constant or parameter.
    ''' When the expression is a single date field, the raw value is returned instead, so the target
    ''' column receives a date rather than text.
    ''' </summary>
    Private Function CreaAbbinamenti(ByVal Abbinamento As String)
        Dim NCampo As String = Abbinamento
        Dim Condizioni As List(Of String) = MMain.NT.EstraiListaCondizioni(Abbinamento)

        Dim NomeCampo As String = ""
        Dim Tipo As String = ""
        For Each c As String In Condizioni
            Tipo = Mid(c, 1, 1)
            If Tipo = "$" Then
                NomeCampo = Mid(c, 2, Len(c) - 1)
            Else
                ' For "[Name]" this strips both brackets, for example "[DATA]" gives "DATA".
                NomeCampo = Mid(c, 2, Len(c) - 2)
            End If
            If Tipo = "[" Then
                ' Field values come from the live detail when one is set; otherwise they come from
                ' RigaDettaglio's column and item.
                If Not IsNothing(Dettaglio) Then
                    If Dettaglio.ElencoCampi(NomeCampo).TipoCampo = Zenrerex.CDati.TipoCampo.Data And Condizioni.Count = 1 Then
                        Return Dettaglio.ElencoCampi(NomeCampo).Item(False)
                    Else
                        NCampo = Replace(NCampo, c, MMain.DB.ConvertiValoreCampoInStringa(MMain.NT.Sistema, Dettaglio.ElencoCampi(NomeCampo), Dettaglio.ElencoCampi(NomeCampo).Item(False), True))
                    End If
                Else
                    If RigaDettaglio.Table.Columns(NomeCampo).DataType.ToString = "System.DateTime" And Condizioni.Count = 1 Then
                        Return RigaDettaglio.Item(NomeCampo)
                    Else
                        NCampo = Replace(NCampo, c, MMain.DB.ConvertiValoreRigaInStringa(MMain.NT.Sistema, RigaDettaglio.Table.Columns(NomeCampo), RigaDettaglio.Item(NomeCampo), True))
                    End If
                End If
            ElseIf Tipo = "$" Then
                ' A "$" token is looked up whole, first among the database constants and then
                ' through CPARAMETRO.
                If MMain.DB.Costanti.ContainsKey(c) Then
                    NCampo = Replace(NCampo, c, MMain.DB.Costanti(c))
                Else
                    NCampo = Replace(NCampo, c, MMain.NT.CPARAMETRO(c))
                End If
            End If
        Next

        Return NCampo
    End Function

    ''' <summary>
    ''' Builds split rows from RigaDettaglio, after first clearing the grid without recording the
    ''' removed rows. It returns an empty list when the distribution code is empty or no table is
    ''' found, and Nothing on any exception.
    ''' </summary>
    Public Function CalcolaRigaDettaglio() As List(Of DataRow)
        Dim ListaRighe As New List(Of DataRow)
        Try
            CTabella1.TabellaDati.Rows.Clear()

            Dim PrimaNota As String = RigaDettaglio(CampoRipartitore)
            If PrimaNota = "" Then Return ListaRighe
            Dim DataD As Date = RigaDettaglio(CampoData)
            ' Val reads the leading numeric text, so non-numeric content gives 0.
            Dim ValoreD As Double = Val(RigaDettaglio(CampoValore))
            If Ribalta Then ValoreD = -ValoreD
            Dim Confermato As Boolean = RigaDettaglio(CampoConferma)

            Dim tab As JArray = MMain.DB.RecuperaRipartitore(MMain.NT.Sistema, PrimaNota, MMain.Errore)
            If IsNothing(tab) Then Return ListaRighe

            'memorizzo gli abbinamenti
            Dim ListaAbbinamenti As New List(Of Object())
            For Each rab As JObject In Abbinamenti
                ' Link values are computed once before the loop, so every generated row receives
                ' identical link values.
                ListaAbbinamenti.Add(New Object() {MMain.NT.NPAR(rab("TO").ToString), CreaAbbinamenti(rab("FROM").ToString)})
            Next

            Dim ListaAbbinamentiValori As New List(Of Object())
            For Each rab As JObject In AbbinamentiValori
                ' A value link pairs a target column with a detail field whose number is split by
                ' the same percentage as the main amount.
                ListaAbbinamentiValori.Add(New Object() {MMain.NT.NPAR(rab("TO").ToString), MMain.NT.NPAR(rab("FROM").ToString)})
            Next


            Dim i As Integer = 1
            For Each R As JObject In tab
                ' Each distribution entry has P (percent), G (day offset) and F (end-of-month
                ' flag). Shares that work out to zero produce no row. For example, amount 1000 and
                ' P 30 give 300.
                If ValoreD / 100 * R("P").ToObject(Of Double) <> 0 Then
                    Dim RigaN As DataRow = CTabella1.AggiungiRiga(True)
                    RigaN("NN") = True
                    ' ind numbers only the rows kept, so it stays 1, 2, 3 even when zero shares
                    ' are skipped.
                    RigaN("ind") = i
                    Dim NewData As Date = DataD.AddDays(R("G").ToObject(Of Integer))
                    ' With F=1 the date moves to the last day of its month. On day 10, subtracting
                    ' 9 days reaches day 1, adding a month and subtracting a day gives the month's
                    ' final day.
                    If R("F").ToObject(Of Integer) = 1 Then NewData = NewData.Date.AddDays(-(NewData.Day - 1)).AddMonths(1).AddDays(-1)
                    RigaN.Item(CData) = NewData
                    RigaN.Item(CValore) = ValoreD / 100 * R("P").ToObject(Of Double)
                    RigaN.Item(CConferma) = RigaDettaglio(CampoConferma)

                    'ABBINAMENTI
                    For Each ab As Object() In ListaAbbinamenti
                        RigaN.Item(ab(0)) = ab(1)
                    Next
                    'ABBINAMENTI VALORI
                    For Each ab As Object() In ListaAbbinamentiValori
                        ' For example, a source value of 200 with P 25 gives 50, negated when
                        ' Ribalta is set.
                        Dim v As Double = Val(RigaDettaglio.Item(ab(1)))
                        If Ribalta Then v = -v
                        RigaN.Item(ab(0)) = v / 100 * R("P").ToObject(Of Double)
                    Next

                    ListaRighe.Add(RigaN)
                    i = i + 1
                End If
            Next

            Return ListaRighe
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Reacts to a change in one detail field and returns True on success. On an exception it
    ''' stores E321 in errore and returns False.
    ''' </summary>
    Public Function ValoreCambiato(ByVal Campo As CDati.CCampoControllo, ByRef errore As CPocketSell.CErrore) As Boolean
        Try
            Errore.Reset()
            ' While the grid handler is writing the confirmation back to the detail, this returns
            ' at once so the change does not loop back into the rows.
            If BloccaRicalcolo Then Return True

            Dim DoRicalc As Boolean = False
            If CampoData = Campo.NomeCampo Then
                DoRicalc = True
            ElseIf CampoValore = Campo.NomeCampo Then
                DoRicalc = True
            ElseIf CampoConferma = Campo.NomeCampo Then
                'TOLGO LA SPUNTA DI CONFERMA ANCHE A TUTTE RIPETENDO IL VALORE
                CTabella1.VistaGriglia.BeginDataUpdate()
                ' A confirmation change is copied to every row without recomputing, flagging NN
                ' only on rows that differ.
                With CTabella1.TabellaDati
                    For Each REL As DataRow In .Rows
                        If REL.Item(CConferma) <> Campo.Item(False) Then
                            REL.Item(CConferma) = Campo.Item(False)
                            REL("NN") = True
                        End If
                    Next
                End With
                CTabella1.VistaGriglia.EndDataUpdate()
                DoRicalc = False
            ElseIf CampoRipartitore = Campo.NomeCampo Then
                DoRicalc = True
            End If

            'Ricalcolo tutto!
            If Not DoRicalc Then
                ' For fields other than the four source fields, links are matched with InStr
                ' against "[" & field name & "]" and re-applied. The method then returns without
                ' rebuilding rows.
                For Each o As JObject In Abbinamenti
                    If InStr("[" & Campo.NomeCampo & "]", o("FROM").ToString) > 0 Then
                        ImpostaAbbinamenti(o("FROM").ToString, o("TO").ToString)
                    End If
                Next
                Return True
            End If

            ' A rebuild needs the date, value, confirmation and distribution fields all filled;
            ' otherwise the label replaces the grid.
            Dim Tutto As Boolean = True
            If IsDBNull(_Dettaglio.ElencoCampi(CampoData).Item(False)) Then Tutto = False
            If IsNothing(_Dettaglio.ElencoCampi(CampoData).Item(False)) Then Tutto = False
            If IsDBNull(_Dettaglio.ElencoCampi(CampoValore).Item(False)) Then Tutto = False
            If IsNothing(_Dettaglio.ElencoCampi(CampoValore).Item(False)) Then Tutto = False
            If IsDBNull(_Dettaglio.ElencoCampi(CampoConferma).Item(False)) Then Tutto = False
            If IsDBNull(_Dettaglio.ElencoCampi(CampoRipartitore).Item(False)) Then Tutto = False
            If IsNothing(_Dettaglio.ElencoCampi(CampoConferma).Item(False)) Then Tutto = False

            If Tutto Then
                CTabella1.Visible = True
                Label1.Visible = False

                Dim DataD As Date = _Dettaglio.ElencoCampi(CampoData).Item(False)
                Dim ValoreD As Double = Val(_Dettaglio.ElencoCampi(CampoValore).Item(False))
                Dim Confermato As Boolean = _Dettaglio.ElencoCampi(CampoConferma).Item(False)
                Dim PrimaNota As String = _Dettaglio.ElencoCampi(CampoRipartitore).Item(False)

                Dim t As DataTable = CTabella1.TabellaDati

                ' Tutto is True inside this branch, so every existing row is copied into
                ' RigheEliminate and the table is cleared.
                If PrimaNota = "" Or Tutto Then
                    'LI AGGIUNGO COSI VENGONO TOLTE ANCHE LE RIGHE IN MOD O NN TRUE
                    CTabella1.VistaGriglia.BeginDataUpdate()
                    For Each r As DataRow In t.Rows
                        ' A copy is stored because the cleared rows no longer belong to the table,
                        ' while the copy keeps their values for the deletion list.
                        Dim rr As DataRow = t.NewRow()
                        rr.ItemArray = r.ItemArray
                        CTabella1.RigheEliminate.Add(rr)
                    Next
                    t.Rows.Clear()
                    CTabella1.VistaGriglia.EndDataUpdate()
                End If

                If Ribalta Then ValoreD = -ValoreD

                ' Lookup failures are reported through errore. If no table comes back, the grid
                ' stays empty after the clear above.
                Dim tab As JArray = MMain.DB.RecuperaRipartitore(MMain.NT.Sistema, PrimaNota, errore)
                If Not IsNothing(tab) Then
                    CTabella1.VistaGriglia.BeginDataUpdate()
                    Dim ListaRighe As New List(Of DataRow)
                    For Each r As DataRow In t.Rows
                        If r.RowState <> DataRowState.Deleted Then
                            ListaRighe.Add(r)
                        End If
                    Next


                    Dim RigheUtilizzate As Integer = 0
                    Dim NewData As Date


                    'memorizzo gli abbinamenti
                    Dim ListaAbbinamenti As New List(Of Object())
                    For Each rab As JObject In Abbinamenti
                        ListaAbbinamenti.Add(New Object() {MMain.NT.NPAR(rab("TO").ToString), CreaAbbinamenti(rab("FROM").ToString)})
                    Next

                    Dim ListaAbbinamentiValori As New List(Of Object())
                    For Each rab As JObject In AbbinamentiValori
                        ListaAbbinamentiValori.Add(New Object() {MMain.NT.NPAR(rab("TO").ToString), MMain.NT.NPAR(rab("FROM").ToString)})
                    Next

                    For Each R As JObject In tab
                        If ValoreD / 100 * R("P").ToObject(Of Double) <> 0 Then
                            Dim RigaN As DataRow
                            ' Reuses a collected row by position when one is left, otherwise
                            ' appends a new row.
                            If RigheUtilizzate + 1 > ListaRighe.Count Then
                                RigaN = CTabella1.AggiungiRiga(True)
                            Else
                                RigaN = ListaRighe(RigheUtilizzate)
                            End If
                            RigaN("NN") = True

                            NewData = DataD.AddDays(R("G").ToObject(Of Integer))
                            If R("F").ToObject(Of Integer) = 1 Then NewData = NewData.Date.AddDays(-(NewData.Day - 1)).AddMonths(1).AddDays(-1)

                            RigaN.Item(CData) = NewData
                            RigaN.Item(CValore) = ValoreD / 100 * R("P").ToObject(Of Double)
                            RigaN.Item(CConferma) = _Dettaglio.ElencoCampi(CampoConferma).Item(False)

                            'ABBINAMENTI
                            For Each ab As Object() In ListaAbbinamenti
                                RigaN.Item(ab(0)) = ab(1)
                            Next
                            'ABBINAMENTI VALORI
                            For Each ab As Object() In ListaAbbinamentiValori
                                ' Value-link sources are read from the live detail fields, unlike
                                ' CalcolaRigaDettaglio, which reads RigaDettaglio.
                                Dim v As Double = Val(_Dettaglio.ElencoCampi(ab(1)).Item(False))
                                If Ribalta Then v = -v
                                RigaN.Item(ab(0)) = v / 100 * R("P").ToObject(Of Double)
                            Next

                            RigheUtilizzate = RigheUtilizzate + 1
                        End If
                    Next

                    ' Collected rows beyond those used are removed. Only rows whose gguid is
                    ' longer than 6 characters are first recorded, as copies, in RigheEliminate.
                    For i As Integer = RigheUtilizzate To ListaRighe.Count - 1
                        If ListaRighe(i).Item("gguid") <> "" And Len(ListaRighe(i).Item("gguid")) > 6 Then
                            Dim rr As DataRow = t.NewRow()
                            rr.ItemArray = ListaRighe(i).ItemArray
                            CTabella1.RigheEliminate.Add(rr)
                        End If

                        t.Rows.Remove(ListaRighe(i))
                    Next
                    ListaRighe.Clear()
                    CTabella1.VistaGriglia.EndDataUpdate()
                End If
            Else
                CTabella1.Visible = False
                Label1.Visible = True
            End If
        Catch ex As Exception
            Errore.CodiceErrore = "E321"
            Errore.MessaggioErrore = ex.Message

            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Any grid edit marks the detail modified. An edit to the confirmation column sets the
    ''' detail's confirmation to 0 if any row holds 0, else to 1.
    ''' </summary>
    Private Sub CTabella1_CambioValoriTabella(Tabella As CTabella, Campo As CDati.CCampoControllo, Riga As DataRow, CalcolaEspressioni As Boolean) Handles CTabella1.CambioValoriTabella
        Dettaglio.MODATT = True
        If Campo.NomeCampo = CConferma Then
            'DEVO FARE SI CHE SE ALMENO UNO SIA A FALSE GLI ALTRI DIVENTINO FALSE
            'PER AGGIORNARE ANCHE IN CTABELLA
            Dim ok As Integer = 1
            For Each r As DataRow In Tabella.TabellaDati.Rows
                If r.Item(CConferma) = 0 Then
                    ok = 0
                End If
            Next

            'Impost asul dettaglio
            BloccaRicalcolo = True
            ' BloccaRicalcolo is set just before this write, so the ValoreCambiato it may trigger
            ' does not push the value back into every row. The value is also written to the bound
            ' control when one exists.
            Dettaglio.ElencoCampi(CampoConferma).Item(False) = ok
            If Not IsNothing(Dettaglio.ElencoCampi(CampoConferma).Controllo) Then
                Dettaglio.ElencoCampi(CampoConferma).Controllo(False) = ok
            End If
            ' The flag is cleared again so later detail edits recalculate normally.
            BloccaRicalcolo = False
        End If
    End Sub
End Class
