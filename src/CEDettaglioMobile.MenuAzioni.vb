' Builds the action menu for the mobile detail layout and creates new fields for its table.
' SimpleButton1_Click assembles nested menu items. Every item routes its clicks to PremoBottonePOP
' and carries an array led by a string key such as INSCAMPO_PALTRO. The insert-field and
' create-field submenus mirror each other and differ only in the INSCAMPO_ or CREACAMPO_ key
' prefix. CreaCampo runs the FCampo dialog, records rewind data and saves the field. It then
' registers a CCampoMobileDummy in _ElencoCampi and adds the field to _TabellaDB. ScegliCampo
' hands the table's fields to NT.SceltaCampo.
Imports DevExpress.Utils
Imports DevExpress.XtraBars
Imports DevExpress.XtraMap
Imports DevExpress.XtraPivotGrid
Imports DevExpress.XtraVerticalGrid
Imports DevExpress.XtraEditors
Imports DevExpress.XtraPivotGrid.Customization
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraScheduler
Imports DevExpress.XtraTab
Imports Newtonsoft.Json

Partial Class CEDettaglioMobile
    Inherits System.Windows.Forms.UserControl


    ''' <summary>
    ''' Rebuilds the whole menu on every click, so it reflects the current tabs, sections, view mode
    ''' and schema state at that moment.
    ''' </summary>
    Private Sub SimpleButton1_Click(sender As Object, e As EventArgs) Handles SimpleButton1.Click
        FM.ResettaPopMenu()
        Dim bottone As DevExpress.XtraBars.BarItem
        Dim manucampi As New List(Of DevExpress.XtraBars.BarItem)
        ' Documento tables get four detail-area entries (top, lower left, lower centre, lower
        ' right) plus MAIN. Any other table type gets only MAIN.
        If _TabellaDB.TipoTabella = CDati.TipoModulo.Documento Then
            bottone = FM.AggiungiVocePopMenu(NT.TR("TOPDETAIL"), {"INSCAMPO_PDETTAGLIOSUP", Nothing}, My.Resources.Resources.s1, False)
            AddHandler bottone.ItemClick, AddressOf Me.PremoBottonePOP
            manucampi.Add(bottone)
            bottone = FM.AggiungiVocePopMenu(NT.TR("LOWERLEFTDETAIL"), {"INSCAMPO_PDETTAGLIOINFSX", Nothing}, My.Resources.Resources.s2, False)
            AddHandler bottone.ItemClick, AddressOf Me.PremoBottonePOP
            manucampi.Add(bottone)
            bottone = FM.AggiungiVocePopMenu(NT.TR("LOWERCENTRALDETAIL"), {"INSCAMPO_PDETTAGLIOINFCEN", Nothing}, My.Resources.Resources.s3, False)
            AddHandler bottone.ItemClick, AddressOf Me.PremoBottonePOP
            manucampi.Add(bottone)
            bottone = FM.AggiungiVocePopMenu(NT.TR("LOWERRIGHTDETAIL"), {"INSCAMPO_PDETTAGLIOINFDX", Nothing}, My.Resources.Resources.s4, False)
            AddHandler bottone.ItemClick, AddressOf Me.PremoBottonePOP
            manucampi.Add(bottone)

            bottone = FM.AggiungiVocePopMenu(NT.TR("MAIN"), {"INSCAMPO_PPRINCIPALE", Nothing}, My.Resources.Resources.s8, False)
            AddHandler bottone.ItemClick, AddressOf Me.PremoBottonePOP
        Else
            bottone = FM.AggiungiVocePopMenu(NT.TR("MAIN"), {"INSCAMPO_PPRINCIPALE", Nothing}, My.Resources.Resources.s8, False)
            AddHandler bottone.ItemClick, AddressOf Me.PremoBottonePOP
        End If
        ' Shared by both branches: this adds the MAIN item created in whichever branch ran, so
        ' MAIN appears exactly once in the submenu.
        manucampi.Add(bottone)
        bottone = FM.AggiungiVocePopMenu(NT.TR("OTHER"), {"INSCAMPO_PALTRO", Nothing}, My.Resources.Resources.s6, False)
        AddHandler bottone.ItemClick, AddressOf Me.PremoBottonePOP
        manucampi.Add(bottone)
        ' Holds tab captions already turned into items, so two tabs with the same caption yield a
        ' single entry.
        Dim Pannelli As New List(Of String)
        For Each PaginaTAB As XtraTabPage In ContenitoreTAB.TabPages
            If Pannelli.Contains(PaginaTAB.Text) = False Then
                Pannelli.Add(PaginaTAB.Text)
                ' Tabs whose first control is a CESezioneTabella get no insert target, and neither
                ' does the tab captioned MAIN, which already has its own entry.
                If TypeOf PaginaTAB.Controls(0) Is CESezioneTabella = False Then
                    If PaginaTAB.Text <> NT.TR("MAIN") Then
                        ' The tag's third element is the tab page itself, so the handler can tell
                        ' which panel was chosen, not just its caption.
                        bottone = FM.AggiungiVocePopMenu(PaginaTAB.Text, {"INSCAMPO_PANNELLO", Nothing, PaginaTAB}, My.Resources.Resources.s12, False)
                        manucampi.Add(bottone)

                        AddHandler bottone.ItemClick, AddressOf Me.PremoBottonePOP
                    End If
                End If
            End If
        Next

        ' Items placed in a submenu list are created with False as the last argument, while
        ' standalone items further down use True.
        FM.AggiungiMenuPopMenu(NT.TR("INSERTFIELD"), My.Resources.Resources.insert_field32, manucampi, True)

        Dim manuini As New List(Of DevExpress.XtraBars.BarItem)
        If _TabellaDB.TipoTabella = CDati.TipoModulo.Documento Then
            bottone = FM.AggiungiVocePopMenu(NT.TR("TOPDETAIL"), {"CREACAMPO_PDETTAGLIOSUP", Nothing}, My.Resources.Resources.s1, False)
            AddHandler bottone.ItemClick, AddressOf Me.PremoBottonePOP
            manuini.Add(bottone)
            bottone = FM.AggiungiVocePopMenu(NT.TR("LOWERLEFTDETAIL"), {"CREACAMPO_PDETTAGLIOINFSX", Nothing}, My.Resources.Resources.s2, False)
            AddHandler bottone.ItemClick, AddressOf Me.PremoBottonePOP
            manuini.Add(bottone)
            bottone = FM.AggiungiVocePopMenu(NT.TR("LOWERCENTRALDETAIL"), {"CREACAMPO_PDETTAGLIOINFCEN", Nothing}, My.Resources.Resources.s3, False)
            AddHandler bottone.ItemClick, AddressOf Me.PremoBottonePOP
            manuini.Add(bottone)
            bottone = FM.AggiungiVocePopMenu(NT.TR("LOWERRIGHTDETAIL"), {"CREACAMPO_PDETTAGLIOINFDX", Nothing}, My.Resources.Resources.s4, False)
            AddHandler bottone.ItemClick, AddressOf Me.PremoBottonePOP
            manuini.Add(bottone)

            bottone = FM.AggiungiVocePopMenu(NT.TR("MAIN"), {"CREACAMPO_PPRINCIPALE", Nothing}, My.Resources.Resources.s8, False)
            AddHandler bottone.ItemClick, AddressOf Me.PremoBottonePOP
        Else
            bottone = FM.AggiungiVocePopMenu(NT.TR("MAIN"), {"CREACAMPO_PPRINCIPALE", Nothing}, My.Resources.Resources.s8, False)
            AddHandler bottone.ItemClick, AddressOf Me.PremoBottonePOP
        End If
        manuini.Add(bottone)

        bottone = FM.AggiungiVocePopMenu(NT.TR("OTHER"), {"CREACAMPO_PALTRO", Nothing}, My.Resources.Resources.s6, False)
        AddHandler bottone.ItemClick, AddressOf Me.PremoBottonePOP
        manuini.Add(bottone)

        ' Must be cleared before the second loop. Otherwise every caption would already be
        ' present, and the create-field submenu would get no panel entries.
        Pannelli.Clear()
        For Each PaginaTAB As XtraTabPage In ContenitoreTAB.TabPages

            If Pannelli.Contains(PaginaTAB.Text) = False Then
                Pannelli.Add(PaginaTAB.Text)
                If TypeOf PaginaTAB.Controls(0) Is CESezioneTabella = False Then
                    If PaginaTAB.Text <> NT.TR("MAIN") Then
                        bottone = FM.AggiungiVocePopMenu(PaginaTAB.Text, {"CREACAMPO_PANNELLO", Nothing, PaginaTAB}, My.Resources.Resources.s12, False)
                        manuini.Add(bottone)
                        AddHandler bottone.ItemClick, AddressOf Me.PremoBottonePOP
                    End If
                End If
            End If
        Next
        FM.AggiungiMenuPopMenu(NT.TR("CREATEFIELD"), My.Resources.Resources.add32, manuini, True)


        ' GoodTAB becomes True only when the selected tab belongs to one of the SezioniOrdinabili
        ' sections.
        Dim GoodTAB As Boolean = False
        For Each sez As CESezioneMobile In SezioniOrdinabili
            If sez.PaginaTAB.Equals(ContenitoreTAB.SelectedTabPage) Then
                GoodTAB = True
                Exit For
            End If
        Next
        ' Renaming is offered only for a selected, non-MAIN tab that belongs to a reorderable
        ' section.
        If ContenitoreTAB.SelectedTabPage.Text <> NT.TR("MAIN") And GoodTAB Then
            bottone = FM.AggiungiVocePopMenu(NT.TR("RENAMETAB"), {"RINOMINATAB", Nothing}, My.Resources.Resources.edit32, True)
            AddHandler bottone.ItemClick, AddressOf Me.PremoBottonePOP
        End If
        ' Reordering needs at least two sections. With zero or one section there is nothing to
        ' reorder, so the item is omitted.
        If SezioniOrdinabili.Count > 1 Then
            bottone = FM.AggiungiVocePopMenu(NT.TR("REORDERTAB"), {"RIORDINATAB", Nothing}, My.Resources.Resources.windows32, True)
            AddHandler bottone.ItemClick, AddressOf Me.PremoBottonePOP
        End If


        ' Outside TEMPLATE mode, the menu offers the schema name, permissions and export items. In
        ' TEMPLATE mode, only a user with NT.SuperU set gets the sync item.
        If Visualizzazione <> TipoVisualizzazione.TEMPLATE Then
            bottone = FM.AggiungiVocePopMenu(NT.TR("SCHEMANAME"), {"NOMESCHEMA"}, My.Resources.Resources.comment32, True)
            AddHandler bottone.ItemClick, AddressOf Me.PremoBottonePOP
            bottone = FM.AggiungiVocePopMenu(NT.TR("PERMITS"), {"PERMESSI"}, My.Resources.Resources.security_levels32, True)
            AddHandler bottone.ItemClick, AddressOf Me.PremoBottonePOP
            bottone = FM.AggiungiVocePopMenu(NT.TR("EXPORT"), {"ESPORTA"}, My.Resources.Resources.export32, True)
            AddHandler bottone.ItemClick, AddressOf Me.PremoBottonePOP
            ' Deletion is offered only when GGUIDSchemaMobile is non-empty. The delete item sits
            ' one level down inside a DELETESCHEMA submenu, so it takes two clicks.
            If GGUIDSchemaMobile <> "" Then
                Dim manuelimina As New List(Of DevExpress.XtraBars.BarItem)
                bottone = FM.AggiungiVocePopMenu(NT.TR("ICONFIRM"), {"ELIMINASCHEMA"}, My.Resources.Resources.checkmark32, False)
                AddHandler bottone.ItemClick, AddressOf Me.PremoBottonePOP
                manuelimina.Add(bottone)
                FM.AggiungiMenuPopMenu(NT.TR("DELETESCHEMA"), My.Resources.Resources.trash_can32, manuelimina, True)
            End If
        Else
            If NT.SuperU Then
                bottone = FM.AggiungiVocePopMenu("!! Sync all field", {"SYNCTUTTIIFILE"}, My.Resources.Resources.export32, True)
                AddHandler bottone.ItemClick, AddressOf Me.PremoBottonePOP
            End If
        End If

        ' Nothing is shown when FM.BottoniMenuPop is empty. Otherwise the items appear at a screen
        ' point 5 pixels below SimpleButton1's bottom-left corner.
        If FM.BottoniMenuPop.Count > 0 Then
            FM.PM.AddItems(FM.BottoniMenuPop.ToArray)
            Dim pos As Point = SimpleButton1.PointToScreen(New Point(0, SimpleButton1.Height + 5))
            FM.PM.ShowPopup(pos)
        End If
    End Sub



    ''' <summary>
    ''' Collects the table's field objects in ListaCampi order and returns whatever NT.SceltaCampo
    ''' returns for that table name and list.
    ''' </summary>
    Private Function ScegliCampo() As String
        Dim ElencoCampi As New List(Of CDati.CCampo)
        For Each Temp As String In _TabellaDB.ListaCampi
            ElencoCampi.Add(_TabellaDB.Campi(Temp))
        Next
        Return NT.SceltaCampo(_TabellaDB.NomeTabella, ElencoCampi)
    End Function

    ''' <summary>
    ''' Returns the new field's name on success. It returns "" if the dialog is not confirmed or the
    ''' save fails, and Nothing if an exception is raised.
    ''' </summary>
    Public Function CreaCampo(ByRef errore As CPocketSell.CErrore) As String
        Try
            Using newcampo As New FCampo
            newcampo.NomeTabella = _NomeTabella
            ' The table name is set before the dialog opens and made read-only, so the new field
            ' can only belong to this control's table.
            newcampo.row.Properties.ReadOnly = True
            newcampo.Text = NT.TR("NEWFIELD")
            newcampo.ShowDialog()

            ' A dialog closed without CampoCorretto set ends the method here, before any rewind
            ' data is written or anything is saved.
            If newcampo.CampoCorretto = False Then
                Return ""
            End If

            ' Builds {"clean_fields": {table: [field]}}. For example, table T and field F give
            ' {"clean_fields": {"T": ["F"]}}.
            Dim rewind As New Dictionary(Of String, Object)
            rewind.Add("clean_fields", New Dictionary(Of String, List(Of String)))
            rewind("clean_fields").add(newcampo.Campo.NomeTabella, New List(Of String))
            rewind("clean_fields")(newcampo.Campo.NomeTabella).add(newcampo.Campo.NomeCampo)

            ' The rewind package is written before DB.SalvaCampo runs.
            NT.SalvaPacchettoRewind(NT.Sistema, rewind, NT.TR("CREATEFIELD2") & " (" & newcampo.Campo.NomeTabella & "-" & newcampo.Campo.NomeCampo & ")", errore)


            If DB.SalvaCampo(newcampo.Campo, NT.Sistema, errore, False, False, False) = False Then
                Return ""
            End If
            ' The sync key is an asterisk followed by the table and field joined with a pipe. For
            ' example, table T and field F give "*T|F".
            DB.SalvainSyncBOX(NT.Sistema, "so_fields", "*" & newcampo.Campo.NomeTabella & "|" & newcampo.Campo.NomeCampo, 0)
            Dim CAMPO As New CCampoMobileDummy
            CAMPO.Campo = newcampo.Campo

            ' Colours come from the field's Stile entries CDS, CDT and CTE and are applied to the
            ' control's back colour and its two labels.
            CAMPO.BackColor = NT.COLORE(CAMPO.Campo.Stile("CDS"))
            CAMPO.LabelControl2.ForeColor = NT.COLORE(CAMPO.Campo.Stile("CDT"))
            CAMPO.LabelControl1.ForeColor = NT.COLORE(CAMPO.Campo.Stile("CTE"))
            ' A TF value of 0 gives a regular font, 1 bold and 2 italic, all in FontCampoMobile's
            ' face and size. Any other value leaves LabelControl2's font unchanged.
            If CInt(CAMPO.Campo.Stile("TF")) = 0 Then
                CAMPO.LabelControl2.Font = New Font(FontCampoMobile.Name, FontCampoMobile.Size)
            End If
            If CInt(CAMPO.Campo.Stile("TF")) = 1 Then
                CAMPO.LabelControl2.Font = New Font(FontCampoMobile.Name, FontCampoMobile.Size, FontStyle.Bold)
            End If
            If CInt(CAMPO.Campo.Stile("TF")) = 2 Then
                CAMPO.LabelControl2.Font = New Font(FontCampoMobile.Name, FontCampoMobile.Size, FontStyle.Italic)
            End If

            ' If the name is already in _ElencoCampi, nothing is registered, but the name is still
            ' returned as if newly created.
            If _ElencoCampi.ContainsKey(CAMPO.Campo.NomeCampo) = False Then
                _ElencoCampi.Add(CAMPO.Campo.NomeCampo, CAMPO)
                ' The table's fields get it too, so InserisciCampi places it as it places the others.
                _TabellaDB.Campi.Add(CAMPO.Campo.NomeCampo, CAMPO.Campo)
                _TabellaDB.ListaCampi.Add(CAMPO.Campo.NomeCampo)
            End If
            Return CAMPO.Campo.NomeCampo
            End Using
        Catch ex As Exception
            ' The exception message is shown, and the caller receives Nothing rather than "", so
            ' it can tell a failure from a cancelled dialog.
            FM.VisualizzaErrore(ex.Message)
            Return Nothing
        End Try

    End Function


End Class
