Partial Friend Class CElencoStampe
    ''' <summary>The so_prints rows, in the order of ListaStampe.</summary>
    Private ElencoRighe As New List(Of DataRow)

    Public Sub New()
        InitializeComponent()
        Me.BackColor = MMain.NT.ColoreSfondo
    End Sub

    ''' <summary>
    ''' Loads the print layouts (so_prints) into the list on the left ("table - name"). A double
    ''' click opens a layout in a tab of its own (one tab per open layout); FMain drops those tabs
    ''' when the database closes.
    ''' </summary>
    Friend Function CaricaStampe(ByRef errore As CPocketSell.CErrore) As Boolean
        errore.Reset()
        Try
            Dim T As DataTable = MMain.NT.Sistema.Tabella("SELECT gguid,tablename,printname,param FROM so_prints WHERE eli=0 ORDER BY tablename,printname")
            If IsNothing(T) Then
                errore.CodiceErrore = "E352"
                errore.MessaggioErrore = MMain.NT.TR("ERRORREADDATA")
                Return False
            End If
            ElencoRighe.Clear()
            ListaStampe.Items.Clear()
            For Each R As DataRow In T.Rows
                ElencoRighe.Add(R)
                ListaStampe.Items.Add(CStr(MMain.DB.ControllaNull(T.Columns("tablename"), R("tablename"))) & " - " & MMain.NT.TRD(CStr(MMain.DB.ControllaNull(T.Columns("printname"), R("printname")))))
            Next
        Catch ex As Exception
            errore.CodiceErrore = "E352"
            errore.MessaggioErrore = ex.Message
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Opens the picked layout: its param "body" (the document CStampa.Stampa fills, Base64 in the
    ''' text control's internal Unicode format) in a text control, with a button that stores it back.
    ''' </summary>
    Private Sub ListaStampe_DoubleClick(sender As Object, e As EventArgs) Handles ListaStampe.DoubleClick
        If ListaStampe.SelectedIndex < 0 OrElse ListaStampe.SelectedIndex >= ElencoRighe.Count Then Exit Sub
        Dim R As DataRow = ElencoRighe(ListaStampe.SelectedIndex)
        Dim GGUID As String = CStr(R("gguid"))
        For Each P As DevExpress.XtraTab.XtraTabPage In ContenitoreTAB.TabPages
            If CStr(P.Tag) = GGUID Then
                ContenitoreTAB.SelectedTabPage = P
                Exit Sub
            End If
        Next
        Try
            Dim Testo As New TXTextControl.TextControl With {.Dock = DockStyle.Fill}
            Dim Param As Dictionary(Of String, Object) = MMain.NT.ConvertiInDizionario(MMain.DB.ControllaNull(R.Table.Columns("param"), R("param")))
            If Not IsNothing(Param) AndAlso Param.ContainsKey("body") Then
                Testo.Load(Convert.FromBase64String(CStr(Param("body"))), TXTextControl.BinaryStreamType.InternalUnicodeFormat)
            End If
            Dim Salva As New DevExpress.XtraEditors.SimpleButton With {.Text = MMain.NT.TR("SAVE"), .Dock = DockStyle.Top, .Height = 30}
            AddHandler Salva.Click, Sub() SalvaStampa(GGUID, Testo)
            Dim Pagina As DevExpress.XtraTab.XtraTabPage = ContenitoreTAB.TabPages.Add
            Pagina.Text = CStr(ListaStampe.SelectedItem)
            Pagina.Tag = GGUID
            Pagina.Controls.Add(Testo)
            Pagina.Controls.Add(Salva)
            ContenitoreTAB.SelectedTabPage = Pagina
        Catch ex As Exception
            MMain.FM.VisualizzaErrore(ex.Message)
        End Try
    End Sub

    ''' <summary>Writes the document of an open layout into "body" of its param, keeping the other keys.</summary>
    Private Sub SalvaStampa(GGUID As String, Testo As TXTextControl.TextControl)
        Dim Sistema As CSistema = MMain.NT.Sistema
        Try
            Dim T As DataTable = Sistema.Tabella("SELECT param FROM so_prints WHERE gguid=?", GGUID)
            If IsNothing(T) OrElse T.Rows.Count = 0 Then
                MMain.FM.VisualizzaErrore(MMain.NT.TR("ERRORREADDATA"))
                Exit Sub
            End If
            Dim Param As Dictionary(Of String, Object) = MMain.NT.ConvertiInDizionario(MMain.DB.ControllaNull(T.Columns("param"), T.Rows(0)("param")))
            If IsNothing(Param) Then Param = New Dictionary(Of String, Object)
            Dim Dati() As Byte = Nothing
            Testo.Save(Dati, TXTextControl.BinaryStreamType.InternalUnicodeFormat)
            Param("body") = Convert.ToBase64String(Dati)
            Using Cmd As New OleDb.OleDbCommand("UPDATE so_prints SET tid=?,ut=?,param=? WHERE gguid=?", Sistema.CN)
                Cmd.Parameters.AddWithValue("@tid", MMain.NT.NTID)
                Cmd.Parameters.AddWithValue("@ut", Sistema.NomeUtente)
                Cmd.Parameters.AddWithValue("@param", Newtonsoft.Json.JsonConvert.SerializeObject(Param))
                Cmd.Parameters.AddWithValue("@gguid", GGUID)
                Cmd.ExecuteNonQuery()
            End Using
            If Sistema.Cloud Then MMain.DB.SalvainSyncBOX(Sistema, "so_prints", GGUID, 0)
            MMain.FM.VisualizzaConferma(MMain.NT.TR("SAVECOMPLETE"))
        Catch ex As Exception
            MMain.FM.VisualizzaErrore(ex.Message)
        End Try
    End Sub
End Class
