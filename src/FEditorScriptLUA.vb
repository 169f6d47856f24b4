Partial Friend Class FEditorScriptLUA

End Class
