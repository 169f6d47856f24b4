Partial Friend Class FCampo
    ''' <summary>The table a new field is created in.</summary>
    Public NomeTabella As String = ""
    ''' <summary>The field edited (its parameters), or the new field once it is created.</summary>
    Public Campo As CDati.CCampo = Nothing
    ''' <summary>True when the window closed with a valid field.</summary>
    Public CampoCorretto As Boolean = False

    ''' <summary>The text styles of row11, by TF value: 0 regular, 1 bold, 2 italic.</summary>
    Private ReadOnly Stili As String() = {"REGULAR", "BOLD", "ITALIC"}

    Public Sub New()
        InitializeComponent()
        Me.BackColor = MMain.NT.ColoreSfondo
        SimpleButton1.Text = MMain.NT.TR("CREATEFIELD")
        SimpleButton2.Text = MMain.NT.TR("OK")
        row.Properties.Caption = MMain.NT.TR("TABLE")
        rowNome.Properties.Caption = MMain.NT.TR("FIELDNAME")
        rowEtichetta.Properties.Caption = MMain.NT.TR("LABELFIELD")
        rowTipo.Properties.Caption = MMain.NT.TR("TYPE")
        row11.Properties.Caption = MMain.NT.TR("TEXTSTYLE")
        row12.Properties.Caption = MMain.NT.TR("REQUIRED")
        For Each Nome As String In [Enum].GetNames(GetType(CDati.TipoCampo))
            ComboTipo.Items.Add(Nome)
        Next
        For Each Chiave As String In Stili
            ComboStile.Items.Add(MMain.NT.TR(Chiave))
        Next
    End Sub

    ''' <summary>
    ''' A new field (Campo Nothing) gets its table, an empty name and label and the Testo type; an
    ''' existing one shows its name and type read-only, its label, text style and required flag.
    ''' </summary>
    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        If IsNothing(Campo) Then
            row.Properties.Value = NomeTabella
            rowTipo.Properties.Value = CDati.TipoCampo.Testo.ToString
            row11.Properties.Value = MMain.NT.TR(Stili(0))
            row12.Properties.Value = False
        Else
            row.Properties.Value = Campo.NomeTabella
            row.Properties.ReadOnly = True
            rowNome.Properties.Value = Campo.NomeCampo
            rowNome.Properties.ReadOnly = True
            rowEtichetta.Properties.Value = Campo.EtichettaCampo
            rowTipo.Properties.Value = Campo.TipoCampo.ToString
            rowTipo.Properties.ReadOnly = True
            Dim TF As Integer = 0
            If Campo.Stile.ContainsKey("TF") Then TF = CInt(Campo.Stile("TF"))
            If TF < 0 Or TF >= Stili.Length Then TF = 0
            row11.Properties.Value = MMain.NT.TR(Stili(TF))
            row12.Properties.Value = Campo.Obbligatorio
        End If
    End Sub

    Private Function Testo(Riga As DevExpress.XtraVerticalGrid.Rows.EditorRow) As String
        If IsNothing(Riga.Properties.Value) OrElse IsDBNull(Riga.Properties.Value) Then Return ""
        Return Trim(CStr(Riga.Properties.Value))
    End Function

    ''' <summary>
    ''' Checks the rows and writes them into Campo, then closes. A new field needs a free, valid
    ''' name; it takes its table's permissions and the default field colours.
    ''' </summary>
    Private Sub SimpleButton_Click(sender As Object, e As EventArgs) Handles SimpleButton1.Click, SimpleButton2.Click
        VGridControl1.CloseEditor()
        VGridControl1.PostEditor()
        Dim TF As Integer = Math.Max(0, Array.IndexOf(Stili.Select(Function(s) MMain.NT.TR(s)).ToArray, Testo(row11)))
        If IsNothing(Campo) Then
            Dim Nome As String = Testo(rowNome)
            If Nome = "" OrElse MMain.NT.IsCaratteriVietati(Nome) Then
                MMain.NT.CBOX(MMain.NT.TR("INSERTFIELDNAME"), FMessaggio.TipoPulsanti.OK, FMessaggio.TipoIcona.Errore)
                Exit Sub
            End If
            If Not IsNothing(MMain.DB.CreaCCampo(MMain.NT.Sistema, NomeTabella, Nome)) Then
                MMain.NT.CBOX(MMain.NT.TR("FIELDEXIST"), FMessaggio.TipoPulsanti.OK, FMessaggio.TipoIcona.Errore)
                Exit Sub
            End If
            Dim Tipo As CDati.TipoCampo = CType([Enum].Parse(GetType(CDati.TipoCampo), Testo(rowTipo)), CDati.TipoCampo)
            Campo = New CDati.CCampo(Nome, Testo(rowEtichetta), Tipo)
            Campo.NomeTabella = NomeTabella
            Dim TabellaDB As CDati.CTabellaDB = MMain.DB.CreaCTabellaDB(MMain.NT.Sistema, NomeTabella)
            If Not IsNothing(TabellaDB) Then
                Campo.Visualizzabile = TabellaDB.Visualizzabile
                Campo.Editabile = TabellaDB.Editabile
                Campo.Eliminabile = TabellaDB.Eliminabile
            End If
            Campo.Stile("CDS") = MMain.NT.ColoreSfondoCampo.ToArgb
            Campo.Stile("CDT") = MMain.NT.ColoreTestoCampo.ToArgb
            Campo.Stile("CTE") = MMain.NT.ColoreEtichettaCampo.ToArgb
            Campo.Stile("L") = CInt(Campo.Larghezza)
        Else
            Campo.EtichettaCampo = Testo(rowEtichetta)
        End If
        Campo.Stile("TF") = TF
        Campo.Obbligatorio = (Testo(row12) <> "" AndAlso CBool(row12.Properties.Value))
        CampoCorretto = True
        Close()
    End Sub
End Class
