Partial Friend Class FInputBox

End Class
