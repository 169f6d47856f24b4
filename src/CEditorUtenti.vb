' A user-management control that puts localized captions on a permissions tree and a user grid,
' and checks the input of new-user and password dialogs against the rows already in
' CTabella1.TabellaDati. Each checker reads the dialog's fields through F.Valore and stops at the
' first failure. On a failure it shows a translated error through FM.VisualizzaErrore and sets
' F.ValoriControllati to False, so the caller knows to reject the input. MODATT exposes the grid's
' modified state through IOpzioni.
Imports DevExpress.XtraTreeList.Nodes

Partial Class CEditorUtenti
    Inherits System.Windows.Forms.UserControl
    Implements IOpzioni

#Region "Variabili Membro di CEditorUtenti"

    Private ElencoNodi As New List(Of Object())

#End Region

#Region "Proprietà Esterne"
    Private ValoreNodoPermesso As Double = 0
    ''' <summary>
    ''' These uppercase labels are built once, when the control is created, from the current NT.TR
    ''' translations. A later change of language does not update them.
    ''' </summary>
    Private ValoreSI As String = UCase(NT.TR("YES"))
    Private ValoreNO As String = UCase(NT.TR("NO"))
    Private ValoreParziale As String = UCase(NT.TR("PARTIAL"))
    Private ValoreSIParziale As String = UCase(NT.TR("YES") & " (" & NT.TR("PARTIAL") & ")")
    Private ValoreNOParziale As String = UCase(NT.TR("NO") & " (" & NT.TR("PARTIAL") & ")")
    ''' <summary>
    ''' Mirrors CTabella1.MODATT, so the IOpzioni caller sees pending grid changes as changes of
    ''' this control.
    ''' </summary>
    Public ReadOnly Property MODATT() As Boolean Implements IOpzioni.MODATT
        Get
            If CTabella1.MODATT = True Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property
