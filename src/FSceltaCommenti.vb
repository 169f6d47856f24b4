Partial Friend Class FSceltaCommenti

End Class
