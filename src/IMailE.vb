''' <summary>
''' An external mail library (NT.MailEsterna).
''' </summary>
Friend Interface IMailE
End Interface
