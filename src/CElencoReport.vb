Partial Friend Class CElencoReport

End Class
