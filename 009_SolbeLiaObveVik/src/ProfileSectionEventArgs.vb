' Event argument types that carry either a profile section or a profile section property, each set
' once through the constructor and exposed as a read-only property for event handlers.
Imports System

Namespace SolbeLia.ObveVik
Public Class ProfileSectionEventArgs
    Inherits EventArgs

    Private _section As ProfileSection

    Public Sub New(section As ProfileSection)

        _section = section

    End Sub

    Public ReadOnly Property Section() As ProfileSection

        Get

            Return _section

        End Get

    End Property

End Class

Public Class ProfileSectionPropertyChangedEventArgs
    Inherits EventArgs

    Private _property As ProfileSectionProperty

    Public Sub New(prop As ProfileSectionProperty)

        _property = prop

    End Sub

    Public ReadOnly Property [Property]() As ProfileSectionProperty

        Get

            Return _property

        End Get

    End Property

End Class
End Namespace
