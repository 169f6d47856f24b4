Partial Friend Class FAnteprimaStampa

End Class
