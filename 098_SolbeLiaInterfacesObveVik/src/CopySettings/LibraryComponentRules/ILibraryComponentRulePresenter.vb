' Base contract for library component rules, where each rule answers whether a copy-mode document
' presenter is a library component.
Imports SolbeLia.Interfaces.ObveVik.CopyMode

Namespace CopySettings.LibraryComponentRules
Public Interface ILibraryComponentRulePresenter
    Inherits Application.IPresenter
    Function IsLibraryComponent(documentPresenter As IDocumentPresenter) As Boolean
End Interface
End Namespace
