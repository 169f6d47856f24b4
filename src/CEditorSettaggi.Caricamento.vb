' Fills the three vertical property grids of a settings editor with the current values held in NT
' and NT.Sistema. Before showing the file-storage rows it reconciles those settings: when file
' saving is locked, it copies the global SalvaFileInDB flag into the system, makes sure a storage
' folder exists and records its path. In that case the two file rows are disabled, and a PATHFILE
' switch for the current system disables them as well. Once every value is set, each grid's rows
' are passed to NotaValori, and any failure is reported through the CErrore argument.
Imports System.IO
Imports Newtonsoft.Json.Linq

Partial Class CEditorSettaggi
    Inherits System.Windows.Forms.UserControl
    Implements IOpzioni

    ''' <summary>
    ''' Returns True when loading completes. On any exception it sets code E329 and the exception
    ''' message on errore and returns False; errore is reset first so an earlier failure does not
    ''' carry over.
    ''' </summary>
    Public Function CaricaSettaggi(ByRef errore As CPocketSell.CErrore) As Boolean
        errore.Reset()
        Try
            ' Repainting is suspended on all three grids while rows are filled, and both the
            ' normal path and the Catch call EndDataUpdate on each grid.
            VGridControl1.BeginDataUpdate()
            VGridControl2.BeginDataUpdate()
            VGridControl3.BeginDataUpdate()

            ' row52 is shown only to an administrator or super user, though its value is loaded in
            ' every case.
            If NT.Sistema.Amministratore Or NT.SuperU Then
                row52.Visible = True
            Else
                row52.Visible = False
            End If
            row52.Properties.Value = NT.Sistema.TokenSync
            row.Properties.Value = NT.Sistema.RielaboraDatiCloud2
            row28.Properties.Value = NT.Sistema.SincronizzaSuSalva
            row36.Properties.Value = NT.ScaricaBeta
            row41.Properties.Value = NT.ScaricaAggiornamenti
            row37.Properties.Value = NT.Sistema.SincronizzaSuApertura
            row39.Properties.Value = NT.Sistema.SincronizzazioneAutomatica
            row40.Properties.Value = NT.Sistema.OreCompensazioneSincronizzazione

            ' With saving locked, the system setting is forced to match the global flag, and rows
            ' 29 and 30 are disabled so the user cannot override it.
            If NT.BloccaSalvataggioFile Then
                If NT.Sistema.SalvaFileInDB <> NT.SalvaFileInDB Then
                    NT.Sistema.SalvaFileInDB = NT.SalvaFileInDB
                End If
                If NT.Sistema.SalvaFileInDB Then
                    Dim percorso As String = ""
                    ' "*" marks the absence of a standard path; a configured path that no longer
                    ' exists is reset to "*" on NT itself, not only locally.
                    If NT.PercorsoFileStandard <> "*" Then
                        If Not Directory.Exists(NT.PercorsoFileStandard) Then
                            NT.PercorsoFileStandard = "*"
                        End If
                    End If

                    ' The folder is named after the system. Under the standard path a "\" is
                    ' inserted, so "D:\Files" with system "Shop" gives "D:\Files\Shop". Under
                    ' PercorsoDataBase the name is appended with no separator.
                    If NT.PercorsoFileStandard <> "*" Then
                        If Not Directory.Exists(NT.PercorsoFileStandard & "\" & NT.Sistema.NomeSistema) Then
                            Directory.CreateDirectory(NT.PercorsoFileStandard & "\" & NT.Sistema.NomeSistema)
                        End If
                        percorso = NT.PercorsoFileStandard & "\" & NT.Sistema.NomeSistema
                    Else
                        If Not Directory.Exists(NT.PercorsoDataBase & NT.Sistema.NomeSistema) Then
                            Directory.CreateDirectory(NT.PercorsoDataBase & NT.Sistema.NomeSistema)
                        End If
                        percorso = NT.PercorsoDataBase & NT.Sistema.NomeSistema
                    End If
                    If percorso <> NT.Sistema.PercorsoSalvataggioFile Then
                        NT.Sistema.PercorsoSalvataggioFile = percorso
                    End If
                End If
                row29.Enabled = False
                row30.Enabled = False
            Else
                row29.Enabled = True
                row30.Enabled = True
            End If
            ' Only the presence of a PATHFILE key matters, not its value, and it disables the rows
            ' even when saving is not locked. An entry that is not a JObject makes the cast throw,
            ' which ends in E329.
            If NT.DatiSwitch.ContainsKey(NT.Sistema.NomeSistema) Then
                Dim Switches As JObject = CType(NT.DatiSwitch(NT.Sistema.NomeSistema), JObject)
                Dim tkn As JToken = Nothing
                If Switches.TryGetValue("PATHFILE", tkn) Then
                    row29.Enabled = False
                    row30.Enabled = False
                End If
            End If

            ' These rows are filled after the reconciliation above, so they show the adjusted flag
            ' and path.
            row29.Properties.Value = NT.Sistema.SalvaFileInDB
            row30.Properties.Value = NT.Sistema.PercorsoSalvataggioFile
            row33.Properties.Value = NT.Sistema.ScaricaFileSubito
            row47.Properties.Value = NT.Sistema.CreaThumb
            row48.Properties.Value = NT.Sistema.DimensioneThumb

            row1.Properties.Value = NT.ColoreSfondo
            row2.Properties.Value = NT.ColoreSfondoFinestre
            row3.Properties.Value = NT.ColoreTestoCampo
            row4.Properties.Value = NT.ColoreSfondoCampo
            row5.Properties.Value = NT.ColoreTestoFocusCampo
            row6.Properties.Value = NT.ColoreFocusCampo
            row7.Properties.Value = NT.ColoreEtichettaCampo
            row8.Properties.Value = NT.ColoreBordoControllo
            row9.Properties.Value = NT.ColoreDisattivatoCampo
            row10.Properties.Value = NT.ColoreTestoColonna
            row11.Properties.Value = NT.ColoreSfondoColonna
            row12.Properties.Value = NT.ColoreFocusTestoRiga
            row13.Properties.Value = NT.ColoreFocusSfondoRiga
            row14.Properties.Value = NT.ColoreSelezioneTestoRiga
            row15.Properties.Value = NT.ColoreSelezioneSfondoRiga
            row16.Properties.Value = NT.ColoreTestoColonnaIND
            row17.Properties.Value = NT.ColoreColonnaIND
            row18.Properties.Value = NT.ColoreFiltro
            row19.Properties.Value = NT.ColoreSfondoMenu
            row20.Properties.Value = NT.ColoreVoceGruppo
            row21.Properties.Value = NT.ColoreVoceHover
            row22.Properties.Value = NT.ColoreVoceSelezionata
            row23.Properties.Value = NT.Sistema.CartellaBackup
            row25.Properties.Value = NT.Sistema.VediBenvenuto
            row43.Properties.Value = NT.Sistema.ChiaveAI
            row45.Properties.Value = NT.Sistema.ModelloAI
            row44.Properties.Value = NT.Sistema.UtentiAI
            row46.Properties.Value = NT.Sistema.ServiziAI

            row26.Properties.Value = NT.Proxy
            row27.Properties.Value = NT.PortaProxy

            ' Only backup types 0 and 1 have a translated label; any other value leaves row24 as
            ' it was.
            If NT.Sistema.TipoBackup = 0 Then
                row24.Properties.Value = NT.TR("NOTHINGBACKUP")
            ElseIf NT.Sistema.TipoBackup = 1 Then
                row24.Properties.Value = NT.TR("CLOSEPRBACKUP")
            End If
            ' The update row appears only when LinkUpdate is not empty.
            If LinkUpdate = "" Then
                row42.Visible = False
            Else
                row42.Visible = True
            End If
            row49.Properties.Value = NT.Sistema.TabellaTraduzioniDataBase
            row51.Properties.Value = NT.Sistema.CampoChiaveTraduzioniDataBase
            row50.Properties.Value = NT.Sistema.CampoSpecialeTraduzioniDataBase
            ' NotaValori runs only after every row value has been assigned.
            For Each G As DevExpress.XtraVerticalGrid.VGridControl In {VGridControl1, VGridControl2, VGridControl3}
                NotaValori(G.Rows)
            Next

            VGridControl1.EndDataUpdate()
            VGridControl2.EndDataUpdate()
            VGridControl3.EndDataUpdate()
        Catch ex As Exception
            ' The grids are closed here too, so an exception does not leave them with updates
            ' suspended.
            VGridControl1.EndDataUpdate()
            VGridControl2.EndDataUpdate()
            VGridControl3.EndDataUpdate()

            errore.CodiceErrore = "E329"
            errore.MessaggioErrore = ex.Message
            Return False
        End Try

        Return True
    End Function

End Class