#End Region

    Public Sub New()
        MyBase.New()

        ' Chiamata richiesta da Progettazione Windows Form.
        InitializeComponent()

        ' Aggiungere il codice di inizializzazione dopo la chiamata a InitializeComponent
        Me.BackColor = NT.ColoreSfondo
        CTabella1.Sfondo = NT.ColoreSfondo
        CTabella1.AbilitaValueChanging() = True
        ' Every visible caption goes through NT.TR, so the tree and its seven columns follow the
        ' application language.
        Albero.Caption = NT.TR("PERMITS")
        TreeListColumn1.Caption = NT.TR("TABLES")
        TreeListColumn2.Caption = NT.TR("DISPLAYABLE")
        TreeListColumn3.Caption = NT.TR("EDITABLE")
        TreeListColumn4.Caption = NT.TR("ELIMINATED")
        TreeListColumn5.Caption = NT.TR("SYNCFORALL")
        TreeListColumn6.Caption = NT.TR("TABLESYNCSEL")
        TreeListColumn7.Caption = NT.TR("SCRIPTS")
        PictureBox1.Image = My.Resources.Resources.risk_128

        Label1.Text = NT.TR("ALLERTPERUSER")
    End Sub

    ''' <summary>
    ''' Verifica che username, cognome utente e iniziali non siano già presenti in tabella utenti e se corrispondano tra loro (es: user1 = User1)
    ''' </summary>
    ''' <param name="F">File di parametri maschera creata</param>
    ''' <remarks>Questo metodo viene chiamato con l'azione --controllanuovoutentecloud#nome--</remarks>
    Public Sub ControllaNuovoUtenteCloud(F As FSceltaSuVGriglia)
        ' NOME2 is treated as the surname and INIZIALI as the initials throughout the checks
        ' below.
        Dim Nome As String = F.Valore("NOME")
        Dim Cognome As String = F.Valore("NOME2")
        Dim Iniziali As String = F.Valore("INIZIALI")

        'check sui dati
        F.ValoriControllati = True

        ' ValoriControllati was already set to True, so input that passes every check needs no
        ' further assignment.
        If Nome = "" Then
            FM.VisualizzaErrore(NT.TR(""))
            F.ValoriControllati = False
            Exit Sub
        End If
        ' This loop compares usernames exactly, so only an identical username gets USERALREADYEX.
        ' A difference in case only, such as an existing "user1" and a new "User1", passes here.
        ' It is then caught by the uppercase list below as DUPUSER.
        For Each riga As DataRow In CTabella1.TabellaDati.Rows
            If riga.Item("username") = Nome Then
                FM.VisualizzaErrore(NT.TR("USERALREADYEX"))
                F.ValoriControllati = False
                Exit Sub
            End If
        Next

        ' Collects the uppercased username, initials and surname of every existing row. Empty
        ' initials and surnames are left out, so an empty field in the dialog does not match them.
        Dim ElencoUsername As New List(Of String)
        For Each riga As DataRow In CTabella1.TabellaDati.Rows
            ElencoUsername.Add(UCase(riga.Item("username")))
            If riga.Item("iniziali_utente") <> "" Then
                ElencoUsername.Add(UCase(riga.Item("iniziali_utente")))
            End If
            If riga.Item("nome_utente") <> "" Then
                ElencoUsername.Add(UCase(riga.Item("nome_utente")))
            End If
        Next
        ' Nome is known to be non-empty here, so an empty surname or empty initials cannot equal
        ' it.
        If UCase(Nome) = UCase(Cognome) Or UCase(Nome) = UCase(Iniziali) Then
            FM.VisualizzaErrore(NT.TR("DUPUSER"))
            F.ValoriControllati = False
            Exit Sub
        End If
        ' Surname and initials are compared only when both are filled in, so two empty fields are
        ' not counted as a duplicate.
        If Iniziali <> "" And Cognome <> "" Then
            If UCase(Cognome) = UCase(Iniziali) Then
                FM.VisualizzaErrore(NT.TR("DUPUSER"))
                F.ValoriControllati = False
                Exit Sub
            End If
        End If
        If ElencoUsername.Contains(UCase(Nome)) Or ElencoUsername.Contains(UCase(Cognome)) Or ElencoUsername.Contains(UCase(Iniziali)) Then
            FM.VisualizzaErrore(NT.TR("DUPUSER"))
            F.ValoriControllati = False
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Verifica che le due password inserite in maschera coincidano ed effettua il check del formato
    ''' </summary>
    ''' <param name="F">File di parametri maschera creata</param>
    ''' <remarks>Questo metodo viene chiamato con l'azione --controllanuovapassword#P1,P2,vecchiapassword--</remarks>
    Public Sub ControllaNuovaPassword(ByVal F As FSceltaSuVGriglia)
        Dim p1 As String = F.Valore("P1")
        Dim p2 As String = F.Valore("P2")
        Dim vecchiaPass As String = F.Valore("P3")

        ' The old password is accepted if it equals SuperPassword or WhiteLabelPassword. Otherwise
        ' it must be non-empty and verified by NT.ControllaPassWordPHP against the stored
        ' NT.Sistema.PassWordUtente.
        If (vecchiaPass <> SuperPassword And vecchiaPass <> WhiteLabelPassword) AndAlso
           (vecchiaPass = "" Or Not NT.ControllaPassWordPHP(vecchiaPass, NT.Sistema.PassWordUtente)) Then
            FM.VisualizzaErrore(NT.TR("INCORACTUALPASS"))
            F.ValoriControllati = False
            Exit Sub
        End If
        If p1 = "" Then
            FM.VisualizzaErrore(NT.TR("INSERTPASSWORDUSER"))
            F.ValoriControllati = False
            Exit Sub
        ElseIf p1 <> p2 Then
            FM.VisualizzaErrore(NT.TR("NOMATCHPASSWORD"))
            F.ValoriControllati = False
            Exit Sub
        Else
            ' ValoriControllati becomes True only here, after the old password is accepted and
            ' both new entries match.
            F.ValoriControllati = True
        End If
    End Sub

    ''' <summary>
    ''' Verifica che username, cognome utente ed iniziali non siano già presenti in tabella utenti e siano tra loro differenti (e.g: user1 &lt;&gt; User1)
    ''' </summary>
    ''' <param name="F">File di parametri maschera creata</param>
    ''' <remarks>Questo metodo viene chiamato con l'azione --controllanuovoutentelocale#nome--</remarks>
    Public Sub ControllaNuovoUtenteLocale(F As FSceltaSuVGriglia)
        ' The username is lowercased before any check, so the name that is checked is the
        ' lowercase form.
        Dim Utente As String = LCase(F.Valore("NOME"))
        Dim Cognome As String = F.Valore("NOME2")
        Dim Iniziali As String = F.Valore("INIZIALI")

        'check sui dati
        If Utente = "" Then
            FM.VisualizzaErrore(NT.TR("INSERTNAMENEWUSER"))
            F.ValoriControllati = False
            Exit Sub
        End If

        If NT.IsCaratteriVietati(Utente) Then
            FM.VisualizzaErrore(NT.TR("WRONGCHARUSERNAME"))
            F.ValoriControllati = False
            Exit Sub
        End If

        ' Closes and posts any cell still being edited in the grid, so the rows scanned below
        ' include that pending change.
        CTabella1.VistaGriglia.CloseEditor()
        CTabella1.VistaGriglia.PostEditor()

        For Each riga As DataRow In CTabella1.TabellaDati.Rows
            ' Unlike the cloud check, this comparison ignores case, so "User1" against an existing
            ' "user1" gets USERALREADYEX.
            If UCase(riga.Item("username")) = UCase(Utente) Then
                FM.VisualizzaErrore(NT.TR("USERALREADYEX"))
                F.ValoriControllati = False
                Exit Sub
            End If
        Next
        Dim ElencoUsername As New List(Of String)
        For Each riga As DataRow In CTabella1.TabellaDati.Rows
            ElencoUsername.Add(UCase(riga.Item("username")))
            If riga.Item("iniziali_utente") <> "" Then
                ElencoUsername.Add(UCase(riga.Item("iniziali_utente")))
            End If
            If riga.Item("nome_utente") <> "" Then
                ElencoUsername.Add(UCase(riga.Item("nome_utente")))
            End If
        Next
        If UCase(Utente) = UCase(Cognome) Or UCase(Utente) = UCase(Iniziali) Then
            FM.VisualizzaErrore(NT.TR("DUPUSER"))
            F.ValoriControllati = False
            Exit Sub
        End If
        If Iniziali <> "" And Cognome <> "" Then
            If UCase(Cognome) = UCase(Iniziali) Then
                FM.VisualizzaErrore(NT.TR("DUPUSER"))
                F.ValoriControllati = False
                Exit Sub
            End If
        End If

        If ElencoUsername.Contains(UCase(Utente)) Or ElencoUsername.Contains(UCase(Cognome)) Or ElencoUsername.Contains(UCase(Iniziali)) Then
            FM.VisualizzaErrore(NT.TR("DUPUSER"))
            F.ValoriControllati = False
            Exit Sub
        End If

        'Controlla password
        Dim P1 As String = F.Valore("P1")
        Dim P2 As String = F.Valore("P2")
        If P1 = "" Then
            FM.VisualizzaErrore(NT.TR("INSERTPASSWORDUSER"))
            F.ValoriControllati = False
            Exit Sub
        ElseIf P1 <> P2 Then
            FM.VisualizzaErrore(NT.TR("NOMATCHPASSWORD"))
            F.ValoriControllati = False
            Exit Sub
        Else
            F.ValoriControllati = True
        End If
    End Sub

End Class
