Partial Friend Class CEditorVista

End Class
