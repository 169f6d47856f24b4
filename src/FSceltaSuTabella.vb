Partial Friend Class FSceltaSuTabella

End Class
