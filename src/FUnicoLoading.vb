Partial Friend Class FUnicoLoading

End Class
