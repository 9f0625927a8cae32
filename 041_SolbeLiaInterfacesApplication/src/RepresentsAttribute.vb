' Class attribute that links a class to a presenter type, with an optional filter string. Both
' constructors reject Nothing and any type not assignable to IPresenter, so every instance holds a
' presenter type.
Imports System.Globalization

''' <summary>
''' AllowMultiple lets one class carry several of these, for example one per presenter type or
''' filter.
''' </summary>
<AttributeUsage(AttributeTargets.Class, AllowMultiple:=True)>
Public NotInheritable Class RepresentsAttribute
    Inherits Attribute

    Private ReadOnly _presenterType As Type
    Private ReadOnly _filter As String

    Public Sub New(presenterType As Type)
        If presenterType Is Nothing Then
            Throw New ArgumentNullException("presenterType")
        End If

        ' IsAssignableFrom accepts IPresenter itself, any interface derived from it, or any class
        ' implementing it.
        If GetType(IPresenter).IsAssignableFrom(presenterType) Then
            _presenterType = presenterType
        Else
            Throw New ArgumentException(String.Format(CultureInfo.InvariantCulture, "Type {0} does not implement interface derived from {1}.", presenterType.FullName, GetType(IPresenter).FullName))
        End If
    End Sub

    Public Sub New(presenterType As Type, filter As String)
        Me.New(presenterType)
        ' Validation runs first through Me.New, so a filter is stored only for an accepted type; a
        ' Nothing filter stays Nothing.
        _filter = filter
    End Sub

    Public ReadOnly Property PresenterType() As Type
        Get
            Return _presenterType
        End Get
    End Property

    Public ReadOnly Property Filter() As String
        Get
            Return _filter
        End Get
    End Property

End Class
