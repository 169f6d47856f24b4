Partial Friend Class FWeb

End Class
