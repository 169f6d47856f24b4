Partial Friend Class CEditorScript

End Class
