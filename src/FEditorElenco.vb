Partial Friend Class FEditorElenco

End Class
