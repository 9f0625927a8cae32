' Generic base presenter for batch-process mode sections. After the base update, the header
' becomes the section name.
Imports SolbeLia.ObveVik

Public Class BatchProcessModeSectionPresenter(Of T As BatchProcessModeSection)
    Inherits ModeSectionPresenter(Of T)

    Public Sub New(serviceContainer As Interfaces.Application.IServiceContainer, section As T)
        MyBase.New(serviceContainer, section)
    End Sub

    Friend Overrides Sub UpdateHeader()
        MyBase.UpdateHeader()
        Header = Section.Name
    End Sub

    Protected Overrides Function DoValidate() As ValidationResultPresenter
        Dim validationResult = MyBase.DoValidate
        ' Adds a classifications-not-selected error on top of the base mode checks when no
        ' classifications are set.
        If Section.Classifications Is Nothing Then
            validationResult.TryAddError(New ClassificationsNotSelectedError(ServiceContainer))
        End If
        Return validationResult
    End Function

End Class
