Partial Friend Class CImportatoreDati

End Class
