Partial Friend Class CNotifiche

End Class
