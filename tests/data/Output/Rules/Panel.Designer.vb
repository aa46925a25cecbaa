Partial Class Panel
End Class
