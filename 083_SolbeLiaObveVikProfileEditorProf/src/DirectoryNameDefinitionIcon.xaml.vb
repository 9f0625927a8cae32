Partial Public Class DirectoryNameDefinitionIcon

End Class
