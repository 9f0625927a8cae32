Namespace SolbeLia.ObveVik.Activities

    Partial Public Class ObveVikImplementation

        ''' <summary>
        ''' The file name the profile's rules give the row, with its document's extension.
        ''' </summary>
        Public Function GenerateFileName(row As BomRow) As FileNameResult
            Return _documentManagerMode.GenerateFileName(row, True, False, Nothing, Nothing, Nothing, Nothing, Nothing)
        End Function

        ''' <summary>
        ''' The directory name the profile's rules give the row; empty when no rule names one.
        ''' </summary>
        Public Function GenerateDirectoryName(row As BomRow) As String
            Return _documentManagerMode.GenerateDirectoryName(row, Nothing, Nothing)
        End Function

    End Class

End Namespace
