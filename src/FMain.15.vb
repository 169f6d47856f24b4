''' <summary>
''' The other names of the wait-window switch (VisualizzaAttesa, FMain1.vb), and the handler of the
''' main window's pop-up menus.
''' </summary>
Partial Friend Class FMain

    WriteOnly Property MessaggioSotto(Titolo As String, Descrizione As String) As Boolean
        Set(value As Boolean)
            Me.VisualizzaAttesa(Titolo, Descrizione) = value
        End Set
    End Property

    Public Sub AggiornaValore(Titolo As String, Visibile As Boolean)
        Me.VisualizzaAttesa(Titolo, "") = Visibile
    End Sub

    ''' <summary>Runs the command in e.Item.Tag(0) of a main-window pop-up item.</summary>
    Friend Sub PremoBottonePOP(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs)
        Throw New NotImplementedException()
    End Sub

End Class
