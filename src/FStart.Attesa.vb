''' <summary>
''' The other names of the wait-window switch (VisualizzaAttesa, FStart.Eventi.vb).
''' </summary>
Partial Friend Class FStart

    Private Const WProgresso As Integer = 1

    ''' <summary>
    ''' SchermataCaricatura, DataBaseSelezionato and Waiting all forward their title and description
    ''' to VisualizzaAttesa, so each of them drives the same wait window: True switches it on and
    ''' False switches it off.
    ''' </summary>
    Private WriteOnly Property SchermataCaricatura(Titolo As String, Descrizione As String) As Boolean
        Set(value As Boolean)
            Me.VisualizzaAttesa(Titolo, Descrizione) = value
        End Set
    End Property

    Private WriteOnly Property DataBaseSelezionato(Titolo As String, Descrizione As String) As Boolean
        Set(value As Boolean)
            Me.VisualizzaAttesa(Titolo, Descrizione) = value
        End Set
    End Property

    ''' <summary>
    ''' Titolo and Descrizione default to empty strings, so a call with only Visibile = False is
    ''' enough to switch the wait window off.
    ''' </summary>
    Private Sub Waiting(Visibile As Boolean, Optional Titolo As String = "", Optional Descrizione As String = "", Optional Stile As Integer = 0)
        Me.VisualizzaAttesa(Titolo, Descrizione) = Visibile
    End Sub

    ''' <summary>The wait window under the name FUnicoLoading.Titolo(..,..) = x.</summary>
    Private Class CAttesa
        ''' <summary>
        ''' CAttesa keeps only the owning form and no state of its own, so an assignment to its
        ''' Titolo property lands on that form's VisualizzaAttesa.
        ''' </summary>
        Private ReadOnly F As FStart
        Public Sub New(F As FStart)
            Me.F = F
        End Sub
        Public WriteOnly Property Titolo(T As String, D As String) As Boolean
            Set(value As Boolean)
                F.VisualizzaAttesa(T, D) = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Each read builds a new CAttesa. Because every instance holds only this form,
    ''' FUnicoLoading.Titolo(t, d) = x always acts on the current form.
    ''' </summary>
    Private ReadOnly Property FUnicoLoading As CAttesa
        Get
            Return New CAttesa(Me)
        End Get
    End Property

End Class
