''' <summary>
''' Target editor for material variables. It offers a fixed list of three property names (Material,
''' Color and Density) and tracks which one is chosen. ToXml returns Nothing, so this editor
''' contributes no element of its own.
''' </summary>
Public Class MaterialEditorPresenter
    Inherits VariableTargetTypePresenter

    Private _materialPropertyNames As List(Of String)
    Private _materialPropertyName As String

    Friend Sub New(parent As VariableTargetPresenter)
        MyBase.New(parent)
        _materialPropertyNames = New List(Of String)

        _materialPropertyNames.Add("Material")
        _materialPropertyNames.Add("Color")
        _materialPropertyNames.Add("Density")

    End Sub

    Public ReadOnly Property MaterialPropertyNames As IEnumerable(Of String)
        Get
            Return _materialPropertyNames
        End Get
    End Property

    Public Property MaterialPropertyName As String
        Get
            Return _materialPropertyName
        End Get
        Set(value As String)
            ' Comparing first keeps repeated assignments of the same name from calling
            ' UserMadeChanges.
            If _materialPropertyName <> value Then
                _materialPropertyName = value
                UserMadeChanges()
            End If
        End Set
    End Property

    Friend Overrides Function ToXml() As XElement
        Return Nothing
    End Function
End Class
