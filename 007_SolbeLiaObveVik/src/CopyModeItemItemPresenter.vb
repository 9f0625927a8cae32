' Wraps an item row for copy mode and marks it as a virtual component when its referenced
' document's path fits a fixed naming pattern.
Imports System.Windows.Media
Namespace SolbeLia.ObveVik
Public Class CopyModeItemItemPresenter
Inherits ItemItemPresenter
   Private _isVirtual As Boolean
Public Sub New(parentGrid As TableViewGridPresenter, parentItem As ItemItemPresenter, level As Integer, item As Item, rowBackground As Brush)
        MyBase.New(parentGrid, parentItem, level, item, rowBackground)
      Dim path As String = item.ReferencedDocument.FullPath
      Dim name As String = IO.Path.GetFileName(path)
      ' Both tests must hold: the bare file name must contain a caret and the full path must
      ' contain the marker.
      If name.Contains("^") AndAlso path.Contains("VC~~") Then _isVirtual = True
   End Sub
  Public ReadOnly Property IsVirtualComponent As Boolean
    Get
      Return _isVirtual
    End Get
  End Property
End Class
End Namespace
