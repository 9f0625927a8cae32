' Presenter for an Epdm number generator section that opens its editor, uses the section name as
' header and adds two checks to the base validation.
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application

Public Class EpdmNumberGeneratorSectionPresenter
    Inherits NumberGeneratorSectionPresenter(Of EpdmNumberGeneratorSection)

    Public Sub New(services As IServiceContainer, profileSection As EpdmNumberGeneratorSection)
        MyBase.New(services, profileSection)
    End Sub

    Public Overrides Function CreateEditor(editorClosed As EditorClosedDelegate, hideAdvancedSettings As Boolean) As EditorPresenter
        Return New EpdmNumberGeneratorEditorPresenter(Me, editorClosed)
    End Function

    Friend Overrides Sub UpdateHeader()
        Header = Section.Name
    End Sub

    ''' <summary>
    ''' Starts from the base result, then adds a vault error when Vault is Nothing and a number
    ''' series error when SerialNumberName is null or empty; both errors can appear together.
    ''' </summary>
    Protected Overrides Function DoValidate() As ValidationResultPresenter
        Dim result = MyBase.DoValidate()

        If Section.Vault Is Nothing Then
            result.TryAddError(New VaultNotSetError(ServiceContainer))
        End If

        If String.IsNullOrEmpty(Section.SerialNumberName) Then
            result.TryAddError(New PdmNumberSeriesNotSetError(ServiceContainer))
        End If

        Return result
    End Function
End Class
