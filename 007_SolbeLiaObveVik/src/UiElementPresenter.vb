' Links one custom property presenter to the group that displays it. Only code in the same
' assembly can create one, and neither reference changes after construction.
Namespace SolbeLia.ObveVik
Public Class UiElementPresenter

    Private _parent As UiGroupPresenter
    Private _customProperty As CustomPropertyPresenter

    Friend Sub New(parent As UiGroupPresenter, customProperty As CustomPropertyPresenter)
        Me._customProperty = customProperty
        Me._parent = parent
    End Sub

    Public ReadOnly Property Parent As UiGroupPresenter
        Get
            Return Me._parent
        End Get
    End Property

    Public ReadOnly Property CustomProperty As CustomPropertyPresenter
        Get
            Return Me._customProperty
        End Get
    End Property
End Class
End Namespace
