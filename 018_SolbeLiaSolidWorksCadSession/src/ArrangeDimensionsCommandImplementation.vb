' Aligns every dimension in the active document by selecting everything, calling the alignment API
' with the command's type and spacing, and then clearing the selection. An alignment type outside
' the enum raises the exception type declared here.
Imports SolbeLia.Interfaces.Cad
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports System.Threading

Namespace SolbeLia.SolidWorks.CadSession
Public Class ArrangeDimensionsCommandImplementation
    Inherits ModelingCommandImplementation(Of ArrangeDimensionsCommand)

    Friend Sub New(info As ArrangeDimensionsCommand, context As DocumentContext)

        MyBase.New(info, context)
    End Sub

    Public Overrides Sub Execute(token As CancellationToken)

        Dim alignType As Integer = Command.AlignType
        Dim space As Double = Command.SpaceValue
        ' Validation runs before the active-model check, but its result is acted on only after the
        ' document is known to exist.
        Dim isValidType As Boolean = GivenTypeIsEnum(alignType)
        Dim model As ModelDoc2 = GetActiveModel()

        If model Is Nothing Then
            Throw New NoActiveDocumentException()
        End If

        Dim extension As ModelDocExtension = model.Extension

        If isValidType Then
            extension.SelectAll()
            extension.AlignDimensions(alignType, space)
        Else
            Throw New InvalidAlignTypeException("Alignment type is not valid")
        End If

        ' This is reached only after alignment, since the invalid branch throws first. It drops
        ' the select-all that targeted the dimensions.
        model.ClearSelection2(True)

    End Sub

    Private Function GivenTypeIsEnum(i As Integer) As Boolean
        Dim type As swAlignDimensionType_e
        ' The unassigned enum variable only supplies the enum's Type, so any integer that matches
        ' no swAlignDimensionType_e member returns False.
        Return [Enum].IsDefined(type.GetType(), i)
    End Function
End Class

<Serializable>
Public Class InvalidAlignTypeException
    Inherits ModelingException

    Public Sub New(message As String)

        MyBase.New(message)
    End Sub

    Protected Sub New(info As Runtime.Serialization.SerializationInfo, context As Runtime.Serialization.StreamingContext)

        MyBase.New(info, context)
    End Sub

End Class
End Namespace
