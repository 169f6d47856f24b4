Partial Friend Class CDBVuoto

End Class
