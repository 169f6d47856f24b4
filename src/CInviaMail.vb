Friend Class CInviaMail

End Class
