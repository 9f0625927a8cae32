' Shows one sheet of a drawing as a table row under its parent item. The sheet name and page
' number are fixed once the row is built. Checking or unchecking a sheet makes the parent rebuild
' its output presenters, so the sheet selection feeds into the parent's outputs.
Imports System.Windows.Media
Namespace SolbeLia.ObveVik
Public Class DrawingSheetPresenter
  Inherits TableViewItemPresenter

  Private _parentItem As ItemItemPresenter
  Private _sheetName As String
  Private _pageNumber As Integer

#Region " Constructors "

  ''' <summary>
  ''' Sheet rows always get a white background and the drawing-sheet icon; unlike item rows, no
  ''' brush is passed in.
  ''' </summary>
  Friend Sub New(parentGrid As TableViewGridPresenter, parentitem As ItemItemPresenter, sheetName As String, pageNumber As Integer)
    MyBase.New(parentGrid, Brushes.White)
    Me._parentItem = parentitem
    Me._sheetName = sheetName
    Me._pageNumber = pageNumber
    MyBase.IconResourceKey = "DrawingSheet"
  End Sub

  ''' <summary>
  ''' The copy gets the same grid, parent, name and page; the check state is not passed on.
  ''' </summary>
  Friend Overrides Function Clone() As TableViewItemPresenter
    Return New DrawingSheetPresenter(MyBase.TableView, Me.ParentItem, Me.SheetName, Me.PageNumber)
  End Function

#End Region

#Region " Properties "

  ''' <summary>
  ''' Joins the sheet name and the parent Id, so "Sheet1" under parent "A" gives "Sheet1@A" and
  ''' same-named sheets of different parents stay distinct.
  ''' </summary>
  Public Overrides ReadOnly Property Id As String
    Get
      Return _sheetName & "@" & _parentItem.Id
    End Get
  End Property

  Public ReadOnly Property PageNumber() As Integer
    Get
      Return _pageNumber
    End Get
  End Property

  Public ReadOnly Property SheetName As String
    Get
      Return _sheetName
    End Get
  End Property

  Public ReadOnly Property FileName As String
    Get
      Return _sheetName
    End Get
  End Property

  Public ReadOnly Property ParentItem As ItemItemPresenter
    Get
      Return _parentItem
    End Get
  End Property

  Public Overrides Property IsChecked As Boolean
    Get
      Return MyBase.IsChecked
    End Get
    Set(ByVal value As Boolean)
      MyBase.IsChecked = value

      'Force parentItem to update its Outputs Enabled property
      ParentItem.GenerateOutputPresenters()
    End Set
  End Property

#End Region

End Class
End Namespace
