Friend Class CInviaMail
    ''' <summary>The recipients of the mail.</summary>
    Private ReadOnly Destinatari As New List(Of String)

    Public Sub AddRecipientTo(Indirizzo As String)
        If Not IsNothing(Indirizzo) AndAlso Trim(Indirizzo) <> "" Then Destinatari.Add(Trim(Indirizzo))
    End Sub

    ''' <summary>Opens a new mail to the recipients in the user's mail program, with subject and body.</summary>
    Public Sub SendMailPopup(Oggetto As String, Corpo As String)
        Dim Link As String = "mailto:" & String.Join(",", Destinatari.Select(Function(d) Uri.EscapeDataString(d)))
        Link &= "?subject=" & Uri.EscapeDataString(If(Oggetto, "")) & "&body=" & Uri.EscapeDataString(If(Corpo, ""))
        Process.Start(Link)
    End Sub
End Class
