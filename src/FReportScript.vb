Partial Friend Class FReportScript

End Class
