Imports System.Reflection

''' <summary>What a user does with the mouse, for the tests of the windows.</summary>
Module Utente

    ''' <summary>Clicks a button of a nav bar where the bar shows it.</summary>
    Sub Clicca(Barra As DevExpress.XtraBars.Navigation.TileNavPane, Bottone As DevExpress.XtraBars.Navigation.NavButton)
        For X As Integer = 0 To Barra.Width - 1 Step 4
            Dim Punto As New Point(X, Barra.Height \ 2)
            Dim Colpo = Barra.ViewInfo.CalcHitInfo(Punto)
            If Colpo.InButton AndAlso Colpo.ButtonInfo.Button Is Bottone Then
                Dim Evento As MethodInfo = GetType(Control).GetMethod("OnMouseClick", BindingFlags.Instance Or BindingFlags.NonPublic)
                Evento.Invoke(Barra, {New MouseEventArgs(MouseButtons.Left, 1, X, Punto.Y, 0)})
                Application.DoEvents()
                Return
            End If
        Next
        Throw New InvalidOperationException("button not shown")
    End Sub

End Module
