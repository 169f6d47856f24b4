Partial Friend Class FPromemoria

End Class
