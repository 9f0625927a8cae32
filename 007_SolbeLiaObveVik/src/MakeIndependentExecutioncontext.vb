Namespace SolbeLia.ObveVik

    ''' <summary>
    ''' The context of the make independent custom action: on the selected originals, or on the
    ''' copies it saved (whose rows and items it reads from the files).
    ''' </summary>
    Public Class MakeIndependentExecutioncontext
        Inherits MakeIndependentPreExecutioncontext

        Friend Sub New(ByVal parent As CustomActionExecutionContext, selectionItems As IEnumerable(Of Item), files As IEnumerable(Of MakeIndependentAction.ModelData))
            MyBase.New(parent, selectionItems, If(files Is Nothing, Nothing, files.Select(Function(f) New MakeIndependentMode.ModelData With {.FileInfo = f.FileInfo, .ConfigurationName = f.ConfigurationName, .SelectionInfos = f.SelectionInfos, .Variables = f.Variables}).ToArray()))
        End Sub

    End Class

End Namespace
