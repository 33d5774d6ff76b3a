Partial Class AbstractUserControl
End Class
