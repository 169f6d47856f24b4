Partial Friend Class FCampo

End Class
