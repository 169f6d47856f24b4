Partial Friend Class CPaginaStore

End Class
