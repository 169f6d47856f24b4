Partial Friend Class FUnicoLoading
    ''' <summary>The one loading window shown, if any.</summary>
    Private Shared Finestra As FUnicoLoading = Nothing

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' True shows the single loading window (made when missing) with a title and a description;
    ''' False closes it.
    ''' </summary>
    Public Shared WriteOnly Property Titolo(Testo As String, Descrizione As String) As Boolean
        Set(value As Boolean)
            If value Then
                If IsNothing(Finestra) OrElse Finestra.IsDisposed Then
                    Finestra = New FUnicoLoading
                    Finestra.Show()
                End If
                Finestra.ProgressPanel1.Caption = Testo
                Finestra.ProgressPanel1.Description = Descrizione
                Finestra.Refresh()
            Else
                If Not IsNothing(Finestra) AndAlso Not Finestra.IsDisposed Then Finestra.Close()
                Finestra = Nothing
            End If
        End Set
    End Property
End Class
