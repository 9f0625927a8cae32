Partial Class FindMatchDesigner
End Class
