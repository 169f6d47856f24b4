Partial Friend Class CBoxSTReport

    ''' <summary>
    ''' Forgets the row under the pointer after the rows shown change (search or pick), so no row
    ''' keeps the hover colour for a handle that now points at another row.
    ''' </summary>
    Private Sub CancelSelection()
        HotTrackRow = Integer.MinValue
    End Sub

End Class
