Imports SolbeLia.Library
Imports SolbeLia.ObveVik

''' <summary>
''' Holds delegates and a converter supplied from outside; each delegate is evaluated by the
''' caller on demand, so no list is cached here.
''' </summary>
Public Class CellEditorPresenter

    ''' <summary>
    ''' The objects that provides the list of available value parts.
    ''' </summary>
    Public Property [GetAvailableValueParts] As Func(Of IEnumerable(Of ExpressionPart))

    Public Property [GetProfileSections] As Func(Of IEnumerable(Of ProfileSection))

    Public Property [GetSeparators] As Func(Of IEnumerable(Of String))

    Public Property [GetTexts] As Func(Of IEnumerable(Of String))

    Public Property [Converter] As ValuePartCollectionConverter

End Class
