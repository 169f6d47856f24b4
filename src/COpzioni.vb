Partial Friend Class COpzioni

End Class
