' Builds and shows the context menu of actions for one detail record (IDettaglio) under the button
' that was pressed. It first clears the pop-up menu, then adds groups of entries depending on the
' record's fields, the table's NT.NPER checks and the system edition flags: prints, delete or
' restore, archives, reports and Lua print scripts, e-mail, duplication, reminders, action scripts
' and external tools. Every entry carries an object array whose first element is the detail and
' whose second is an action keyword, with any arguments after it. Every entry is wired to the
' shared PremoBottonePOPDettaglio handler, and the collected FM.BottoniMenuPop items are shown
' below the button.
Partial Friend Class CPocketSell

	Public Sub PulsanteAzioniDettaglio(Dettaglio As IDettaglio, Bottone As Control)

		Dim DebugTime = New List(Of String)
		' The pop-up is reset first so that entries from a previous record do not stay in
		' FM.BottoniMenuPop, which the end of the method reads to decide what to show.
		FM.ResettaPopMenu()
		Dim BottonePOP As DevExpress.XtraBars.BarItem
		DebugTime.Add($"{DateAndTime.Now.ToString} - Inizio Azioni")

		If Dettaglio.EspressioniDiverse Then
			' Entries passed True as the last argument are the ones not collected into a sub-list.
			' Entries passed False are gathered into a list and handed to FM.AggiungiMenuPopMenu
			' as a submenu.
			BottonePOP = FM.AggiungiVocePopMenu(TR("UPDATEEXPRESSION"), {Dettaglio, "AGGIORNAESPRESSIONI"}, My.Resources.Resources.abacus32, True)
			AddHandler BottonePOP.ItemClick, AddressOf PremoBottonePOPDettaglio
		End If

		' gestione stampe
		If Dettaglio.ElencoCampi("gguid")(False) = "" Then
			' An empty gguid field takes this branch. It offers only the print list: no delete,
			' archive, e-mail, duplicate or script-based print entries.
			DebugTime.Add($"{DateAndTime.Now.ToString} - stampe su nuovo")
			Dim ElList As Dictionary(Of String, Object()) = DB.ElencoStampe(NT.Sistema, Dettaglio.NomeTabella)
			If ElList.Count > 0 Then
				Dim SottoMenuPOP As New List(Of DevExpress.XtraBars.BarItem)
				' Each dictionary value is an array with the display label at index 0 and a
				' numeric kind at index 1. The dictionary key is passed to the handler as the
				' print's identifier.
				For Each NomeListino In New List(Of String)(ElList.Keys)
					' Kind 0 gets the word_wrap232 icon and any other kind gets labels32. Only the
					' icon differs; the action is "STAMPA" either way.
					If ElList(NomeListino)(1) = 0 Then
						BottonePOP = FM.AggiungiVocePopMenu(ElList(NomeListino)(0), {Dettaglio, "STAMPA", NomeListino}, My.Resources.Resources.word_wrap232, False)
					Else
						BottonePOP = FM.AggiungiVocePopMenu(ElList(NomeListino)(0), {Dettaglio, "STAMPA", NomeListino}, My.Resources.Resources.labels32, False)
					End If
					AddHandler BottonePOP.ItemClick, AddressOf PremoBottonePOPDettaglio
					SottoMenuPOP.Add(BottonePOP)
				Next
				FM.AggiungiMenuPopMenu(TR("PRINTER"), My.Resources.Resources.printer32, SottoMenuPOP, True)
			End If
		Else
			'## gestione eliminazione lato client per client nativi
			If NT.NPER(Dettaglio.TabellaDB.Editabile) Then
				DebugTime.Add($"{DateAndTime.Now.ToString} - eliminazione ripristino")
				' With eli equal to 0 the menu offers "move to basket" and "delete for good". With
				' any other value it offers "delete for good" and "restore" instead.
				If Dettaglio.ElencoCampi("eli")(False) = 0 Then
					Dim SottoMenuPOP As New List(Of DevExpress.XtraBars.BarItem)
					Dim SottoMenuPOP1 As New List(Of DevExpress.XtraBars.BarItem)
					Dim SottoMenuPOP2 As New List(Of DevExpress.XtraBars.BarItem)
					' The basket entry also requires the PRO edition, the super-user flag or the
					' cloud flag. Definitive deletion depends only on NT.NPER of Eliminabile.
					If NT.NPER(Dettaglio.TabellaDB.Editabile) AndAlso (NT.Sistema.VersionePRO Or NT.SuperU Or NT.Sistema.Cloud) Then
						BottonePOP = FM.AggiungiVocePopMenu(TR("ICONFIRM"), {Dettaglio, "METTIINCESTINO"}, My.Resources.Resources.checkmark32, False)
						AddHandler BottonePOP.ItemClick, AddressOf PremoBottonePOPDettaglio
						SottoMenuPOP2.Add(BottonePOP)
						' Each destructive action sits in its own submenu holding one ICONFIRM
						' entry, so two clicks are needed to trigger it.
						Dim SMP2 = FM.AggiungiMenuPopMenu(TR("PUTINBASKET"), My.Resources.Resources.trash_can32, SottoMenuPOP2, False)
						SottoMenuPOP.Add(SMP2)
					End If
					If NT.NPER(Dettaglio.TabellaDB.Eliminabile) Then
						BottonePOP = FM.AggiungiVocePopMenu(TR("ICONFIRM"), {Dettaglio, "ELIMINADEFINITIVAMENTE"}, My.Resources.Resources.checkmark32, False)
						AddHandler BottonePOP.ItemClick, AddressOf PremoBottonePOPDettaglio
						SottoMenuPOP1.Add(BottonePOP)
						Dim SMP1 = FM.AggiungiMenuPopMenu(TR("DELETEDEF"), My.Resources.Resources.cancel32, SottoMenuPOP1, False)
						SottoMenuPOP.Add(SMP1)
					End If
					' The parent DELETE menu is added only when at least one of the two submenus
					' was built; otherwise nothing about deletion appears.
					If SottoMenuPOP.Count > 0 Then
						FM.AggiungiMenuPopMenu(TR("DELETE"), My.Resources.Resources.trash_can32, SottoMenuPOP, True)
					End If
				Else
					If NT.NPER(Dettaglio.TabellaDB.Eliminabile) Then
						Dim SottoMenuPOP As New List(Of DevExpress.XtraBars.BarItem)
						BottonePOP = FM.AggiungiVocePopMenu(TR("ICONFIRM"), {Dettaglio, "ELIMINADEFINITIVAMENTE"}, My.Resources.Resources.checkmark32, False)
						AddHandler BottonePOP.ItemClick, AddressOf PremoBottonePOPDettaglio
						SottoMenuPOP.Add(BottonePOP)
						FM.AggiungiMenuPopMenu(TR("DELETEDEF"), My.Resources.Resources.cancel32, SottoMenuPOP, True)
					End If
					If NT.NPER(Dettaglio.TabellaDB.Editabile) Then
						Dim SottoMenuPOP As New List(Of DevExpress.XtraBars.BarItem)
						BottonePOP = FM.AggiungiVocePopMenu(TR("ICONFIRM"), {Dettaglio, "RIPRISTINA"}, My.Resources.Resources.checkmark32, False)
						AddHandler BottonePOP.ItemClick, AddressOf PremoBottonePOPDettaglio
						SottoMenuPOP.Add(BottonePOP)
						FM.AggiungiMenuPopMenu(TR("RESET"), My.Resources.Resources.reply32, SottoMenuPOP, True)
					End If
				End If

				' gestione archivi
				If NT.Sistema.VersioneStandard Or NT.SuperU Or NT.Sistema.Cloud Then ' se è standard o superuser
					' Archive entries are offered only for records whose eli field is 0 and whose
					' table passes the Editabile check.
					DebugTime.Add($"{DateAndTime.Now.ToString} - archivi")
					If Dettaglio.ElencoCampi("eli")(False) = 0 Then
						If NT.NPER(Dettaglio.TabellaDB.Editabile) Then
							Dim ElList = DB.ElencoArchivi(NT.Sistema, Dettaglio.NomeTabella)
							Dim SottoMenuPOP As New List(Of DevExpress.XtraBars.BarItem)
							BottonePOP = FM.AggiungiVocePopMenu(TR("NEWARC"), {Dettaglio, "NUOVOARCHIVIO"}, My.Resources.Resources.add32, False)
							AddHandler BottonePOP.ItemClick, AddressOf PremoBottonePOPDettaglio
							SottoMenuPOP.Add(BottonePOP)
							' A non-zero arc field offers an entry that passes "0" as the archive
							' argument.
							If Dettaglio.ElencoCampi("arc")(False) <> 0 Then
								BottonePOP = FM.AggiungiVocePopMenu(TR("REMOVETOARC"), {Dettaglio, "ARCHIVIO", "0"}, My.Resources.Resources.outbox32, False)
								AddHandler BottonePOP.ItemClick, AddressOf PremoBottonePOPDettaglio
								SottoMenuPOP.Add(BottonePOP)
							End If
							For Each NomeListino In New List(Of String)(ElList.Keys)
								' Archive keys are split on "|". Part 0 is the label and part 1 is
								' compared as an integer with the record's arc field. For example,
								' key "Clients|3" with arc 3 shows "Clients" in bold. A key
								' without "|" makes NL(1) throw.
								Dim NL = Split(NomeListino, "|")
								' The handler receives the dictionary value as a string, not the
								' key.
								BottonePOP = FM.AggiungiVocePopMenu(NL(0), {Dettaglio, "ARCHIVIO", ElList(NomeListino).ToString}, My.Resources.Resources.folder232, False)
								AddHandler BottonePOP.ItemClick, AddressOf PremoBottonePOPDettaglio
								SottoMenuPOP.Add(BottonePOP)
								If CInt(NL(1)) = Dettaglio.ElencoCampi("arc")(False) Then BottonePOP.ItemAppearance.SetFont(New Font(BottonePOP.ItemAppearance.Normal.Font.Name, BottonePOP.ItemAppearance.Normal.Font.Size, FontStyle.Bold))
							Next
							FM.AggiungiMenuPopMenu(TR("ARCHIVE1"), My.Resources.Resources.folder24, SottoMenuPOP, True)
						End If
					End If
				Else
					' Editions outside Standard, super-user and cloud get a single upgrade entry
					' in place of the archive menu. It uses the "PASSSAABASIC" action.
					Dim SottoMenuPOP As New List(Of DevExpress.XtraBars.BarItem)
					BottonePOP = FM.AggiungiVocePopMenu(TR("UPGRADETOSTANDARD"), {Dettaglio, "PASSSAABASIC"}, My.Resources.Resources.populate_database32, False)
					BottonePOP.ItemAppearance.Normal.Font = New Font("Calibri", 10, FontStyle.Bold)
					AddHandler BottonePOP.ItemClick, AddressOf PremoBottonePOPDettaglio
					SottoMenuPOP.Add(BottonePOP)
					FM.AggiungiMenuPopMenu(TR("ARCHIVE"), My.Resources.Resources.folder24, SottoMenuPOP, True)
				End If
			End If

			' gestione report
			DebugTime.Add($"{DateAndTime.Now.ToString} - stampe")
			' The same print list as for a new record is rebuilt here. It goes into a sub-list so
			' that Lua print scripts can be added before the PRINTER menu is created.
			Dim ElencoStampe As Dictionary(Of String, Object()) = DB.ElencoStampe(NT.Sistema, Dettaglio.NomeTabella)
			Dim SottoMenuReportPOP As New List(Of DevExpress.XtraBars.BarItem)
			' HasReport lets the PRINTER menu appear when the table has no stored prints but has
			' at least one matching Lua print script.
			Dim HasReport As Boolean = False
			If ElencoStampe.Count > 0 Then
				HasReport = True
				For Each NomeListino In New List(Of String)(ElencoStampe.Keys)
					If ElencoStampe(NomeListino)(1) = 0 Then
						BottonePOP = FM.AggiungiVocePopMenu(ElencoStampe(NomeListino)(0), {Dettaglio, "STAMPA", NomeListino}, My.Resources.Resources.word_wrap232, False)
					Else
						BottonePOP = FM.AggiungiVocePopMenu(ElencoStampe(NomeListino)(0), {Dettaglio, "STAMPA", NomeListino}, My.Resources.Resources.labels32, False)
					End If
					AddHandler BottonePOP.ItemClick, AddressOf PremoBottonePOPDettaglio
					SottoMenuReportPOP.Add(BottonePOP)
				Next
			End If

			For Each script In NT.Sistema.ElencoScriptLUA
				If script.NomeTabella = Dettaglio.NomeTabella And script.TipoScript = TipoScript.AzioneStampaScheda Then
					HasReport = True
					' The script's "dataview" global is pointed at this detail while the menu is
					' being built, so the script sees this record when it later runs.
					DirectCast(script.Script.Globals("dataview"), CLUA.DataView).Dettaglio = Dettaglio
					BottonePOP = FM.AggiungiVocePopMenu(script.NomeScript, {Dettaglio, "SCRIPTLUA", script}, My.Resources.Resources.script32, False)
					AddHandler BottonePOP.ItemClick, AddressOf PremoBottonePOPDettaglio
					SottoMenuReportPOP.Add(BottonePOP)
				End If
			Next
			If HasReport Then FM.AggiungiMenuPopMenu(TR("PRINTER"), My.Resources.Resources.printer32, SottoMenuReportPOP, True)

			'## gestione email con template
			DebugTime.Add($"{DateAndTime.Now.ToString} - email")
			' Without mail templates, each non-empty address field becomes one direct "INVIAMAIL"
			' entry. With templates, each address gets its own submenu instead.
			If Dettaglio.ElencoTemplateMail.Count = 0 Then
				If Dettaglio.ElencoMail.Count > 0 Then
					Dim SottoMenuPOP As New List(Of DevExpress.XtraBars.BarItem)
					For Each NomeCampo In Dettaglio.ElencoMail
						' Address fields with an empty value are skipped. If all are empty, the
						' SENDMAIL menu is not added.
						If Dettaglio.ElencoCampi(NomeCampo)(False) <> "" Then
							BottonePOP = FM.AggiungiVocePopMenu(NT.TR("SENDTO") & " " & Dettaglio.ElencoCampi(NomeCampo)(False), {Dettaglio, "INVIAMAIL", Dettaglio.ElencoCampi(NomeCampo)(False)}, My.Resources.Resources.address32, False)
							AddHandler BottonePOP.ItemClick, AddressOf PremoBottonePOPDettaglio
							SottoMenuPOP.Add(BottonePOP)
						End If
					Next
					If SottoMenuPOP.Count > 0 Then
						FM.AggiungiMenuPopMenu(NT.TR("SENDMAIL"), My.Resources.Resources.address_book32, SottoMenuPOP, True)
					End If
				End If
			Else
				If Dettaglio.ElencoMail.Count > 0 Then
					Dim SottoMenuPOP As New List(Of DevExpress.XtraBars.BarItem)
					For Each NomeCampo In Dettaglio.ElencoMail
						If Dettaglio.ElencoCampi(NomeCampo)(False) <> "" Then
							Dim SottoMenuPOP1 As New List(Of DevExpress.XtraBars.BarItem)
							' The first entry of each address submenu passes Nothing as the
							' template, for a plain message. One entry per template follows it,
							' labelled with the template's element 0.
							BottonePOP = FM.AggiungiVocePopMenu(NT.TR("EMPTY2"), {Dettaglio, "INVIAMAILTEMPLATE", Dettaglio.ElencoCampi(NomeCampo)(False), Nothing}, My.Resources.Resources.inbox32b, False)
							AddHandler BottonePOP.ItemClick, AddressOf PremoBottonePOPDettaglio
							SottoMenuPOP1.Add(BottonePOP)
							For Each Template In Dettaglio.ElencoTemplateMail
								BottonePOP = FM.AggiungiVocePopMenu(Template(0), {Dettaglio, "INVIAMAILTEMPLATE", Dettaglio.ElencoCampi(NomeCampo)(False), Template}, My.Resources.Resources.inbox32b, False)
								AddHandler BottonePOP.ItemClick, AddressOf PremoBottonePOPDettaglio
								SottoMenuPOP1.Add(BottonePOP)
							Next
							Dim VV = FM.AggiungiMenuPopMenu(NT.TR("SENDTO") & " " & Dettaglio.ElencoCampi(NomeCampo)(False), My.Resources.Resources.address32, SottoMenuPOP1, False)
							SottoMenuPOP.Add(VV)
						End If
					Next
					If SottoMenuPOP.Count > 0 Then
						FM.AggiungiMenuPopMenu(NT.TR("SENDMAIL"), My.Resources.Resources.address_book32, SottoMenuPOP, True)
					End If
				End If
			End If

			'## gestione duplicazioni
			If NT.NPER(Dettaglio.TabellaDB.Editabile) Then
				DebugTime.Add($"{DateAndTime.Now.ToString} - duplicazione")
				Dim SottoMenuPOP As New List(Of DevExpress.XtraBars.BarItem)
				' TabellaGiaInclusa collects labels that are already in the duplicate menu. It
				' prevents the same schema or table label from appearing twice across the record's
				' own table and the destination tables.
				Dim TabellaGiaInclusa As New List(Of String)
				'aggiungo duplica come
				If NT.Sistema.ListaTabelle.Contains(Dettaglio.NomeTabella) Then
					Dim Schemi1 = NT.Sistema.ElencoSchemi(Dettaglio.NomeTabella)
					Dim Schema2 As New List(Of Object())
					For Each SCH In Schemi1
						'controllo visibilità e che non ci fossero duplicati
						If NT.NPER(SCH(2)) And TabellaGiaInclusa.Contains(SCH(1)) = False Then
							Schema2.Add(SCH)
							TabellaGiaInclusa.Add(SCH(1))
						End If
					Next

					' With no visible schema, a single entry labelled EtichettaNuovo duplicates
					' into the same table and passes an empty schema.
					If Schema2.Count = 0 Then
						If NT.NPER(Dettaglio.TabellaDB.Editabile) Then
							' The third tag element is the pair {label, table name}, the same
							' shape as the TabelleDuplicazioni entries used below. This lets the
							' handler treat both alike.
							BottonePOP = FM.AggiungiVocePopMenu(Dettaglio.TabellaDB.EtichettaNuovo, {Dettaglio, "DUPLICA", New Object() {Dettaglio.TabellaDB.EtichettaNuovo, Dettaglio.NomeTabella}, ""}, My.Resources.Resources.cms32, False)
							AddHandler BottonePOP.ItemClick, AddressOf PremoBottonePOPDettaglio
							SottoMenuPOP.Add(BottonePOP)
							TabellaGiaInclusa.Add(Dettaglio.TabellaDB.EtichettaNuovo)
						End If
					Else
						Dim SottoMenuPOP1 As New List(Of DevExpress.XtraBars.BarItem)
						For Each Schema In Schema2
							BottonePOP = FM.AggiungiVocePopMenu(Schema(1), {Dettaglio, "DUPLICA", New Object() {Dettaglio.TabellaDB.EtichettaNuovo, Dettaglio.NomeTabella}, Schema(0)}, My.Resources.Resources.cms32, False)
							AddHandler BottonePOP.ItemClick, AddressOf PremoBottonePOPDettaglio
							SottoMenuPOP1.Add(BottonePOP)
						Next
						Dim MenuSchemi = FM.AggiungiMenuPopMenu(Dettaglio.TabellaDB.EtichettaNuovo, My.Resources.Resources.table32, SottoMenuPOP1, False)
						SottoMenuPOP.Add(MenuSchemi)
					End If
				End If
				' Duplicating into other tables also requires the PRO edition, the super-user flag
				' or the cloud flag. Each TabelleDuplicazioni entry has the label at index 0 and
				' the target table at index 1.
				If NT.Sistema.VersionePRO Or NT.SuperU Or NT.Sistema.Cloud Then
					If Dettaglio.TabelleDuplicazioni.Count > 0 Then
						For Each TabellaDest In Dettaglio.TabelleDuplicazioni
							' Destination tables missing from NT.Sistema.ListaTabelle are skipped
							' without any entry.
							If NT.Sistema.ListaTabelle.Contains(TabellaDest(1)) Then
								Dim Schemi1 = NT.Sistema.ElencoSchemi(TabellaDest(1))
								Dim Schema2 As New List(Of Object())
								For Each SCH In Schemi1
									'controllo visibilità o nome duplicato
									If NT.NPER(SCH(2)) And TabellaGiaInclusa.Contains(SCH(1)) = False Then
										Schema2.Add(SCH)
									End If
								Next

								If Schema2.Count = 0 Then
									If TabellaGiaInclusa.Contains(TabellaDest(0)) = False Then
										BottonePOP = FM.AggiungiVocePopMenu(TabellaDest(0), {Dettaglio, "DUPLICA", TabellaDest, ""}, My.Resources.Resources.cms32, False)
										AddHandler BottonePOP.ItemClick, AddressOf PremoBottonePOPDettaglio
										SottoMenuPOP.Add(BottonePOP)
										TabellaGiaInclusa.Add(TabellaDest(0))
									End If
								Else
									Dim SottoMenuPOP1 As New List(Of DevExpress.XtraBars.BarItem)
									For Each Schema In Schema2
										If TabellaGiaInclusa.Contains(Schema(1)) = False Then
											BottonePOP = FM.AggiungiVocePopMenu(Schema(1), {Dettaglio, "DUPLICA", TabellaDest, Schema(0)}, My.Resources.Resources.cms32, False)
											AddHandler BottonePOP.ItemClick, AddressOf PremoBottonePOPDettaglio
											SottoMenuPOP1.Add(BottonePOP)
											TabellaGiaInclusa.Add(Schema(1))
										End If

									Next
									Dim MenuSchemi = FM.AggiungiMenuPopMenu(TabellaDest(0), My.Resources.Resources.table32, SottoMenuPOP1, False)
									SottoMenuPOP.Add(MenuSchemi)
								End If

							End If
						Next
					End If
				End If

				' DUPLICATEIN appears only if at least one item or schema submenu was collected.
				If SottoMenuPOP.Count > 0 Then
					FM.AggiungiMenuPopMenu(TR("DUPLICATEIN"), My.Resources.Resources.pathfinder_substract32, SottoMenuPOP, True)
				End If

				'## promemoria
				If NT.Sistema.VersionePRO Or NT.SuperU Or NT.Sistema.Cloud Then
					DebugTime.Add($"{DateAndTime.Now.ToString} - promemoria")
					' A reminder entry appears only when BloccaPromemoria is False and the table's
					' "reminder" parameter has "A" equal to 1. A missing "reminder" key adds
					' nothing.
					If Dettaglio.ElencoCampi("gguid")(False) <> "" And Dettaglio.BloccaPromemoria = False Then
						If Dettaglio.TabellaDB.Parametri.ContainsKey("reminder") Then
							If CInt(Dettaglio.TabellaDB.Parametri("reminder")("A")) = 1 Then
								BottonePOP = FM.AggiungiVocePopMenu(TR("REMINDER"), {Dettaglio, "PROMEMORIA"}, My.Resources.Resources.bell32, True)
								AddHandler BottonePOP.ItemClick, AddressOf PremoBottonePOPDettaglio
							End If
						End If
					End If
				Else
					Dim SottoMenuPOPPromemoria As New List(Of DevExpress.XtraBars.BarItem)
					BottonePOP = FM.AggiungiVocePopMenu(TR("UPGRADETOPRO"), {Dettaglio, "PASSSAABASIC"}, My.Resources.Resources.populate_database32, False)
					BottonePOP.ItemAppearance.Normal.Font = New Font("Calibri", 10, FontStyle.Bold)
					AddHandler BottonePOP.ItemClick, AddressOf PremoBottonePOPDettaglio
					SottoMenuPOPPromemoria.Add(BottonePOP)
					FM.AggiungiMenuPopMenu(TR("REMINDER"), My.Resources.Resources.bell32, SottoMenuPOPPromemoria, True)
				End If

			End If
		End If

		DebugTime.Add($"{DateAndTime.Now.ToString} - script azioni")
		'### script azioni
		Dim ListaScript As New List(Of Object())
		' Stored script arrays hold the table name at index 0, the script type at index 1 and the
		' menu label at index 2. Only AzioneScheda scripts of this table are kept.
		For Each Script In NT.Sistema.ElencoScript
			If Script(0) = Dettaglio.NomeTabella And Script(1) = TipoScript.AzioneScheda Then
				ListaScript.Add(Script)
			End If
		Next
		' Lua action scripts are bound to this detail in the same way as the Lua print scripts
		' above.
		Dim ListaScriptLUA As New List(Of CLUA.CScriptLUA)
		For Each Script In NT.Sistema.ElencoScriptLUA
			If Script.NomeTabella = Dettaglio.NomeTabella And Script.TipoScript = TipoScript.AzioneScheda Then
				DirectCast(Script.Script.Globals("dataview"), CLUA.DataView).Dettaglio = Dettaglio
				ListaScriptLUA.Add(Script)
			End If
		Next
		' Both kinds of script share one FUNCTIONS menu, listed with the stored scripts first and
		' the Lua scripts after them.
		If ListaScript.Count > 0 Or ListaScriptLUA.Count > 0 Then
			Dim SottoMenuPOP As New List(Of DevExpress.XtraBars.BarItem)
			For Each Script In ListaScript
				BottonePOP = FM.AggiungiVocePopMenu(Script(2), {Dettaglio, "SCRIPT", Script}, My.Resources.Resources.script32, False)
				AddHandler BottonePOP.ItemClick, AddressOf PremoBottonePOPDettaglio
				SottoMenuPOP.Add(BottonePOP)
			Next
			For Each Script In ListaScriptLUA
				BottonePOP = FM.AggiungiVocePopMenu(Script.NomeScript, {Dettaglio, "SCRIPTLUA", Script}, My.Resources.Resources.script32, False)
				AddHandler BottonePOP.ItemClick, AddressOf PremoBottonePOPDettaglio
				SottoMenuPOP.Add(BottonePOP)
			Next
			FM.AggiungiMenuPopMenu(TR("FUNCTIONS"), My.Resources.Resources.wizard32, SottoMenuPOP, True)
		End If
		DebugTime.Add($"{DateAndTime.Now.ToString} - tool dll esterne")
		'### dll esterne
		ListaScript = New List(Of Object())
		' External tools are listed when their type is FormDetail and their TableName equals this
		' table. The name and the tool object go into the tag.
		Dim KK1 = New List(Of String)(NT.Sistema.ListaToolEsterni.Keys)
		For Each Script In KK1
			If NT.Sistema.ListaToolEsterni(Script).Type = IToolE.ToolType.FormDetail And NT.Sistema.ListaToolEsterni(Script).TableName = Dettaglio.NomeTabella Then
				ListaScript.Add({NT.Sistema.ListaToolEsterni(Script).ToolName, NT.Sistema.ListaToolEsterni(Script)})
			End If
		Next
		If ListaScript.Count > 0 Then
			Dim SottoMenuPOP As New List(Of DevExpress.XtraBars.BarItem)
			For Each Script In ListaScript
				BottonePOP = FM.AggiungiVocePopMenu(Script(0), {Dettaglio, "TOOL", Script}, My.Resources.Resources.technical_wrench24, False)
				AddHandler BottonePOP.ItemClick, AddressOf PremoBottonePOPDettaglio
				SottoMenuPOP.Add(BottonePOP)
			Next
			FM.AggiungiMenuPopMenu(TR("TOOLS"), My.Resources.Resources.technical_wrench24, SottoMenuPOP, True)
		End If

		DebugTime.Add($"{DateAndTime.Now.ToString} - finito")

		' If no group added anything, the menu is reset and filled with a single SAVEFIRSTCARD
		' text entry, so a pop-up is still shown.
		If FM.BottoniMenuPop.Count > 0 Then
			FM.PM.AddItems(FM.BottoniMenuPop.ToArray())
			' The pop-up is placed at the button's left edge, 5 pixels below its bottom, converted
			' to screen coordinates. For example, a button 30 high gives client point (0, 35).
			Dim PP As Point = Bottone.PointToScreen(New Point(0, Bottone.Height + 5))
			FM.PM.ShowPopup(PP)
		Else
			FM.ResettaPopMenu()
			FM.AggiungiTestoPopMenu(TR("SAVEFIRSTCARD"), My.Resources.Resources.chat_exclamation32, True)
			FM.PM.AddItems(FM.BottoniMenuPop.ToArray())
			Dim PP As Point = Bottone.PointToScreen(New Point(0, Bottone.Height + 5))
			FM.PM.ShowPopup(PP)
		End If

	End Sub

End Class
