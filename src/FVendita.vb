Partial Friend Class FVendita

End Class
