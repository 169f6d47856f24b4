''' <summary>
''' The program's message box (shown through NT.CBOX): a text, an icon and one to three buttons.
''' Valore holds the button pressed; closing the window without a button gives the answer of
''' the last button (No, Annulla, or Ok when it is the only one).
''' </summary>
Partial Friend Class FMessaggio

    Public Enum TipoPulsanti
        OK = 0
        OKAnnulla = 1
        SINO = 2
        SINOAnnulla = 3
    End Enum

    Public Enum TipoIcona
        Info = 0
        Domanda = 1
        Errore = 2
        Critico = 3
    End Enum

    Public Enum TipoMessaggio
        Ok = 0
        Si = 1
        No = 2
        Annulla = 3
    End Enum

    Public Valore As TipoMessaggio = TipoMessaggio.Ok

    Public Sub New()
        InitializeComponent()
    End Sub

    Public Sub Imposta(ByVal Messaggio As String, ByVal Pulsanti As TipoPulsanti, ByVal Icona As TipoIcona, Optional ByVal TestoPulsante As String = "OK")
        Label1.Text = Messaggio
        Text = MMain.NomeProgramma
        Select Case Icona
            Case TipoIcona.Domanda
                PictureBox1.Image = SystemIcons.Question.ToBitmap
            Case TipoIcona.Errore
                PictureBox1.Image = SystemIcons.Warning.ToBitmap
            Case TipoIcona.Critico
                PictureBox1.Image = SystemIcons.Error.ToBitmap
            Case Else
                PictureBox1.Image = SystemIcons.Information.ToBitmap
        End Select
        ' The buttons flow from the right: Button1 is the last one, the answer of a close by X.
        Select Case Pulsanti
            Case TipoPulsanti.OK
                ImpostaPulsante(Button1, TestoPulsante, TipoMessaggio.Ok)
                Button2.Visible = False
                Button3.Visible = False
                Valore = TipoMessaggio.Ok
            Case TipoPulsanti.OKAnnulla
                ImpostaPulsante(Button1, MMain.NT.TR("CANCEL"), TipoMessaggio.Annulla)
                ImpostaPulsante(Button2, TestoPulsante, TipoMessaggio.Ok)
                Button3.Visible = False
                Valore = TipoMessaggio.Annulla
            Case TipoPulsanti.SINO
                ImpostaPulsante(Button1, MMain.NT.TR("NO"), TipoMessaggio.No)
                ImpostaPulsante(Button2, MMain.NT.TR("YES"), TipoMessaggio.Si)
                Button3.Visible = False
                Valore = TipoMessaggio.No
            Case TipoPulsanti.SINOAnnulla
                ImpostaPulsante(Button1, MMain.NT.TR("CANCEL"), TipoMessaggio.Annulla)
                ImpostaPulsante(Button2, MMain.NT.TR("NO"), TipoMessaggio.No)
                ImpostaPulsante(Button3, MMain.NT.TR("YES"), TipoMessaggio.Si)
                Valore = TipoMessaggio.Annulla
        End Select
        ' The first button from the left gets the focus.
        For Each b As Button In {Button3, Button2, Button1}
            If b.Visible Then
                ActiveControl = b
                Exit For
            End If
        Next
        ' Long texts make the window taller, up to two thirds of the screen.
        Dim Misura As Size = TextRenderer.MeasureText(Messaggio, Label1.Font, New Size(ClientSize.Width - 100, 0), TextFormatFlags.WordBreak)
        Dim Altezza As Integer = Math.Max(170, Misura.Height + 90)
        Altezza = Math.Min(Altezza, CInt(Screen.PrimaryScreen.WorkingArea.Height * 2 / 3))
        ClientSize = New Size(ClientSize.Width, Altezza)
    End Sub

    Private Sub ImpostaPulsante(Pulsante As Button, Testo As String, Risposta As TipoMessaggio)
        Pulsante.Text = Testo
        Pulsante.Tag = Risposta
        Pulsante.Visible = True
    End Sub

    Private Sub Pulsante_Click(sender As Object, e As EventArgs) Handles Button1.Click, Button2.Click, Button3.Click
        Valore = CType(CType(sender, Button).Tag, TipoMessaggio)
        Close()
    End Sub

End Class
