Partial Friend Class WaitForm1

End Class
