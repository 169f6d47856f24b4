' Commits the values in the settings editor's three property grids to the program's shared
' settings and saves them, returning False with a code and message in the error object on any
' failure. Salva first pushes pending grid edits into their rows and checks the file-storage
' folder. It then copies each row's value onto a settings property and writes the 22 colour rows
' into ParametriUtente as integers under short keys. Finally it calls the save and reload routines
' in a fixed order. Nothing is rolled back, so a failure after the folder check returns False with
' the earlier assignments already in effect.
Imports System.IO
Imports System.Windows.Forms
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.DXErrorProvider
Imports DevExpress.XtraVerticalGrid
Imports DevExpress.XtraVerticalGrid.Rows

Partial Class CEditorSettaggi
    Inherits System.Windows.Forms.UserControl
    Implements IOpzioni

    ''' <summary>
    ''' Reset clears any error left by a previous call, so a True result always comes with a reset
    ''' error object. Each other exit either sets E951X or E330 here, or returns after a save
    ''' routine that was given errore returned False.
    ''' </summary>
    Public Function Salva(ByRef errore As CPocketSell.CErrore) As Boolean Implements IOpzioni.Salva
        errore.Reset()
        Try
            ' Closing and posting each grid's active editor moves a value the user is still typing
            ' into its row. Without this, the reads below would see the value from before the
            ' edit.
            VGridControl1.CloseEditor()
            VGridControl1.PostEditor()
            VGridControl2.CloseEditor()
            VGridControl2.PostEditor()
            VGridControl3.CloseEditor()
            VGridControl3.PostEditor()

            ' This check runs before any assignment, so a rejected folder leaves every setting
            ' unchanged. When row29 is False (it becomes SalvaFileInDB below), row30 must name a
            ' folder that Directory.Exists accepts. An empty string gives E951X, and so does a
            ' missing or malformed path, with the same message.
            If row29.Properties.Value = False Then
                If row30.Properties.Value = "" Then
                    errore.CodiceErrore = "E951X"
                    errore.MessaggioErrore = NT.TR("NOPATHFILE")
                    Return False
                Else
                    If Not Directory.Exists(row30.Properties.Value) Then
                        errore.CodiceErrore = "E951X"
                        errore.MessaggioErrore = NT.TR("NOPATHFILE")
                        Return False
                    End If
                End If
            End If

            ' TokenSync takes the row value without a CType conversion, unlike the assignments
            ' that follow, so it depends on implicit conversion to the property's type.
            NT.Sistema.TokenSync = row52.Properties.Value

            ' Each CType converts the boxed row value. An empty value (Nothing) becomes False for
            ' Boolean, 0 for Integer and Nothing for String. A value that cannot be converted
            ' throws and is reported as E330 below.
            NT.Sistema.RielaboraDatiCloud2 = CType(row.Properties.Value, Boolean)
            NT.Sistema.SincronizzaSuSalva = CType(row28.Properties.Value, Boolean)
            NT.Sistema.SincronizzaSuApertura = CType(row37.Properties.Value, Boolean)
            NT.Sistema.SincronizzazioneAutomatica = CType(row39.Properties.Value, Integer)
            NT.Sistema.OreCompensazioneSincronizzazione = CType(row40.Properties.Value, Integer)
            NT.ScaricaBeta = CType(row36.Properties.Value, Integer)
            NT.ScaricaAggiornamenti = CType(row41.Properties.Value, Integer)

            NT.Sistema.SalvaFileInDB = CType(row29.Properties.Value, Boolean)
            ' The path is stored whether or not it was checked: when row29 is True the folder test
            ' above is skipped, and row30 is saved as it stands, even if it is empty.
            NT.Sistema.PercorsoSalvataggioFile = CType(row30.Properties.Value, String)
            NT.Sistema.ScaricaFileSubito = CType(row33.Properties.Value, Boolean)

            NT.Sistema.TabellaTraduzioniDataBase = CType(row49.Properties.Value, String)
            NT.Sistema.CampoChiaveTraduzioniDataBase = CType(row51.Properties.Value, String)
            NT.Sistema.CampoSpecialeTraduzioniDataBase = CType(row50.Properties.Value, String)

            NT.Sistema.CreaThumb = CType(row47.Properties.Value, Boolean)
            NT.Sistema.DimensioneThumb = CType(row48.Properties.Value, Integer)

            NT.Proxy = CType(row26.Properties.Value, String)
            ' The proxy port is kept as a String, so no numeric range is enforced here; for
            ' example, a row holding "8080" is stored as that text.
            NT.PortaProxy = CType(row27.Properties.Value, String)

            ' The backup type is matched against the translated display text, in the language the list
            ' was filled in, so the new language is set after. A value matching neither text leaves
            ' TipoBackup unchanged.
            If row24.Properties.Value = NT.TR("NOTHINGBACKUP") Then
                NT.Sistema.TipoBackup = CSistema.TipoBackupSistema.NoBackup
            End If
            If row24.Properties.Value = NT.TR("CLOSEPRBACKUP") Then
                NT.Sistema.TipoBackup = CSistema.TipoBackupSistema.CloseProgramBackup
            End If
            NT.Lingua = CType(row32.Properties.Value, String)

            NT.Sistema.CartellaBackup = CType(row23.Properties.Value, String)
            NT.Sistema.ChiaveAI = CType(row43.Properties.Value, String)
            NT.Sistema.ModelloAI = CType(row45.Properties.Value, String)
            NT.Sistema.UtentiAI = CType(row44.Properties.Value, String)
            NT.Sistema.ServiziAI = CType(row46.Properties.Value, String)

            NT.Sistema.VediBenvenuto = NT.CONVBO(row25.Properties.Value)

            ' Rows 1 to 22 each map to one of 22 distinct keys, from CS to CVS. For each key,
            ' TryGetValue with Nothing only tests whether the key exists; then Item replaces the
            ' existing value or Add inserts a new one, so no key is added twice. The late-bound
            ' ToArgb call turns the row value into an Integer. For a System.Drawing.Color, opaque
            ' white (&HFFFFFFFF) becomes -1 and opaque black becomes -16777216.
            If NT.Sistema.ParametriUtente.TryGetValue("CS", Nothing) Then
                NT.Sistema.ParametriUtente.Item("CS") = CType(row1.Properties.Value.toargb(), Integer)
            Else
                NT.Sistema.ParametriUtente.Add("CS", CType(row1.Properties.Value.toargb(), Integer))
            End If

            If NT.Sistema.ParametriUtente.TryGetValue("CSF", Nothing) Then
                NT.Sistema.ParametriUtente.Item("CSF") = CType(row2.Properties.Value.toargb(), Integer)
            Else
                NT.Sistema.ParametriUtente.Add("CSF", CType(row2.Properties.Value.toargb(), Integer))
            End If

            If NT.Sistema.ParametriUtente.TryGetValue("CTF", Nothing) Then
                NT.Sistema.ParametriUtente.Item("CTF") = CType(row3.Properties.Value.toargb(), Integer)
            Else
                NT.Sistema.ParametriUtente.Add("CTF", CType(row3.Properties.Value.toargb(), Integer))
            End If

            If NT.Sistema.ParametriUtente.TryGetValue("CCSF", Nothing) Then
                NT.Sistema.ParametriUtente.Item("CCSF") = CType(row4.Properties.Value.toargb(), Integer)
            Else
                NT.Sistema.ParametriUtente.Add("CCSF", CType(row4.Properties.Value.toargb(), Integer))
            End If

            If NT.Sistema.ParametriUtente.TryGetValue("CTFF", Nothing) Then
                NT.Sistema.ParametriUtente.Item("CTFF") = CType(row5.Properties.Value.toargb(), Integer)
            Else
                NT.Sistema.ParametriUtente.Add("CTFF", CType(row5.Properties.Value.toargb(), Integer))
            End If

            If NT.Sistema.ParametriUtente.TryGetValue("CSFF", Nothing) Then
                NT.Sistema.ParametriUtente.Item("CSFF") = CType(row6.Properties.Value.toargb(), Integer)
            Else
                NT.Sistema.ParametriUtente.Add("CSFF", CType(row6.Properties.Value.toargb(), Integer))
            End If

            If NT.Sistema.ParametriUtente.TryGetValue("CTE", Nothing) Then
                NT.Sistema.ParametriUtente.Item("CTE") = CType(row7.Properties.Value.toargb(), Integer)
            Else
                NT.Sistema.ParametriUtente.Add("CTE", CType(row7.Properties.Value.toargb(), Integer))
            End If

            If NT.Sistema.ParametriUtente.TryGetValue("CBC", Nothing) Then
                NT.Sistema.ParametriUtente.Item("CBC") = CType(row8.Properties.Value.toargb(), Integer)
            Else
                NT.Sistema.ParametriUtente.Add("CBC", CType(row8.Properties.Value.toargb(), Integer))
            End If

            If NT.Sistema.ParametriUtente.TryGetValue("CDI", Nothing) Then
                NT.Sistema.ParametriUtente.Item("CDI") = CType(row9.Properties.Value.toargb(), Integer)
            Else
                NT.Sistema.ParametriUtente.Add("CDI", CType(row9.Properties.Value.toargb(), Integer))
            End If

            If NT.Sistema.ParametriUtente.TryGetValue("CTC", Nothing) Then
                NT.Sistema.ParametriUtente.Item("CTC") = CType(row10.Properties.Value.toargb(), Integer)
            Else
                NT.Sistema.ParametriUtente.Add("CTC", CType(row10.Properties.Value.toargb(), Integer))
            End If

            If NT.Sistema.ParametriUtente.TryGetValue("CSC", Nothing) Then
                NT.Sistema.ParametriUtente.Item("CSC") = CType(row11.Properties.Value.toargb(), Integer)
            Else
                NT.Sistema.ParametriUtente.Add("CSC", CType(row11.Properties.Value.toargb(), Integer))
            End If

            If NT.Sistema.ParametriUtente.TryGetValue("CTFR", Nothing) Then
                NT.Sistema.ParametriUtente.Item("CTFR") = CType(row12.Properties.Value.toargb(), Integer)
            Else
                NT.Sistema.ParametriUtente.Add("CTFR", CType(row12.Properties.Value.toargb(), Integer))
            End If

            If NT.Sistema.ParametriUtente.TryGetValue("CSFR", Nothing) Then
                NT.Sistema.ParametriUtente.Item("CSFR") = CType(row13.Properties.Value.toargb(), Integer)
            Else
                NT.Sistema.ParametriUtente.Add("CSFR", CType(row13.Properties.Value.toargb(), Integer))
            End If

            If NT.Sistema.ParametriUtente.TryGetValue("CTSR", Nothing) Then
                NT.Sistema.ParametriUtente.Item("CTSR") = CType(row14.Properties.Value.toargb(), Integer)
            Else
                NT.Sistema.ParametriUtente.Add("CTSR", CType(row14.Properties.Value.toargb(), Integer))
            End If

            If NT.Sistema.ParametriUtente.TryGetValue("CSSR", Nothing) Then
                NT.Sistema.ParametriUtente.Item("CSSR") = CType(row15.Properties.Value.toargb(), Integer)
            Else
                NT.Sistema.ParametriUtente.Add("CSSR", CType(row15.Properties.Value.toargb(), Integer))
            End If

            If NT.Sistema.ParametriUtente.TryGetValue("CTI", Nothing) Then
                NT.Sistema.ParametriUtente.Item("CTI") = CType(row16.Properties.Value.toargb(), Integer)
            Else
                NT.Sistema.ParametriUtente.Add("CTI", CType(row16.Properties.Value.toargb(), Integer))
            End If

            If NT.Sistema.ParametriUtente.TryGetValue("CSI", Nothing) Then
                NT.Sistema.ParametriUtente.Item("CSI") = CType(row17.Properties.Value.toargb(), Integer)
            Else
                NT.Sistema.ParametriUtente.Add("CSI", CType(row17.Properties.Value.toargb(), Integer))
            End If

            If NT.Sistema.ParametriUtente.TryGetValue("CFI", Nothing) Then
                NT.Sistema.ParametriUtente.Item("CFI") = CType(row18.Properties.Value.toargb(), Integer)
            Else
                NT.Sistema.ParametriUtente.Add("CFI", CType(row18.Properties.Value.toargb(), Integer))
            End If

            If NT.Sistema.ParametriUtente.TryGetValue("CSM", Nothing) Then
                NT.Sistema.ParametriUtente.Item("CSM") = CType(row19.Properties.Value.toargb(), Integer)
            Else
                NT.Sistema.ParametriUtente.Add("CSM", CType(row19.Properties.Value.toargb(), Integer))
            End If

            If NT.Sistema.ParametriUtente.TryGetValue("CVG", Nothing) Then
                NT.Sistema.ParametriUtente.Item("CVG") = CType(row20.Properties.Value.toargb(), Integer)
            Else
                NT.Sistema.ParametriUtente.Add("CVG", CType(row20.Properties.Value.toargb(), Integer))
            End If

            If NT.Sistema.ParametriUtente.TryGetValue("CVH", Nothing) Then
                NT.Sistema.ParametriUtente.Item("CVH") = CType(row21.Properties.Value.toargb(), Integer)
            Else
                NT.Sistema.ParametriUtente.Add("CVH", CType(row21.Properties.Value.toargb(), Integer))
            End If

            If NT.Sistema.ParametriUtente.TryGetValue("CVS", Nothing) Then
                NT.Sistema.ParametriUtente.Item("CVS") = CType(row22.Properties.Value.toargb(), Integer)
            Else
                NT.Sistema.ParametriUtente.Add("CVS", CType(row22.Properties.Value.toargb(), Integer))
            End If

            ' The save steps run in this order and stop at the first one that returns False. Each
            ' receives errore, so its failure reaches the caller, and the settings assigned above
            ' stay in effect in memory.
            If Not NT.Sistema.SalvaSettaggi(errore) Then
                Return False
            End If


            If Not NT.Sistema.SalvaSettaggiSO(errore) Then
                Return False
            End If

            If Not NT.SalvaSettaggiMCP(NT.AccountMCP, NT.CNMCP, errore) Then
                Return False
            End If

            ' Colours are reloaded only after all three saves have succeeded, so a failed save
            ' never triggers a reload.
            If Not NT.Sistema.CaricaColori(errore) Then
                Return False
            End If

            ' This is reached only when every save step returned True, so the database
            ' translations are reloaded and NotaValori runs on every grid's rows only after a
            ' complete save.
            NT.Sistema.CaricaTraduzioneDataBase()
            For Each G As DevExpress.XtraVerticalGrid.VGridControl In {VGridControl1, VGridControl2, VGridControl3}
                NotaValori(G.Rows)
            Next

        Catch ex As Exception
            ' Any exception in the block becomes E330 with the exception's own message, including
            ' a failed conversion or a save routine that throws. Assignments made before the
            ' exception are not undone.
            errore.CodiceErrore = "E330"
            errore.MessaggioErrore = ex.Message
            Return False
        End Try

        Return True
    End Function

End Class
