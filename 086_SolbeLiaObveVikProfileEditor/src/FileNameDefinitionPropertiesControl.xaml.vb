' WPF code-behind for editing the ordered child elements of a file-name definition XML element
' held by a ProfileEditor DataContext. The constructor binds one dependency property to the list
' box selection and another to the editor's selected item, and the add, delete and Delete-key
' handlers edit the XML through those two elements. The Parameters list is rebuilt from the
' profile's parameter definitions whenever DataContext changes. The converter passes values
' through unchanged.
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Xml.Linq
Imports SolbeLia.ObveVik.Profile
Imports SolbeLia.Cad.ComponentProcessorFactory
Imports <xmlns:fn="http://www.solbelia.com/Schemas/Cad/FileNames.1.2.0.xsd">
Imports <xmlns:pd="http://www.solbelia.com/Schemas/Cad/ParameterDefinition.1.1.0.xsd">

Partial Public Class FileNameDefinitionPropertiesView : Inherits UserControl

  Public Sub New()
    InitializeComponent()
    ' Bindings added programmatically due to xaml designability issues
    Dim b As New Binding("SelectedItem") With {.Source = FileNameDefinitionListBox}
    ' SelectedDefinitionItemElement follows the list box selection, so it is Nothing when no item
    ' is selected, and the add and delete handlers branch on that.
    Me.SetBinding(SelectedDefinitionItemElementProperty, b)
    b = New Binding("DataContext.SelectedItem") With {.Source = Me}
    ' The source is the control itself with a DataContext path, so the binding keeps tracking the
    ' editor's selection after DataContext is replaced.
    Me.SetBinding(SelectedDefinitionElementProperty, b)
  End Sub

  Public ReadOnly Property Editor As ProfileEditor
    Get
      ' Returns Nothing whenever DataContext is not a ProfileEditor.
      Return TryCast(DataContext, ProfileEditor)
    End Get
  End Property

  Public Shared ReadOnly SelectedDefinitionItemElementProperty As DependencyProperty = _
   DependencyProperty.Register("SelectedDefinitionItemElement", GetType(XElement), _
    GetType(FileNameDefinitionPropertiesView), New FrameworkPropertyMetadata(Nothing))
  Public Property SelectedDefinitionItemElement As XElement
    Get
      Return GetValue(SelectedDefinitionItemElementProperty)
    End Get
    Set(value As XElement)
      SetValue(SelectedDefinitionItemElementProperty, value)
    End Set
  End Property

  Public Shared ReadOnly SelectedDefinitionElementProperty As DependencyProperty = _
   DependencyProperty.Register("SelectedDefinitionElement", GetType(XElement), _
    GetType(FileNameDefinitionPropertiesView), New FrameworkPropertyMetadata(Nothing))
  Public Property SelectedDefinitionElement As XElement
    Get
      Return GetValue(SelectedDefinitionElementProperty)
    End Get
    Set(value As XElement)
      SetValue(SelectedDefinitionElementProperty, value)
    End Set
  End Property

  Private Sub FileNameDefinitionListBox_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs)
    If e.Key = Key.Delete Then
      If SelectedDefinitionItemElement IsNot Nothing Then
        ' Handled is set only when something was removed, so a Delete press with no selection
        ' keeps routing.
        SelectedDefinitionItemElement.Remove()
        e.Handled = True
      End If
    End If
  End Sub

  Public Shared ReadOnly ParametersProperty As DependencyProperty = _
   DependencyProperty.Register("Parameters", GetType(IEnumerable), _
    GetType(FileNameDefinitionPropertiesView), New FrameworkPropertyMetadata(Nothing))
  ''' <summary>
  ''' Read-only to callers; only UpdateParameters sets the value.
  ''' </summary>
  Public ReadOnly Property Parameters As IEnumerable
    Get
      Return GetValue(ParametersProperty)
    End Get
  End Property

  Private Sub UpdateParameters()
    Dim p As List(Of Object)
    If Editor Is Nothing Then
      p = New List(Of Object)
      p.Add(New With {.Name = String.Empty, .Id = String.Empty})
      Me.SetValue(ParametersProperty, p)
    Else
      ' The descendant axis finds ParameterDefinition elements at any depth under
      ' ParameterDefinitions.
      Dim e = From i In Editor.Profile.ParameterDefinitions...<pd:ParameterDefinition> _
       Select i
      Dim l = (From i In e _
       Select New With {.Name = String.Format("{0} / {1}", i.Parent.@Name, i.@Name), .Id = i.@Id}).ToList
      ' Both branches put an entry with empty Name and Id first, giving a blank choice.
      l.Insert(0, New With {.Name = String.Empty, .Id = String.Empty})
      Me.SetValue(ParametersProperty, l)
    End If
  End Sub

  Protected Overrides Sub OnPropertyChanged(e As DependencyPropertyChangedEventArgs)
    MyBase.OnPropertyChanged(e)
    ' Parameters depends only on Editor, which comes from DataContext, so it is rebuilt on each
    ' DataContext change.
    If e.Property Is FrameworkElement.DataContextProperty Then
      UpdateParameters()
    End If
  End Sub

  Private Sub CanAddDefinitionElement(sender As Object, e As CanExecuteRoutedEventArgs)
    If Editor Is Nothing Then
      e.CanExecute = False
    Else
      If Editor.SelectedItem IsNot Nothing Then
        ' Only the local name is compared, so the namespace is ignored; any other selection leaves
        ' CanExecute at its default of False.
        If Editor.SelectedItem.Name.LocalName = "FileNameDefinition" Then
          e.CanExecute = True
        End If
      End If
    End If
    ' Marked handled in every case, so the query stops here.
    e.Handled = True
  End Sub

  Private Sub AddDefinitionElement(sender As Object, e As System.Windows.Input.ExecutedRoutedEventArgs)
    Dim tn As String = e.Parameter
    Dim xc As XElement = Nothing
    ' An unknown or missing command parameter leaves xc Nothing, so nothing is inserted and the
    ' event stays unhandled.
    Select Case tn
      Case "Parameter"
        xc = <fn:Parameter ParameterRef=""/>
      Case "String"
        xc = <fn:String Value=""/>
      Case "Separator"
        xc = <fn:Separator Value=""/>
      Case "ParentFileName"
        xc = <fn:ParentValue/>
      Case "OriginalFileName"
        xc = <fn:OriginalValue/>
    End Select
    If xc IsNot Nothing Then
      ' The new element goes directly after the selected item, or is appended as the last child of
      ' the definition when no item is selected.
      If SelectedDefinitionItemElement IsNot Nothing Then
        SelectedDefinitionItemElement.AddAfterSelf(xc)
      Else
        SelectedDefinitionElement.Add(xc)
      End If
      e.Handled = True
    End If
  End Sub

  Private Sub CanDeleteSelectedDefinitionElement(sender As Object, e As System.Windows.Input.CanExecuteRoutedEventArgs)
    If SelectedDefinitionItemElement Is Nothing Then
      e.CanExecute = False
    Else
      e.CanExecute = True
    End If
    e.Handled = True
  End Sub

  Private Sub DeleteSelectedDefinitionElement(sender As Object, e As System.Windows.Input.ExecutedRoutedEventArgs)
    If SelectedDefinitionItemElement IsNot Nothing Then
      SelectedDefinitionItemElement.Remove()
      e.Handled = True
    End If
  End Sub

End Class

''' <summary>
''' Routed commands that the view handles through its add and delete handlers.
''' </summary>
Public Class FileNameDefinitionCommands
  Public Shared ReadOnly AddDefinitionElement As New RoutedCommand
  Public Shared ReadOnly DeleteSelectedDefinitionElement As New RoutedCommand
End Class

''' <summary>
''' Both directions return the value unchanged.
''' </summary>
Public Class ParameterValueConverter : Implements IValueConverter

  Public Function Convert(value As Object, targetType As System.Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
    Return value
  End Function

  Public Function ConvertBack(value As Object, targetType As System.Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
    Return value
  End Function
End Class
