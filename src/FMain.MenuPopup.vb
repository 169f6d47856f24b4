Imports DevExpress.XtraTab

''' <summary>
''' The other names of the wait-window switch (VisualizzaAttesa, FMain1.vb), and the handler of the
''' main window's pop-up menus.
''' </summary>
Partial Friend Class FMain

    ''' <summary>
    ''' Write-only alias: assigning True shows the wait window with this title and description, and
    ''' assigning False hides it, both through VisualizzaAttesa.
    ''' </summary>
    WriteOnly Property MessaggioSotto(Titolo As String, Descrizione As String) As Boolean
        Set(value As Boolean)
            Me.VisualizzaAttesa(Titolo, Descrizione) = value
        End Set
    End Property

    ''' <summary>
    ''' The same switch with an empty description.
    ''' </summary>
    Public Sub AggiornaValore(Titolo As String, Visibile As Boolean)
        Me.VisualizzaAttesa(Titolo, "") = Visibile
    End Sub

    ''' <summary>Runs the command in e.Item.Tag(0) of a main-window pop-up item; its data follow in Tag(1)...</summary>
    Friend Sub PremoBottonePOP(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs)
        ' Errore is cleared so that a message left by an earlier command is not shown by this one.
        ' Any unexpected exception, such as a Tag of the wrong shape, is shown by the Catch.
        Errore.Reset()
        Try
            Dim Tag As Object() = e.Item.Tag
            ' e.Item.Tag must be an Object array whose first item is the command name. An unknown
            ' name does nothing.
            Select Case CStr(Tag(0))
                Case "SINCRONIZZA"
                    ' In a single-line If, every statement after Else joined by a colon belongs to
                    ' Else. So the title is refreshed only after a successful sync, and a failure
                    ' shows the message in Errore.
                    If Not SincronizzaMAIN(Errore, NavButton2, TileNavPane1) Then VisualizzaErrore(Errore.MessaggioErrore) Else VisualizzaConferma(NT.TR("SYNCCOMPLETE")) : AggiornaTitoloForm()
                Case "FORZASINC3G", "FORZASINC7G"
                    ' The sync starts again from 3 or 7 days ago, in the stamps' UTC (NT.ORA).
                    Dim Da As Date = NT.ORA.AddDays(IIf(CStr(Tag(0)) = "FORZASINC3G", -3, -7))
                    Dim TidDa As Double = NT.TidToNum(Da)
                    ' The stamp only moves back. If the stored TID is already older than the
                    ' target, it is kept: forcing 3 days when the stamp is 10 days old changes
                    ' nothing.
                    If NT.Sistema.TID > TidDa Then NT.Sistema.TID = TidDa
                    If Not SincronizzaMAIN(Errore, NavButton2, TileNavPane1) Then VisualizzaErrore(Errore.MessaggioErrore) Else VisualizzaConferma(NT.TR("SYNCCOMPLETE")) : AggiornaTitoloForm()
                Case "AUMENTACLOUD"
                    UpgradeCloud()
                Case "SPAZIOCLOUD"
                    Dim Spazio As Dictionary(Of String, Object) = New CSincro().RecuperaSpazioCloud(NT.AccountMCP(NT.AccountAttuale), NT.Sistema, Errore)
                    If IsNothing(Spazio) Then
                        VisualizzaErrore(Errore.MessaggioErrore)
                    Else
                        ' The server's reply is shown one "key: value" per line. The result, code
                        ' and message keys are left out.
                        NT.CBOX(NT.TR("SPACEUTILES") & vbCrLf & Join(Spazio.Where(Function(x) Not {"result", "code", "message"}.Contains(x.Key)).Select(Function(x) x.Key & ": " & CStr(x.Value)).ToArray, vbCrLf), FMessaggio.TipoPulsanti.OK, FMessaggio.TipoIcona.Info, "OK")
                    End If
                Case "SPAZIOGRATIS"
                    ' A free local database: each limited table's records against its limit.
                    Dim Limiti As DataTable = DB.EstraiLimitiGratis(NT.Sistema, Errore)
                    If IsNothing(Limiti) Then
                        VisualizzaErrore(Errore.MessaggioErrore)
                    Else
                        ' One line per limited table, as "tablename: NR / LIM".
                        NT.CBOX(NT.TR("SPACEUTILES") & vbCrLf & Join(Limiti.Rows.Cast(Of DataRow).Select(Function(x) x("tablename") & ": " & x("NR") & " / " & x("LIM")).ToArray, vbCrLf), FMessaggio.TipoPulsanti.OK, FMessaggio.TipoIcona.Info, "OK")
                    End If
                Case "PASSSAABASIC"
                    UpgradeVersione(False)
                Case "PASSAALCLOUD"
                    UpgradeVersione(True)
                Case "ACQUISTAASSISTENZA"
                    VaiAECommerce()
                Case "APRISCHEMA"
                    ' For APRISCHEMA, Tag(1) is the schema array with its name at 0, Tag(2) the
                    ' module, Tag(3) the target tab page and Tag(4) the string given to
                    ' CaricaDettaglioSchema.
                    Dim Schema As Object() = Tag(1)
                    Dim Modulo As CDati.CModulo = Tag(2)
                    Dim Dettaglio As CDettaglio = CaricaDettaglioSchema(Modulo.NomeTabella, CStr(Tag(4)), CStr(Schema(0)), Errore)
                    If IsNothing(Dettaglio) Then
                        VisualizzaErrore(Errore.MessaggioErrore)
                        Exit Sub
                    End If
                    Dettaglio.IconaBianca = Modulo.IconaBianca
                    If Not AggiungiDettaglioSchema(Dettaglio, CType(Tag(3), XtraTabPage), Errore) Then VisualizzaErrore(Errore.MessaggioErrore)
                Case "SCRIPTAZIONEPROGRAMMA"
                    ' For this command, Tag(1) is itself an array, and the script object sits at
                    ' its index 3.
                    Dim S As IScript = CType(Tag(1), Object())(3)
                    If Not S.Execute(Me, NT, DB, Errore) Then VisualizzaErrore(Errore.MessaggioErrore)
                Case "SCRIPTAZIONEPROGRAMMALUA"
                    If Not LUA.Esegui(CType(Tag(1), CLUA.CScriptLUA), Errore, True) Then VisualizzaErrore(Errore.MessaggioErrore)
                Case "TOOLPROGRAMMA"
                    Dim ErroreEsterno As New CZenrerex.CError
                    ' External tools report failures through their own error object, and its
                    ' Message is what is shown.
                    If Not CType(Tag(1), IToolE).ExecuteDetail(New CZenrerex.CDetail, ErroreEsterno) Then VisualizzaErrore(ErroreEsterno.Message)
                Case "GUIDAPRINCIPALE"
                    Process.Start(LinkManuale)
                Case "GUIDADB"
                    If NT.Sistema.LinkGuida <> "" Then Process.Start(NT.Sistema.LinkGuida)
                Case "GUIDA"
                    Process.Start(Uri.EscapeUriString(CStr(Tag(1))))
                Case "YOUTUBE"
                    Process.Start(LinkCanaleYOUTUBE)
                Case "RICHIEDIASSISTENZA"
                    InviaRichiesta()
                Case "CAMBIOUTENTE"
                    ApriDatabase(NT.Sistema.NomeSistema, NT.AccountAttuale, , True)
                Case "ASSISTENZAREMOTA"
                    Process.Start(LinkSupportoOnLine)
                Case "GUIDAAI"
                    Dim F As New FGuidaAI
                    F.Show()
                Case "INFOPROGRAMMA"
                    NT.CBOX(NomeProgramma & " " & Application.ProductVersion, FMessaggio.TipoPulsanti.OK, FMessaggio.TipoIcona.Info, "OK")
                Case "INSTALLAPACCHETTO"
                    ' The translated filter holds a "*n*" placeholder, which is replaced with the
                    ' package extension.
                    Dim D As New OpenFileDialog With {.Filter = Replace(NT.TR("FILETYPE2"), "*n*", EstensionePacchetto), .CheckFileExists = True}
                    If D.ShowDialog() <> DialogResult.OK Then Exit Sub
                    If Not NT.InstallaFilePacchetto(NT.AccountMCP(NT.AccountAttuale), NT.Sistema, D.FileName, Errore) Then VisualizzaErrore(Errore.MessaggioErrore)
                Case "ESPORTASTRUTTURAEDATI"
                    ' The suggested file name is the database label, passed through
                    ' RimpiazzaCaratteriNomeFile, plus the package extension. A failed extraction
                    ' or a failed save shows the message in Errore.
                    Dim D As New SaveFileDialog With {.Filter = Replace(NT.TR("FILETYPE2"), "*n*", EstensionePacchetto), .FileName = NT.RimpiazzaCaratteriNomeFile(NT.Sistema.Etichetta) & "." & EstensionePacchetto}
                    If D.ShowDialog() <> DialogResult.OK Then Exit Sub
                    Dim Pacchetto As Dictionary(Of String, Object) = New CSincro().EstraiDataBase(NT.Sistema, True, Errore)
                    If IsNothing(Pacchetto) OrElse Not NT.SalvaPacchetto(D.FileName, Pacchetto, Errore) Then
                        VisualizzaErrore(Errore.MessaggioErrore)
                    Else
                        VisualizzaConferma(NT.TR("OPERATIONPERFORMED"))
                    End If
                Case "AZIONEWEB"
                    ' Entries from menus built by GestisciLinkNios come back here. Permissions are
                    ' not checked again, because they were checked when the menu was built.
                    GestisciLinkNios(New CBoxWebView.LinkEstratto With {.Json = Tag(1)}, CBool(Tag(2)), False)
                Case "AGGIUNGID"
                    For Each M As CDati.CModulo In Moduli
                        ' The first module that has a database table, is not deleted and has the
                        ' tagged GGUID gets a new detail in the selected tab.
                        If Not IsNothing(M.TabellaDB) And Not M.Eliminato And M.GGUIDModulo = CStr(Tag(1)) Then
                            AggiungiDettaglio(sender, "", M, ContenitoreTAB.SelectedTabPage, Nothing, Errore)
                            Exit For
                        End If
                    Next
                Case "AGGIUNGIDLL"
                    Dim ErroreEsterno As New CZenrerex.CError
                    If Not NT.Sistema.ListaSezioniEsterne(CStr(Tag(1))).Add(ErroreEsterno) Then VisualizzaErrore(ErroreEsterno.Message)
                Case "NUOVODATABASE", "NUOVODATABASECLOUD"
                    Dim F As New FStart
                    F.Storia = IIf(CStr(Tag(0)) = "NUOVODATABASE", FStart.TipoStoria.AggiungiDataBase, FStart.TipoStoria.NuovoDataBaseCloud)
                    ' The database is added to the current account, and opened once made, as a template file's is (CPocketSell.InstallaFilePacchetto).
                    F.SAccount = NT.AccountMCP(NT.AccountAttuale)
                    F.ShowDialog()
                    ' The new database is opened only when the dialog produced one and it is not
                    ' the database already open.
                    If Not IsNothing(F.SSistema) AndAlso F.SSistema IsNot NT.Sistema Then ApriDatabase(F.SSistema.NomeSistema, NT.AccountAttuale, F.NuovoDatabase)
                Case "APRIDATABASE"
                    ApriDatabase(CStr(Tag(1)), NT.AccountAttuale)
            End Select
        Catch ex As Exception
            VisualizzaErrore(ex.Message)
        End Try
    End Sub

End Class
