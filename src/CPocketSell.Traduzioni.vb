' Handles user-interface localisation and the cleaning of names. Setting Lingua loads two
' translation dictionaries from embedded JSON resources and fills placeholders in them with
' program-wide values from MMain. It also rebuilds the catalogue of script types, whose labels
' come through TR. TR, TRI and TRD look keys up in their dictionaries and fall back to the key
' itself. The remaining functions strip or flag characters in user-supplied names, using the
' RimpiazzaCaratteri map as the list of characters to replace.
Imports DevExpress.XtraEditors
Imports DevExpress.Utils
Imports Newtonsoft.Json
Imports MoonSharp.Interpreter
Imports DevExpress.XtraSplashScreen

Imports Zenrerex.Http

Imports DevExpress.Map

Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraRichEdit.Commands
Imports DevExpress.XtraGrid
Imports DevExpress.XtraReports.UI
Imports Zenrerex.CServerSync
Imports DevExpress.XtraGauges.Core.Model
Imports System.Net.Http
Imports Microsoft.Web.WebView2.WinForms
Imports Microsoft.Web.WebView2.Core

Imports DevExpress.XtraGrid.Columns
Imports DevExpress.Skins
Imports DevExpress.XtraDiagram.Model.Validation

Imports TXTextControl
Imports DevExpress.XtraRichEdit
Imports DevExpress.XtraSpreadsheet.Model
Imports DevExpress.Data.Filtering.Helpers

Imports DoExpServer
Imports System.Deployment.Application

