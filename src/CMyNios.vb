Partial Friend Class CMyNios

End Class
