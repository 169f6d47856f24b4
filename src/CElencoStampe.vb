Partial Friend Class CElencoStampe

End Class