Partial Friend Class CPocketSell

    ''' <summary>
    ''' Each assignment reloads and reparses both dictionaries and rebuilds ListaTipiScript, even
    ''' when the value is unchanged.
    ''' </summary>
    Public Property Lingua As String
        Get
            Return _Lingua
        End Get
        Set(value As String)
            _Lingua = value

            ' In debug mode every language pair is deserialized in turn, each assignment
            ' overwriting the previous one, so every language's JSON gets parsed; the selection
            ' below then sets the dictionaries that are actually kept.
            If MMain.DebugMode Then
                Traduzioni = JsonConvert.DeserializeObject(Of Dictionary(Of String, String))(My.Resources.Resources.IT)
                TraduzioniInterne = JsonConvert.DeserializeObject(Of Dictionary(Of String, String))(My.Resources.IT)
                Traduzioni = JsonConvert.DeserializeObject(Of Dictionary(Of String, String))(My.Resources.Resources.RO)
                TraduzioniInterne = JsonConvert.DeserializeObject(Of Dictionary(Of String, String))(My.Resources.RO)
                Traduzioni = JsonConvert.DeserializeObject(Of Dictionary(Of String, String))(My.Resources.Resources.ES)
                TraduzioniInterne = JsonConvert.DeserializeObject(Of Dictionary(Of String, String))(My.Resources.ES)
                Traduzioni = JsonConvert.DeserializeObject(Of Dictionary(Of String, String))(My.Resources.Resources.EN)
                TraduzioniInterne = JsonConvert.DeserializeObject(Of Dictionary(Of String, String))(My.Resources.EN)
                Traduzioni = JsonConvert.DeserializeObject(Of Dictionary(Of String, String))(My.Resources.Resources.FR)
                TraduzioniInterne = JsonConvert.DeserializeObject(Of Dictionary(Of String, String))(My.Resources.FR)
            End If

            ' The comparison ignores case through LCase, and any value other than it, ro, es or
            ' fr, including an empty one, falls through to English. Traduzioni comes from the
            ' My.Resources.Resources set and TraduzioniInterne from the plain My.Resources set.
            If LCase(_Lingua) = "it" Then
                Traduzioni = JsonConvert.DeserializeObject(Of Dictionary(Of String, String))(My.Resources.Resources.IT)
                TraduzioniInterne = JsonConvert.DeserializeObject(Of Dictionary(Of String, String))(My.Resources.IT)
            ElseIf LCase(_Lingua) = "ro" Then
                Traduzioni = JsonConvert.DeserializeObject(Of Dictionary(Of String, String))(My.Resources.Resources.RO)
                TraduzioniInterne = JsonConvert.DeserializeObject(Of Dictionary(Of String, String))(My.Resources.RO)
            ElseIf LCase(_Lingua) = "es" Then
                Traduzioni = JsonConvert.DeserializeObject(Of Dictionary(Of String, String))(My.Resources.Resources.ES)
                TraduzioniInterne = JsonConvert.DeserializeObject(Of Dictionary(Of String, String))(My.Resources.ES)
            ElseIf LCase(_Lingua) = "fr" Then
                Traduzioni = JsonConvert.DeserializeObject(Of Dictionary(Of String, String))(My.Resources.Resources.FR)
                TraduzioniInterne = JsonConvert.DeserializeObject(Of Dictionary(Of String, String))(My.Resources.FR)
            Else
                Traduzioni = JsonConvert.DeserializeObject(Of Dictionary(Of String, String))(My.Resources.Resources.EN)
                TraduzioniInterne = JsonConvert.DeserializeObject(Of Dictionary(Of String, String))(My.Resources.EN)
            End If

            ' The keys are copied into a new list before the loop because writing a value through
            ' the indexer while enumerating the dictionary's own Keys collection would invalidate
            ' that enumerator.
            For Each Chiave As String In New List(Of String)(TraduzioniInterne.Keys)
                ' *n* becomes the package extension in lower case and *N* becomes it in upper
                ' case.
                TraduzioniInterne(Chiave) = Replace(TraduzioniInterne(Chiave), "*n*", LCase(MMain.EstensionePacchetto))
                TraduzioniInterne(Chiave) = Replace(TraduzioniInterne(Chiave), "*N*", UCase(MMain.EstensionePacchetto))

                Dim ChiaveMaiuscola As String = ""
                ' The placeholders *I*, *II*, *III* and *IIII* put the first 1 to 4 letters of
                ' NomeProgramma in upper case and the rest in lower case; for "pocket", *I* gives
                ' "Pocket" and *III* gives "POCket". For a name shorter than four letters the
                ' longer placeholders are left in the text unchanged, since ChiaveMaiuscola stops
                ' growing.
                For I As Integer = 1 To 4
                    If I <= MMain.NomeProgramma.Length Then
                        ChiaveMaiuscola += "I"

                        Dim Sostituzione As String = UCase(Mid(MMain.NomeProgramma, 1, I)) & LCase(Mid(MMain.NomeProgramma, I + 1))
                        TraduzioniInterne(Chiave) = Replace(TraduzioniInterne(Chiave), "*" & ChiaveMaiuscola & "*", Sostituzione)
                    End If
                Next
            Next

            ' Traduzioni gets a different placeholder set from TraduzioniInterne: *n* plus the
            ' distributor and the two abbreviations, but not *N* or the *I* family.
            For Each Chiave As String In New List(Of String)(Traduzioni.Keys)
                Traduzioni(Chiave) = Replace(Traduzioni(Chiave), "*n*", LCase(MMain.EstensionePacchetto))
                Traduzioni(Chiave) = Replace(Traduzioni(Chiave), "*D*", MMain.Distributore)
                Traduzioni(Chiave) = Replace(Traduzioni(Chiave), "*SA*", MMain.SiglaAccount)
                Traduzioni(Chiave) = Replace(Traduzioni(Chiave), "*SP*", MMain.SiglaProgramma)
            Next

            ' The catalogue is emptied first so that each language change rebuilds it with freshly
            ' translated labels. Each entry holds the enum value, its label from TR, and a scope
            ' of "Scheda", "Tabella" or "Programma". The numeric keys are not in insertion order:
            ' 41 is added between 12 and 13, and 46 is never used.
            ListaTipiScript.Clear()
            ListaTipiScript.Add(0, {TipoScript.Nessuno, TR("NOTHINGA"), "Nessuno"})
            ListaTipiScript.Add(1, {TipoScript.NuovaScheda, TR("NEWCARD"), "Scheda"})
            ListaTipiScript.Add(2, {TipoScript.ApriScheda, TR("OPENCARD"), "Scheda"})
            ListaTipiScript.Add(3, {TipoScript.PreSalvataggioScheda, TR("PRESAVECARD"), "Scheda"})
            ListaTipiScript.Add(4, {TipoScript.PostSalvataggioScheda, TR("POSTSAVECARD"), "Scheda"})
            ListaTipiScript.Add(5, {TipoScript.PreCestinoScheda, TR("PREGARBCARD"), "Scheda"})
            ListaTipiScript.Add(6, {TipoScript.PostCestinoScheda, TR("POSTGARBCARD"), "Scheda"})
            ListaTipiScript.Add(7, {TipoScript.RipristinoScheda, TR("RESTORECARD"), "Scheda"})
            ListaTipiScript.Add(8, {TipoScript.PreEliminazioneScheda, TR("PREDELCARD"), "Scheda"})
            ListaTipiScript.Add(9, {TipoScript.PostEliminazioneScheda, TR("POSTDELCARD"), "Scheda"})
            ListaTipiScript.Add(10, {TipoScript.PreStampaScheda, TR("PREPRINTCARD"), "Scheda"})
            ListaTipiScript.Add(11, {TipoScript.PostStampaScheda, TR("POSTPRINTCARD"), "Scheda"})
            ListaTipiScript.Add(12, {TipoScript.AzioneScheda, TR("ACTIONONCARD"), "Scheda"})
            ListaTipiScript.Add(41, {TipoScript.AzioneStampaScheda, TR("PRINTER"), "Scheda"})
            ListaTipiScript.Add(13, {TipoScript.ChiudiScheda, TR("CLOSECAR"), "Scheda"})
            ListaTipiScript.Add(14, {TipoScript.ValoreInModificaScheda, TR("VALINMODCARD"), "Scheda"})
            ListaTipiScript.Add(15, {TipoScript.ValoreCambiatoScheda, TR("VALMODCARD"), "Scheda"})
            ListaTipiScript.Add(16, {TipoScript.AggiuntaRigaTabella, TR("ADDROWONTABLE"), "Tabella"})
            ListaTipiScript.Add(17, {TipoScript.PreSalvataggioRigaTabella, TR("PRESAVEROWTABLE"), "Tabella"})
            ListaTipiScript.Add(18, {TipoScript.PostSalvataggioRigaTabella, TR("POSTSAVEROWTABLE"), "Tabella"})
            ListaTipiScript.Add(19, {TipoScript.PreCestinoRitaTabella, TR("PREGARROWTABLE"), "Tabella"})
            ListaTipiScript.Add(20, {TipoScript.PostCestinoRigaTabella, TR("POSTGARROWTABLE"), "Tabella"})
            ListaTipiScript.Add(21, {TipoScript.RipristinoRigaTabella, TR("RESTOREROWTABLE"), "Tabella"})
            ListaTipiScript.Add(22, {TipoScript.PreEliminazioneRigaTabella, TR("PREDELROWTABLE"), "Tabella"})
            ListaTipiScript.Add(23, {TipoScript.PostEliminazioneRigaTabella, TR("POSTDELROWTABLE"), "Tabella"})
            ListaTipiScript.Add(24, {TipoScript.AzioneRigaTabella, TR("ACTIONONROWTABLE"), "Tabella"})
            ListaTipiScript.Add(25, {TipoScript.ValoreCambiatoRigaTabella, TR("VALUECHANGEONROWTABLE"), "Tabella"})
            ListaTipiScript.Add(26, {TipoScript.AperturaDataBase, TR("SCRIPTOPENDB"), "Programma"})
            ListaTipiScript.Add(27, {TipoScript.AperturaProgramma, TR("SCRIPTOPENPROG"), "Programma"})
            ListaTipiScript.Add(28, {TipoScript.ChiusuraProgramma, TR("SCRIPTCLOSEPROG"), "Programma"})
            ListaTipiScript.Add(29, {TipoScript.AzioneProgramma, TR("SCRIPTACTIONPROG"), "Programma"})
            ListaTipiScript.Add(30, {TipoScript.PreArchiviazioneScheda, TR("PREARCCARD"), "Scheda"})
            ListaTipiScript.Add(31, {TipoScript.PostArchiviazioneScheda, TR("POSTARCCARD"), "Scheda"})
            ListaTipiScript.Add(32, {TipoScript.PreArchiviazioneRiga, TR("PREARCROW"), "Tabella"})
            ListaTipiScript.Add(33, {TipoScript.PostArchiviazioneRiga, TR("POSTARCROW"), "Tabella"})
            ListaTipiScript.Add(34, {TipoScript.RicezioneNuoviDatiSync, TR("RECEIVNEWDATASYNC"), "Programma"})
            ListaTipiScript.Add(35, {TipoScript.RicezioneAggiornamentiDatiSync, TR("RECEIVUPDATASYNC"), "Programma"})
            ListaTipiScript.Add(36, {TipoScript.InizioSincronizzazione, TR("SCSTARTSYNC"), "Programma"})
            ListaTipiScript.Add(37, {TipoScript.FineSincronizzazione, TR("SCENDSYNC"), "Programma"})
            ListaTipiScript.Add(38, {TipoScript.RicezioneEliminazioneDatiSync, TR("DELETEDATASYNC"), "Programma"})
            ListaTipiScript.Add(39, {TipoScript.AcquisizioneContatoreScheda, TR("RECEIVCOUNTERCARD"), "Scheda"})
            ListaTipiScript.Add(40, {TipoScript.AcquisizioneContatoreRiga, TR("RECEIVCOUNTERTROW"), "Tabella"})
            ListaTipiScript.Add(42, {TipoScript.PreStampaRiga, TR("PREPRINTROW"), "Tabella"})
            ListaTipiScript.Add(43, {TipoScript.PostStampaRiga, TR("POSTPRINTROW"), "Tabella"})
            ListaTipiScript.Add(44, {TipoScript.PulsanteScheda, TR("BUTTONFORM"), "Scheda"})
            ListaTipiScript.Add(45, {TipoScript.PulsanteProgramma, TR("BUTTONPROGRAM"), "Programma"})
            ListaTipiScript.Add(47, {TipoScript.ImportazioneDati, TR("SCRIPTIMPORTDATA"), "Programma"})
            ListaTipiScript.Add(48, {TipoScript.SuSezione, TR("ONSECTION"), "Programma"})
            ListaTipiScript.Add(49, {TipoScript.Funzione, TR("FUNCTION"), "Programma"})
            ListaTipiScript.Add(50, {TipoScript.CreazioneDataBase, TR("CREATEDATABASE"), "Programma"})
        End Set
    End Property

    ''' <summary>
    ''' Translates data-base strings and returns the key unchanged when the key is empty, when
    ''' TraduzioniDataBase is Nothing, when the key is missing, or when its stored value is empty.
    ''' An entry with an empty value therefore never blanks a label.
    ''' </summary>
    Function TRD(Chiave As String) As String
        If Chiave = "" Then Return Chiave
        If IsNothing(TraduzioniDataBase) Then Return Chiave

        If TraduzioniDataBase.ContainsKey(Chiave) AndAlso TraduzioniDataBase(Chiave) <> "" Then
            Return TraduzioniDataBase(Chiave)
        Else
            Return Chiave
        End If

    End Function

    ''' <summary>
    ''' Returns the placeholder-expanded internal text, or the key itself when it is absent. Unlike
    ''' TRD, it has no Nothing guard and returns an empty stored value as it is, so it relies on
    ''' TraduzioniInterne having been assigned, as the Lingua setter does.
    ''' </summary>
    Function TRI(Chiave As String) As String
        If TraduzioniInterne.ContainsKey(Chiave) Then
            Return TraduzioniInterne(Chiave)
        Else
            Return Chiave
        End If

    End Function

    ''' <summary>
    ''' Has the same fallback as TRI, but over Traduzioni; ListaTipiScript labels are built through
    ''' this function.
    ''' </summary>
    Function TR(Chiave As String) As String
        If Traduzioni.ContainsKey(Chiave) Then
            Return Traduzioni(Chiave)
        Else
            Return Chiave
        End If
    End Function

    ''' <summary>
    ''' Removes only backslashes and forward slashes, so "a/b\c" becomes "abc"; all other characters
    ''' are left as they are.
    ''' </summary>
    Function RimpiazzaCaratteriNomeFile(Stringa As String) As String
        If Stringa = "" Then Return Stringa

        Stringa = Replace(Replace(Stringa, "\", ""), "/", "")
        Return Stringa
    End Function

    ''' <summary>
    ''' Spaces and hyphens become underscores first, then each RimpiazzaCaratteri key is replaced by
    ''' its value, and finally everything is lower-cased, so "Nome Cliente-2" becomes
    ''' "nome_cliente_2" if no map key occurs in it. The replacements follow the dictionary's key
    ''' order, so text produced by one replacement can still be matched by a later key.
    ''' </summary>
    Function RimpiazzaCaratteriVietati(Stringa As String) As String
        If Stringa = "" Then Return Stringa

        Dim Chiavi As New List(Of String)(RimpiazzaCaratteri.Keys)

        Stringa = Replace(Stringa, " ", "_")
        Stringa = Replace(Stringa, "-", "_")

        For Each Chiave As String In Chiavi
            ' The "_" key is skipped so that the underscores just produced from spaces and hyphens
            ' are not rewritten again.
            If Chiave = "_" Then Continue For

            Stringa = Replace(Stringa, Chiave, RimpiazzaCaratteri(Chiave))
        Next

        Stringa = LCase(Stringa)
        Return Stringa
    End Function

    ''' <summary>
    ''' Flags a name as forbidden when its first character is numeric, when it contains a space, or
    ''' when any RimpiazzaCaratteri key occurs in it. An empty string passes all three checks and
    ''' yields False.
    ''' </summary>
    Function IsCaratteriVietati(Stringa As String) As Boolean
        Dim Vietato As Boolean = False

        ' A leading digit returns at once; the other checks only set the flag, and the key loop
        ' always runs to the end.
        If IsNumeric(Mid(Stringa, 1, 1)) Then Return True

        If InStr(Stringa, " ") > 0 Then Vietato = True

        Dim Chiavi As New List(Of String)(RimpiazzaCaratteri.Keys)
        ' Here the "_" key is not skipped, so if RimpiazzaCaratteri contains "_", a name
        ' containing an underscore counts as forbidden even after RimpiazzaCaratteriVietati has
        ' produced it.
        For Each Chiave As String In Chiavi
            If InStr(Stringa, Chiave) > 0 Then Vietato = True
        Next

        Return Vietato
    End Function

End Class
