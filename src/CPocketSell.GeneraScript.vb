' Gathers helper members of CPocketSell: reading the volume serial of the drive that holds the
' program, notifying the server at startup, compiling script source into an IScript instance, and
' reading an Excel sheet into row dictionaries. GeneraScript relies on ParametriScript for its
' referenced assemblies, which include the program's own executable, so a script can implement
' IScript and use the listed libraries. GeneraScript and LeggiFileExcel reset the ByRef CErrore
' first, fill it on failure and then return Nothing. The members read program-level settings such
' as the program path and NT but keep no state of their own.
Imports System.CodeDom.Compiler
Imports System.IO
Imports System.Reflection
Imports System.Security.Cryptography
Imports System.Text
Imports DevExpress.XtraMap.Drawing2D
Imports MoonSharp.Interpreter
Imports MoonSharp.Interpreter.Loaders
Imports Newtonsoft.Json

Friend Partial Class CPocketSell

#Region "Proprietà"
    '*********************************************************************************************
    '*
    '*    Proprietà CPocketSell
    '*
    '*********************************************************************************************


    Public Function LeggiSerialePC() As String
        ' The FileSystemObject is late-bound through COM, so the drive members are resolved only
        ' at run time and a missing member fails here, not at build time.
        Dim fso = CreateObject("Scripting.FileSystemObject")
        ' The drive is the one that contains the program folder, such as "C:" for a program under
        ' C:\.
        Dim drv = fso.GetDrive(fso.GetDriveName(_PercorsoProgramma))
        Dim Seriale As Long
        If drv.IsReady Then
            ' The sign is dropped, so a serial read as -12345 is returned as "12345". A ready
            ' drive therefore never gives a negative string, which keeps it apart from the "-1"
            ' returned below.
            Seriale = Math.Abs(drv.SerialNumber)
        Else
            Seriale = -1
        End If
        drv = Nothing
        fso = Nothing
        Return Seriale.ToString
    End Function

    Public Sub InformaAvvio()
        Try
            ' Startup is reported only outside debug mode.
            If Not DebugMode Then
                Dim ste As String = "", Dos As String = ""
                ' The database name is sent only for cloud systems, as an extra "&db=" parameter
                ' at the end of the query.
                If NT.Sistema.Cloud Then Dos = "&db=" & NT.Sistema.NomeSistema
                ' Account id 0 sends the anonymous form. Any other id adds the user name as
                ' user_mail, and the rest of the query is the same in both branches.
                If NT.AccountMCP.Item(NT.AccountAttuale).IdAccount = 0 Then
                    ste = My.Settings.IndirizzoServer & "_master/?action=stat&system=" & LCase(SiglaProgramma) & "&ida=" & NT.IDAnonimo & "&event=open&lang=" & Lingua & "&seed=" & NT.Sistema.Seme & "&locale=" & NT.Lingua & "_" & UCase(NT.Localita) & "&dos=Windows" & Dos
                Else
                    ste = My.Settings.IndirizzoServer & "_master/?action=stat&system=" & LCase(SiglaProgramma) & "&ida=" & NT.IDAnonimo & "&user_mail=" & NT.Sistema.NomeUtente & "&event=open&lang=" & Lingua & "&seed=" & NT.Sistema.Seme & "&locale=" & NT.Lingua & "_" & UCase(NT.Localita) & "&dos=Windows" & Dos
                End If
                ' The request is not awaited. The catch only covers errors raised while building
                ' it, such as a missing AccountMCP key, and nothing here can stop startup. The reply
                ' is closed when it arrives, so it does not hold one of the host's connections.
                CreaConnessioneHTTP(ste).GetResponseAsync().ContinueWith(Sub(Esito) If Esito.Status = TaskStatus.RanToCompletion Then Esito.Result.Close())
            End If
        Catch ex As Exception
        End Try
    End Sub

    Public Sub InformaChiusura()

    End Sub

    Public Sub InformaNuovaInstallazione()

    End Sub

    ''' <summary>
    ''' Builds the compiler settings for every script compile: standard framework assemblies and
    ''' DevExpress assemblies from the program folder, with warnings not treated as errors.
    ''' </summary>
    Private Function ParametriScript() As CodeDom.Compiler.CompilerParameters
        Dim oParams As New CodeDom.Compiler.CompilerParameters()
        ' Define each one of our default references that we need...
        oParams.ReferencedAssemblies.Add("System.dll")
        oParams.ReferencedAssemblies.Add("system.xml.dll")
        oParams.ReferencedAssemblies.Add("system.data.dll")
        oParams.ReferencedAssemblies.Add("microsoft.visualbasic.dll")
        oParams.ReferencedAssemblies.Add("system.windows.forms.dll")
        oParams.ReferencedAssemblies.Add(PercorsoProgramma & "DevExpress.Utils.v15.2.dll")
        oParams.ReferencedAssemblies.Add(PercorsoProgramma & "DevExpress.XtraGrid.v15.2.dll")
        oParams.ReferencedAssemblies.Add(PercorsoProgramma & "DevExpress.XtraEditors.v15.2.dll")
        oParams.ReferencedAssemblies.Add(PercorsoProgramma & "DevExpress.Data.v15.2.dll")

        oParams.TreatWarningsAsErrors = False
        ' Scripts are built as a library, so they need no entry point and are only reached through
        ' CreateInstance.
        oParams.CompilerOptions = "/t:library"

        ' The compiled assembly is loaded into the running process and handed back through
        ' CompiledAssembly.
        oParams.GenerateInMemory = True

        ' Referencing the running executable lets script code see this program's public types,
        ' IScript among them.
        oParams.ReferencedAssemblies.Add(PercorsoProgramma & LCase(NomeProgramma) & ".exe")

        Return oParams
    End Function

    ''' <summary>
    ''' Compiles script source and returns an instance of the class matching the event type. A
    ''' compile error sets code "EAAA" with one "Line n: message" line per error. Any exception,
    ''' including a failed decryption or a class that does not implement IScript, sets "E305". Both
    ''' return Nothing. errore must not be Nothing, because Reset is called before the Try.
    ''' </summary>
    Public Function GeneraScript(CorpoScript As String, IsCriptato As Boolean, Tipo As TipoScript, ByRef errore As CErrore) As IScript
        errore.Reset()
        Try
            Dim ScriptDeCriptato As String
            If IsCriptato Then
                ' Encrypted bodies are decrypted before compiling, so a decryption failure is
                ' reported through the Catch below.
                ScriptDeCriptato = DECRIPTA(CorpoScript, "")
            Else
                ScriptDeCriptato = CorpoScript
            End If
            Using providor As New Microsoft.VisualBasic.VBCodeProvider()

                Dim NomeSpaceInterfaccia As String = GetType(IScript).Namespace


                ' The decrypted source is compiled as one unit, with the references from
                ' ParametriScript.
                Dim comp As CompilerResults = providor.CompileAssemblyFromSource(ParametriScript, {ScriptDeCriptato})
                Dim MsgErr As System.Text.StringBuilder
                If comp.Errors.HasErrors Then
                    MsgErr = New StringBuilder()
                    ' Every compiler error is listed, warnings included, but only when at least
                    ' one real error exists.
                    For Each err As CompilerError In comp.Errors
                        MsgErr.AppendFormat("Line {0}: {1}", err.Line, err.ErrorText)
                        MsgErr.AppendLine()
                    Next
                    errore.CodiceErrore = "EAAA"
                    errore.MessaggioErrore = MsgErr.ToString
                    Return Nothing
                End If
                Dim assembly = comp.CompiledAssembly
                Dim Script As IScript = Nothing
                ' The event type only chooses which class name to create. Card events use
                ' CScript_Card, field edits on a card CScript_FieldCard, row events CScript_Row,
                ' row value changes CScript_FieldRow, and program, database and sync start or end
                ' events CScript_Program. The name is looked up as a full type name, so the script
                ' must declare the class outside any namespace. If the class is missing,
                ' CreateInstance returns Nothing, so Script is Nothing and errore stays reset.
                Select Case Tipo
                    Case TipoScript.NuovaScheda
                        Script = assembly.CreateInstance("CScript_Card")
                    Case TipoScript.ApriScheda
                        Script = assembly.CreateInstance("CScript_Card")
                    Case TipoScript.PreSalvataggioScheda
                        Script = assembly.CreateInstance("CScript_Card")
                    Case TipoScript.AcquisizioneContatoreScheda
                        Script = assembly.CreateInstance("CScript_Card")
                    Case TipoScript.PostSalvataggioScheda
                        Script = assembly.CreateInstance("CScript_Card")
                    Case TipoScript.PreCestinoScheda
                        Script = assembly.CreateInstance("CScript_Card")
                    Case TipoScript.PostCestinoScheda
                        Script = assembly.CreateInstance("CScript_Card")
                    Case TipoScript.PreEliminazioneScheda
                        Script = assembly.CreateInstance("CScript_Card")
                    Case TipoScript.PostEliminazioneScheda
                        Script = assembly.CreateInstance("CScript_Card")
                    Case TipoScript.RipristinoScheda
                        Script = assembly.CreateInstance("CScript_Card")
                    Case TipoScript.PreStampaScheda
                        Script = assembly.CreateInstance("CScript_Card")
                    Case TipoScript.PostStampaScheda
                        Script = assembly.CreateInstance("CScript_Card")
                    Case TipoScript.AzioneScheda
                        Script = assembly.CreateInstance("CScript_Card")
                    Case TipoScript.AzioneStampaScheda
                        Script = assembly.CreateInstance("CScript_Card")
                    Case TipoScript.ChiudiScheda
                        Script = assembly.CreateInstance("CScript_Card")
                    Case TipoScript.ValoreInModificaScheda
                        Script = assembly.CreateInstance("CScript_FieldCard")
                    Case TipoScript.ValoreCambiatoScheda
                        Script = assembly.CreateInstance("CScript_FieldCard")
                    Case TipoScript.AggiuntaRigaTabella
                        Script = assembly.CreateInstance("CScript_Row")
                    Case TipoScript.PreSalvataggioRigaTabella
                        Script = assembly.CreateInstance("CScript_Row")
                    Case TipoScript.AcquisizioneContatoreRiga
                        Script = assembly.CreateInstance("CScript_Row")
                    Case TipoScript.PostSalvataggioRigaTabella
                        Script = assembly.CreateInstance("CScript_Row")
                    Case TipoScript.PreCestinoRitaTabella
                        Script = assembly.CreateInstance("CScript_Row")
                    Case TipoScript.PostCestinoRigaTabella
                        Script = assembly.CreateInstance("CScript_Row")
                    Case TipoScript.RipristinoRigaTabella
                        Script = assembly.CreateInstance("CScript_Row")
                    Case TipoScript.PreEliminazioneRigaTabella
                        Script = assembly.CreateInstance("CScript_Row")
                    Case TipoScript.PostEliminazioneRigaTabella
                        Script = assembly.CreateInstance("CScript_Row")
                    Case TipoScript.AzioneRigaTabella
                        Script = assembly.CreateInstance("CScript_Row")
                    Case TipoScript.ValoreCambiatoRigaTabella
                        Script = assembly.CreateInstance("CScript_FieldRow")
                    Case TipoScript.AperturaDataBase
                        Script = assembly.CreateInstance("CScript_Program")
                    Case TipoScript.AperturaProgramma
                        Script = assembly.CreateInstance("CScript_Program")
                    Case TipoScript.ChiusuraProgramma
                        Script = assembly.CreateInstance("CScript_Program")
                    Case TipoScript.AzioneProgramma
                        Script = assembly.CreateInstance("CScript_Program")
                    Case TipoScript.CreazioneDataBase
                        Script = assembly.CreateInstance("CScript_Program")
                    Case TipoScript.PreArchiviazioneScheda
                        Script = assembly.CreateInstance("CScript_Card")
                    Case TipoScript.PostArchiviazioneScheda
                        Script = assembly.CreateInstance("CScript_Card")
                    ' Row archiving uses its own class name instead of CScript_Row.
                    Case TipoScript.PreArchiviazioneRiga
                        Script = assembly.CreateInstance("CScript_GGUIDRow")
                    Case TipoScript.PostArchiviazioneRiga
                        Script = assembly.CreateInstance("CScript_GGUIDRow")
                    ' New and updated sync data share one class. Sync deletions use a separate one
                    ' further down.
                    Case TipoScript.RicezioneNuoviDatiSync
                        Script = assembly.CreateInstance("CScript_DataSync")
                    Case TipoScript.RicezioneAggiornamentiDatiSync
                        Script = assembly.CreateInstance("CScript_DataSync")
                    Case TipoScript.InizioSincronizzazione
                        Script = assembly.CreateInstance("CScript_Program")
                    Case TipoScript.FineSincronizzazione
                        Script = assembly.CreateInstance("CScript_Program")
                    Case TipoScript.RicezioneEliminazioneDatiSync
                        Script = assembly.CreateInstance("CScript_DeleteSync")
                End Select
                ' A Tipo value not listed above also leaves Script as Nothing with no error set.
                Return Script
            End Using
        Catch ex As Exception
            errore.CodiceErrore = "E305"
            errore.MessaggioErrore = ex.Message
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Questa funzione permette di leggere un file Excel e ritorna la tabella.
    ''' </summary>
    ''' <param name="PercorsoFile">percorso completo del file</param>
    ''' <param name="errore">Ritorna l'errore.</param>
    ''' <param name="ChiaveRicerca">Con questo parametro tralascia tutte quelle righe che non contengono la chiave di ricerca.</param>
    ''' <returns>Ritorna la tabella in formato lista.</returns>
    Public Function LeggiFileExcel(PercorsoFile As String, ByRef errore As CErrore, Optional ChiaveRicerca As String = "") As List(Of Dictionary(Of Integer, Object))
        errore.Reset()
        ' Each dictionary is one row, keyed by zero-based column index.
        Dim Ritorno As New List(Of Dictionary(Of Integer, Object))
        Try
            Dim MioDocumento As New DevExpress.XtraSpreadsheet.SpreadsheetControl
            MioDocumento.LoadDocument(PercorsoFile)
            ' Without a search key every used row of the active sheet is read, from its cell in the
            ' first column.
            Dim Usate As DevExpress.Spreadsheet.CellRange = MioDocumento.ActiveWorksheet.GetUsedRange()
            ' With a search key, every matching cell anywhere in the document yields its whole
            ' row, so a row with two matches appears twice. Without a key, one entry is made per
            ' used row, even when the used range starts right of column A.
            Dim qwe As IEnumerable(Of DevExpress.Spreadsheet.Cell) = If(ChiaveRicerca <> "", MioDocumento.Document.Search(ChiaveRicerca), Enumerable.Range(Usate.TopRowIndex, Usate.RowCount).Select(Function(R) MioDocumento.ActiveWorksheet.Cells(R, 0)))
            For Each CellaRiga As DevExpress.Spreadsheet.Cell In qwe
                Dim RigaElemento = New Dictionary(Of Integer, Object)
                Dim Conta As Integer = 0
                Dim Ciclo As Boolean = True
                ' Cells are read from column 0 to the right until the first empty cell. For
                ' example, A="x", B=5, C empty, D="y" gives {0:"x", 1:5}, and D is never read. A
                ' row whose first cell is empty adds an empty dictionary.
                Do While Ciclo
                    ' GetCellValue takes the column first, then the row. Cells are read from the
                    ' sheet where the match, or the row's first cell, stands.
                    Dim Cella = CType(CellaRiga.Worksheet, DevExpress.Spreadsheet.ExternalWorksheet).GetCellValue(Conta, CellaRiga.RowIndex)
                    If Cella.IsEmpty Then
                        Ciclo = False
                    Else
                        ' A cell of none of these four types adds no entry, but reading goes on,
                        ' so the column keys can have gaps.
                        If Cella.IsText Then RigaElemento.Add(Conta, Cella.TextValue)
                        If Cella.IsNumeric Then RigaElemento.Add(Conta, Cella.NumericValue)
                        If Cella.IsBoolean Then RigaElemento.Add(Conta, Cella.BooleanValue)
                        If Cella.IsDateTime Then RigaElemento.Add(Conta, Cella.DateTimeValue)
                    End If
                    ' The column index moves on for every cell read, so the keys stay equal to the
                    ' real column positions.
                    Conta += 1
                Loop
                Ritorno.Add(RigaElemento)
            Next

            ' The control is disposed only once all rows have been copied out, since the rows hold
            ' plain values and no cell references.
            MioDocumento.Dispose()
            MioDocumento = Nothing
            Return Ritorno
        Catch ex As Exception
            ' On any failure, such as an unreadable file, no partial rows are returned.
            errore.CodiceErrore = "EEXCEL"
            errore.MessaggioErrore = ex.Message
            Return Nothing
        End Try
    End Function

#End Region
End Class
