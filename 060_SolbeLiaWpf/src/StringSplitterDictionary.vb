''' <summary>
''' Represents collection of <see cref="StringSplitter"/> objects.
''' </summary>
Public Class StringSplitterDictionary

    Inherits Dictionary(Of String, StringSplitter)


#Region " Public Access "


#End Region ' Public Access

End Class
