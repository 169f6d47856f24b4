Friend Class CStampa

End Class
