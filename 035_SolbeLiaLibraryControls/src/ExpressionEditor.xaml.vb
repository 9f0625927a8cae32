' Code-behind for an editor control whose context menu offers expression parts from an
' IExpressionService. Setting Service triggers OnPropertyChanged, which asks the service for its
' available parts and rebuilds MenuItems as category submenus. Cut, Copy and Paste follow when the
' DataContext is a PresenterBase. Each part item calls back into Add, which inserts the part into
' RicherTextBox1, and on Loaded the text box's context menu takes this control as its DataContext
' so menu bindings resolve against it.
Imports System.Collections.Generic
Imports System.Linq.Expressions
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Resources

Partial Public Class ExpressionEditor
    Implements IExpressionPartManager

    Public Shared ReadOnly MenuItemsProperty As DependencyProperty = _
         DependencyProperty.Register( _
         "MenuItems", GetType(List(Of MenuItemPresenter)), GetType(ExpressionEditor), New PropertyMetadata(Nothing))


    Public Shared ReadOnly ExpressionProperty As DependencyProperty = _
         DependencyProperty.Register( _
         "Expression", GetType(String), GetType(ExpressionEditor), New PropertyMetadata(String.Empty))


    Public Shared ReadOnly ServiceProperty As DependencyProperty = _
      DependencyProperty.Register( _
      "Service", GetType(IExpressionService), _
      GetType(ExpressionEditor), New PropertyMetadata(Nothing))

    ''' <summary>
    ''' Holds the whole menu tree; it is replaced with a new list on every Service change rather
    ''' than edited in place.
    ''' </summary>
    Public Property MenuItems As List(Of MenuItemPresenter)
        Get
            Return GetValue(MenuItemsProperty)
        End Get
        Set(value As List(Of MenuItemPresenter))
            SetValue(MenuItemsProperty, value)
        End Set
    End Property

    Public Property Expression As String
        Get
            Return CType(GetValue(ExpressionProperty), String)
        End Get
        Set(value As String)
            SetValue(ExpressionProperty, value)
        End Set
    End Property

    Public Property Service As IExpressionService
        Get
            Return CType(GetValue(ServiceProperty), IExpressionService)
        End Get
        Set(value As IExpressionService)
            SetValue(ServiceProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Groups parts by Category, sending blank or whitespace categories to "Other", and makes one
    ''' submenu per category. For example, parts with categories "Math", "" and "Math" give a Math
    ''' submenu with two items and an Other submenu with one.
    ''' </summary>
    Private Function GetCategorizedMenuItems(parts As IEnumerable(Of ExpressionPart)) As List(Of MenuItemPresenter)
        Dim categories = New Dictionary(Of String, List(Of MenuItemPresenter))
        For Each context In parts
            Dim category As String = "Other"
            If String.IsNullOrWhiteSpace(context.Category) = False Then
                category = context.Category
            End If
            If categories.ContainsKey(category) = False Then
                categories.Add(category, New List(Of MenuItemPresenter))
            End If
            ' The item keeps a delegate to Add, so choosing it inserts this part into the text
            ' box.
            Dim partPresenter = New ExpressionPartMenuItemPresenter(context, AddressOf Add)

            categories(category).Add(partPresenter)
        Next

        'Add the Sub-Menu items
        Dim list As New List(Of MenuItemPresenter)
        For Each key In categories.Keys
            Dim mip As New MenuItemPresenter(key)
            mip.Children.AddRange(categories(key))
            list.Add(mip)
        Next

        'Add Cut, copy, paste

        Dim pb = TryCast(Me.DataContext, PresenterBase)
        ' Clipboard items need the service container of a PresenterBase DataContext, and the
        ' DataContext is read only when the menu is built.
        If pb IsNot Nothing Then
            list.Add(New MenuItemPresenter("Cut") With {.Command = New ApplicationCommand(pb.ServiceContainer, RicherTextBox1, ApplicationCommands.Cut)})
            list.Add(New MenuItemPresenter("Copy") With {.Command = New ApplicationCommand(pb.ServiceContainer, RicherTextBox1, ApplicationCommands.Copy)})
            list.Add(New MenuItemPresenter("Paste") With {.Command = New ApplicationCommand(pb.ServiceContainer, RicherTextBox1, ApplicationCommands.Paste)})
        End If

        Return list
    End Function

    Protected Overrides Sub OnPropertyChanged(ByVal e As System.Windows.DependencyPropertyChangedEventArgs)
        MyBase.OnPropertyChanged(e)
        ' A Nothing Service still assigns a fresh empty list, clearing any earlier menu.
        If e.Property.Name = "Service" Then
            Dim list = New List(Of MenuItemPresenter)
            Dim value = Service
            If value IsNot Nothing Then
                list.AddRange(GetCategorizedMenuItems(value.GetAvailableParts))
            End If
            MenuItems = list
        End If
    End Sub


    Public Sub Add(ByVal vp As ExpressionPart) Implements IExpressionPartManager.Add
        RicherTextBox1.AddPart(vp)
    End Sub

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub


    ''' <summary>
    ''' Points the context menu's bindings at this control.
    ''' </summary>
    Private Sub FormatExpressionEditor_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        RicherTextBox1.ContextMenu.DataContext = Me
        MenuItems = MenuItems
    End Sub
End Class
