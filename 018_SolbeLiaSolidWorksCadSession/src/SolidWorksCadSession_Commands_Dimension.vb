' Finds a named dimension in the active SolidWorks document and writes a new value to it. Execute
' qualifies the command's effective dimension name through VerifyParameterSuffix, which checks it
' with ContainsDocumentSuffix and then either corrects a drawing suffix
' (WithCorrectDocumentSuffix) or appends the active document's suffix (GetDocumentSuffix). The
' qualified name is looked up with Parameter, and the value is written according to the
' dimension's type. A missing active document or dimension raises an exception, and
' DimensionNotFoundException keeps the dimension name across serialization.
Imports System.Text
Imports System.Runtime.Serialization
Imports SwConst = SolidWorks.Interop.swconst
Imports Sw = SolidWorks.Interop.sldworks

Namespace SolbeLia.SolidWorks.CadSession

Module DimensionExtensions
    Friend Function WithCorrectDocumentSuffix(ByVal parameterName As String) As String
        Dim i As Integer = parameterName.LastIndexOf(".Drawing")

        If i < 0 Then
            Return parameterName
        Else
            Return parameterName.Substring(0, i) & ".SLDDRW"
        End If
    End Function
End Module

Public Class DimensionCommandImplementation
    Inherits ModelingCommandImplementation(Of SolbeLia.Interfaces.Cad.DimensionCommand)

    Friend Sub New(ByVal info As SolbeLia.Interfaces.Cad.DimensionCommand, ByVal context As DocumentContext)
        MyBase.New(info, context)
    End Sub

    Friend Shared Function GetDocumentSuffix(ByVal document As Sw.ModelDoc2) As String
        If document Is Nothing Then
            Throw New ArgumentNullException("document")
        End If

        ' Builds "@", the file name without its extension, and a type suffix, so a part saved as
        ' Bracket.sldprt gives "@Bracket.Part". Any other document type gets no type suffix.
        Dim ret As New StringBuilder()
        ret.Append("@")
        ret.Append(System.IO.Path.GetFileNameWithoutExtension(document.GetPathName()))

        Select Case document.GetType()
            Case SwConst.swDocumentTypes_e.swDocPART
                ret.Append(".Part")
            Case SwConst.swDocumentTypes_e.swDocASSEMBLY
                ret.Append(".Assembly")
            Case SwConst.swDocumentTypes_e.swDocDRAWING
                ret.Append(".SLDDRW")
        End Select

        Return ret.ToString()
    End Function

    Friend Shared Function ContainsDocumentSuffix(ByVal parameterName As String) As Boolean
        Dim i As Integer = parameterName.IndexOf("@"c)
        i = parameterName.IndexOf("@"c, i + 1)

        Return i > 0
    End Function

    ''' <summary>
    ''' A qualified name only gets its drawing suffix corrected. An unqualified name gets the active
    ''' document's suffix appended.
    ''' </summary>
    Friend Shared Function VerifyParameterSuffix(ByVal document As Sw.ModelDoc2, ByVal parameterName As String) As String
        If (ContainsDocumentSuffix(parameterName)) Then
            Return WithCorrectDocumentSuffix(parameterName)

        Else
            Dim docSuffix As String = GetDocumentSuffix(document)

            Return parameterName & docSuffix
        End If
    End Function


    Public Overrides Sub Execute(ByVal token As System.Threading.CancellationToken)
        Dim document As Sw.ModelDoc2 = Me.GetActiveModel()

        If document Is Nothing Then
            Throw New NoActiveDocumentException()
        End If

        ' The name must be fully qualified before lookup, because Parameter is given the
        ' document-qualified form.
        Dim parameterName As String = VerifyParameterSuffix(document, Me.Command.EffectiveDimensionName)

        Dim dimension As Sw.Dimension = document.Parameter(parameterName)

        If dimension Is Nothing Then
            ' The message shows EffectiveDimensionName, but DimensionName is what the exception
            ' stores.
            Throw New DimensionNotFoundException("Dimension not found: " & Me.Command.EffectiveDimensionName, Me.Command.DimensionName)
        End If

        Select Case dimension.GetType()
            Case 0, 1
                ' Divided by 1000 before it goes into SystemValue, e.g. 25 becomes 0.025.
                dimension.SystemValue = Me.Command.DimensionValue / 1000
            Case 2
                ' CInt uses banker's rounding, so 2.5 becomes 2. Value is set directly with no
                ' unit conversion. Any other type leaves the dimension unchanged without an error.
                dimension.Value = CInt(Me.Command.DimensionValue)
        End Select

    End Sub
End Class

<Serializable()> Public Class DimensionNotFoundException
    Inherits ModelingException

    ''' <summary>
    ''' Kept as a separate field so GetObjectData and the serialization constructor can carry it
    ''' across.
    ''' </summary>
    Private _dimensionName As String

    Public Sub New(ByVal message As String, ByVal dimensionName As String)
        MyBase.New(message)

        Me._dimensionName = dimensionName
    End Sub

    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)
        ' Key must match the one written in GetObjectData.
        Me._dimensionName = info.GetString("DimensionName")
    End Sub

    Public ReadOnly Property DimensionName() As [String]
        Get
            Return Me._dimensionName
        End Get
    End Property

    Public Overrides Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        ' The base call comes first so the inherited exception state is written along with the
        ' dimension name.
        MyBase.GetObjectData(info, context)
        info.AddValue("DimensionName", Me._dimensionName)
    End Sub
End Class

End Namespace
