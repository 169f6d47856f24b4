' Handles the toolbar commands of the user grid: exporting the table, inviting a cloud user,
' changing a user's password, adding local or cloud users and deleting users. The invite, password
' and delete commands act on the focused row of CTabella1's view. Every command shows failures
' through FM and stops at the first one. The shared Errore object carries the message back from
' each failing call. On cloud systems, adding goes through a popup menu whose items send their Tag
' back into PremoBottonePOP.
Imports DevExpress.XtraBars

Partial Friend Class CEditorUtenti
   Inherits UserControl

   ''' <summary>
   ''' Dispatches on Verbo. Any exception raised inside a branch is caught at the end and shown as a
   ''' message, so it never reaches the grid control.
   ''' </summary>
   Private Sub CTabella1_EventoBottonePremuto(sender As Object, e As DevExpress.XtraBars.Docking2010.ButtonEventArgs, Verbo As String) Handles CTabella1.EventoBottonePremuto
      Try
         Select Case Verbo
            Case "ESPORTATABELLA"
               ' The export title is the translated USERS text followed by the system name in
               ' brackets; for example "Users" and "Main" give "Users (Main)".
               If NT.EsportaGriglia(CTabella1.Griglia, Errore, NT.TR("USERS") + " (" + NT.Sistema.NomeSistema + ")") = False Then
                  FM.VisualizzaErrore(Errore.MessaggioErrore)
                  Exit Sub
               End If
               FM.VisualizzaConferma(NT.TR("EXPORTDATACOMPLETE"))

            Case "INVITO"

               ' GetDataRow returns Nothing when no valid row has focus, which the next check
               ' turns into a "select a user" message.
               Dim Curr As DataRow = CTabella1.VistaGriglia.GetDataRow(CTabella1.VistaGriglia.FocusedRowHandle)
               If IsNothing(Curr) Then
                  FM.VisualizzaErrore(NT.TR("SELECTUSER"))
                  Exit Sub
               End If

               ' Only rows whose usercloud is nonzero can be invited; local users are rejected
               ' here.
               If Curr("usercloud") = 0 Then
                  FM.VisualizzaErrore(NT.TR("ONLYUSERCLOUD"))
                  Exit Sub
               End If

               ' The "*" placeholder in the translated question is replaced by the row's username
               ' before the Yes/No box is shown.
               Dim Ris = NT.CBOX(Replace(NT.TR("SENDINVITATION"), "*", Curr("username")), FMessaggio.TipoPulsanti.SINO, FMessaggio.TipoIcona.Domanda, "OK")
               If Ris = FMessaggio.TipoMessaggio.No Then Exit Sub
               ' The wait cursor is set back to the default on the failure path and again after
               ' the FStart dialog closes.
               Cursor = Cursors.WaitCursor

               Dim SIN As New CSincro
               Dim PasswordTemporanea As Boolean = False
               Dim mail_invito As String = ""

               ' PasswordTemporanea and mail_invito start as False and empty; the values they hold
               ' after this call are handed on to FStart.
               If SIN.InviaInvito(NT.AccountMCP(NT.AccountAttuale), NT.Sistema, Curr("username"), PasswordTemporanea, mail_invito, Errore) = False Then
                  Cursor = Cursors.Default
                  FM.VisualizzaErrore(Errore.MessaggioErrore)
                  Exit Sub
               End If
               FM.VisualizzaConferma(NT.TR("INVITATIONCONFIRM"))

               ' After the confirmation, FStart is shown modally with the AggiuntoUtenteCloud
               ' story for the invited address.
               Using f As New FStart
               f.EmailAccount = Curr("username")
               f.PasswordTemporanea = PasswordTemporanea
               f.Mail_Invito = mail_invito
               f.Storia = FStart.TipoStoria.AggiuntoUtenteCloud
               f.ShowDialog()
               End Using
               Cursor = Cursors.Default

            Case "PASSWORD"

               Dim Curr As DataRow = CTabella1.VistaGriglia.GetDataRow(CTabella1.VistaGriglia.FocusedRowHandle)
               If IsNothing(Curr) Then
                  FM.VisualizzaErrore(NT.TR("SELECTUSER"))
                  Exit Sub
               End If

               Using f As New FSceltaSuVGriglia
               f.Text = NT.TR("NEWPASSWORD") & " (" & Curr("username") & ")"
               ' ControllaNuovaPassword is attached before the dialog opens so it can check the
               ' entered values.
               AddHandler f.ControllaValori, AddressOf ControllaNuovaPassword
               ' There are three password rows, keyed P3 (current), P1 (new) and P2 (repeat); only
               ' P1 is read after the dialog closes.
               f.AggiungiRiga(NT.TR("ACTUALPASSWORD"), "P3", FSceltaSuVGriglia.TipoRiga.Password, Nothing)
               f.AggiungiRiga(NT.TR("PASSWORD"), "P1", FSceltaSuVGriglia.TipoRiga.Password, Nothing)
               f.AggiungiRiga(NT.TR("REPEATPASSWORD"), "P2", FSceltaSuVGriglia.TipoRiga.Password, Nothing)
               f.Height = 200
               f.ShowDialog()
               ' If the dialog is closed with X or P1 is left empty, the command ends with the row
               ' and the database untouched.
               If f.ChiusoConX OrElse IsNothing(f.Valore("P1")) Then Exit Sub
               ' These fields change in memory before the UPDATE runs, so they are put back
               ' if the SQL fails.
               Dim VecchioNN As Object = Curr("NN")
               Dim VecchioHash As Object = Curr("password_hash")
               Dim VecchioTid As Object = Curr("tid")
               Curr("NN") = True
               ' The stored hash comes from NT.ConvertiPassWordPHP applied to the new password.
               ' The same value is then written into the UPDATE text.
               Curr("password_hash") = NT.ConvertiPassWordPHP(f.Valore("P1"))
               Curr("tid") = NT.NTID
               Dim Testo As String = ""
               Testo = "UPDATE so_localusers SET tid=" & Curr("tid") & ","
               ' Single quotes in the user name and gguid are doubled, so a name like O'Neil stays
               ' inside its SQL literal.
               Testo &= "ut='" & Replace(NT.Sistema.NomeUtente, "'", "''") & "',"
               Testo &= "password_hash='" & Curr("password_hash") & "' WHERE gguid='" & Replace(Curr("gguid").ToString, "'", "''") & "'"
               If NT.Sistema.EseguiSQL(Testo, Errore, "292", False) = False Then
                  Curr("NN") = VecchioNN
                  Curr("password_hash") = VecchioHash
                  Curr("tid") = VecchioTid
                  FM.VisualizzaErrore(Errore.MessaggioErrore)
                  Exit Sub
               End If
               FM.VisualizzaConferma(NT.TR("CONFIRMPASSWORDMOD"))
               End Using

            Case "AGGIUNGI"

               ' Non-cloud systems add a local user directly, with no popup menu. Success and
               ' failure both end the command here.
               If NT.Sistema.Cloud = False Then
                  Dim ok = AggiungiUtenteLocale(Errore)
                  If ok = False Then
                     FM.VisualizzaErrore(Errore.MessaggioErrore)
                     Exit Sub
                  End If
                  Exit Sub
               End If

               ' The popup is rebuilt on each press: the menu is reset, two items are added, and
               ' the collected buttons are loaded into PM and shown at the mouse position.
               FM.ResettaPopMenu()
               Dim c As DevExpress.XtraBars.BarButtonItem = FM.AggiungiVocePopMenu(NT.TR("NEWLOCALUSER"), New Object() {"UTENTELOCALE"}, My.Resources.Resources.anonymous_1_32, True)
               AddHandler c.ItemClick, AddressOf PremoBottonePOP
               c = FM.AggiungiVocePopMenu(NT.TR("NEWUSERCLOUD"), New Object() {"UTENTECLOUD"}, My.Resources.Resources.cloud32, True)
               AddHandler c.ItemClick, AddressOf PremoBottonePOP

               FM.PM.AddItems(FM.BottoniMenuPop.ToArray)
               FM.PM.ShowPopup(MousePosition)

            Case "ELIMINA"

               Dim Curr As DataRow = CTabella1.VistaGriglia.GetDataRow(CTabella1.VistaGriglia.FocusedRowHandle)
               If IsNothing(Curr) Then
                  FM.VisualizzaErrore(NT.TR("SELECTUSER"))
                  Exit Sub
               End If

               ' The only remaining row can never be deleted.
               If CTabella1.TabellaDati.Rows.Count = 1 Then
                  FM.VisualizzaErrore(NT.TR("IMPDELETEUSERADMIN"))
                  Exit Sub
               End If

               ' NON posso eliminare l'utente proprietario
               If Curr("id") = NT.Sistema.IDPropietario Then
                  FM.VisualizzaErrore(NT.TR("IMPDELETEUSERADMIN"))
                  Exit Sub
               End If

               ' NON posso eliminare l'utente proprietario
               If Curr("username") = NT.Sistema.MailPropietario Then
                  FM.VisualizzaErrore(NT.TR("IMPDELETEUSERADMIN"))
                  Exit Sub
               End If

               ' Non posso eliminare l'ultimo ADMIN
               If Curr("admin") = 1 Then

                  If Curr("usercloud") = 0 Then
                     Dim sID As Single = Curr("id")
                     Dim Trovato As Boolean = False
                     For Each R As DataRow In CTabella1.TabellaDati.Rows
                        If R("username") <> Curr("username") And Curr("id") = R("id") Then
                           Trovato = True
                           Exit For
                        End If
                     Next

                     If Trovato = False Then
                        FM.VisualizzaErrore(NT.TR("IMPDELETEUSERADMIN"))
                        Exit Sub
                     End If
                  Else
                     FM.VisualizzaErrore(NT.TR("IMPDELETEUSERADMIN"))
                     Exit Sub
                  End If
               End If


               ' Database deletion runs only for a non-empty gguid whose length is not 6. A gguid
               ' such as "ABC123" skips straight to removing the row from the grid table.
               If Curr("gguid") <> "" And Len(Curr("gguid")) <> 6 Then

                  If Curr("usercloud") = 0 Then

                     ' --- Cancella l'utente LOCALE
                     Dim cr = NT.CBOX(NT.TR("DELETEUSERLOC"), FMessaggio.TipoPulsanti.SINO, FMessaggio.TipoIcona.Domanda, "OK")
                     If cr = FMessaggio.TipoMessaggio.No Then Exit Sub
                     ' A local user is marked eli=1 in so_users, and then its so_localusers record
                     ' is removed through EliminaDefinitivamenteLight.
                     If NT.Sistema.EseguiSQL("UPDATE so_users SET eli=1 WHERE gguid='" & Replace(Curr("gguid").ToString, "'", "''") & "'", Errore, "288", False) = False Then
                        FM.VisualizzaErrore(Errore.MessaggioErrore)
                        Exit Sub
                     End If

                     If DB.EliminaDefinitivamenteLight(NT.Sistema, "so_localusers", Curr("gguid"), Errore) = False Then
                        FM.VisualizzaErrore(Errore.MessaggioErrore)
                        Exit Sub
                     End If
                  Else

                     ' --- Cancella l'utente CLOUD

                     Dim cr = NT.CBOX(NT.TR("DELETEUSERCLUD"), FMessaggio.TipoPulsanti.SINO, FMessaggio.TipoIcona.Domanda, "OK")
                     If cr = FMessaggio.TipoMessaggio.No Then Exit Sub

                     Dim SIN As New CSincro
                     ' For a cloud user, the guest account is removed through CSincro first. If
                     ' that fails, the local tables and the grid keep the user.
                     If SIN.RimuoviAccountOspite(NT.AccountMCP(NT.AccountAttuale), NT.Sistema, Curr("gguid"), Errore) = False Then
                        FM.VisualizzaErrore(Errore.MessaggioErrore)
                        Exit Sub
                     End If

                     If NT.Sistema.EseguiSQL("UPDATE so_users SET eli=1 WHERE gguid='" & Replace(Curr("gguid").ToString, "'", "''") & "'", Errore, "290", False) = False Then
                        FM.VisualizzaErrore(Errore.MessaggioErrore)
                        Exit Sub
                     End If

                     If DB.EliminaDefinitivamenteLight(NT.Sistema, "so_localusers", Curr("gguid"), Errore) = False Then
                        FM.VisualizzaErrore(Errore.MessaggioErrore)
                        Exit Sub
                     End If
                  End If
               End If

               ' The row leaves the grid table only after every step above has succeeded. MODATT
               ' then marks the table as modified.
               CTabella1.TabellaDati.Rows.Remove(Curr)
               CTabella1.MODATT = True

         End Select

      Catch ex As Exception
         FM.VisualizzaErrore(ex.Message)
      End Try

   End Sub

   ''' <summary>
   ''' Runs when an add-user popup item is clicked; the first element of the item's Tag selects
   ''' local or cloud creation.
   ''' </summary>
   Public Sub PremoBottonePOP(sender As Object, e As ItemClickEventArgs)
      Try
         Select Case e.Item.Tag(0)
            Case "UTENTELOCALE"
               Dim ok = AggiungiUtenteLocale(Errore)
               If ok = False Then FM.VisualizzaErrore(Errore.MessaggioErrore) : Exit Sub
            Case "UTENTECLOUD"
               Dim ok = AggiuntiUtenteCLOUD(Errore)
               If ok = False Then
                  FM.VisualizzaErrore(Errore.MessaggioErrore)
                  ' Error code E415 additionally opens FSpaziofinito of type Utenti after the
                  ' error message has been shown.
                  If Errore.CodiceErrore = "E415" Then
                     Using f As New FSpaziofinito
                     f.Tipo = FSpaziofinito.TipoFinito.Utenti
                     f.ShowDialog()
                     End Using
                  End If
                  Exit Sub
               End If
         End Select
      Catch ex As Exception
         FM.VisualizzaErrore(ex.Message)
      End Try
   End Sub


End Class
