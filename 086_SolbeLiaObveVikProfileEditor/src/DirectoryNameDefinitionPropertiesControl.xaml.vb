' Code-behind for editing a directory name definition, meaning the data context's selected element
' and the items shown in DirectoryNameDefinitionListBox. Constructor bindings copy both selections
' into dependency properties. Command handlers use them to insert Parameter, String or
' DirectorySeparator elements and to remove the selected item, and the Delete key can also remove
' it. A Parameters list of every parameter definition in the profile, with a blank first entry, is
' rebuilt whenever DataContext changes.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Input
Imports <xmlns:fn="http://www.solbelia.com/Schemas/Cad/FileNames.1.2.0.xsd">
Imports <xmlns:pd="http://www.solbelia.com/Schemas/Cad/ParameterDefinition.1.1.0.xsd">

Partial Public Class DirectoryNameDefinitionControl

    Public Shared ReadOnly SelectedDefinitionItemElementProperty As DependencyProperty = DependencyProperty.Register("SelectedDefinitionItemElement", GetType(XElement), GetType(DirectoryNameDefinitionControl), New FrameworkPropertyMetadata(Nothing))

    Public Shared ReadOnly SelectedDefinitionElementProperty As DependencyProperty = DependencyProperty.Register("SelectedDefinitionElement", GetType(XElement), GetType(DirectoryNameDefinitionControl), New FrameworkPropertyMetadata(Nothing))

    Public Sub New()
        InitializeComponent()
        ' This mirrors the list box selection, which is the item that add inserts after and that
        ' delete removes.
        SetBinding(SelectedDefinitionItemElementProperty, New Binding("SelectedItem") With {.Source = DirectoryNameDefinitionListBox})
        ' The editor's selected element is the definition itself, and new items are appended to it
        ' when no item is selected.
        SetBinding(SelectedDefinitionElementProperty, New Binding("DataContext.SelectedItem") With {.Source = Me})
    End Sub

    Public ReadOnly Property Editor() As ProfileEditor
        Get
            Return TryCast(DataContext, ProfileEditor)
        End Get
    End Property

    Public Property SelectedDefinitionItemElement() As XElement
        Get
            Return TryCast(GetValue(SelectedDefinitionItemElementProperty), XElement)
        End Get
        Set(ByVal value As XElement)
            SetValue(SelectedDefinitionItemElementProperty, value)
        End Set
    End Property

    Public Property SelectedDefinitionElement() As XElement
        Get
            Return TryCast(GetValue(SelectedDefinitionElementProperty), XElement)
        End Get
        Set(ByVal value As XElement)
            SetValue(SelectedDefinitionElementProperty, value)
        End Set
    End Property

    Private Sub DirectoryNameDefinitionListBox_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs)

        ' Handled is set only when an item was actually removed, so the key keeps routing
        ' otherwise.
        If e.Key = Key.Delete Then
            If SelectedDefinitionItemElement IsNot Nothing Then
                SelectedDefinitionItemElement.Remove()
                e.Handled = True
            End If
        End If

    End Sub

    Public Shared ReadOnly ParametersProperty As DependencyProperty = DependencyProperty.Register("Parameters", GetType(IEnumerable), GetType(DirectoryNameDefinitionControl), New FrameworkPropertyMetadata(Nothing))

    Private Sub UpdateParameters()

        ' Without an editor, the list still holds the blank entry instead of being Nothing.
        If Editor Is Nothing Then
            Dim parameters As New List(Of Object)
            parameters.Add(New With {.Name = String.Empty, .Id = String.Empty})
            SetValue(ParametersProperty, parameters)
        Else
            Dim parameterDefinitionElements = (From e In (Editor.Profile.ParameterDefinitions...<pd:ParameterDefinition>) Select e)
            ' The label uses the same "parent / name" format, for example "A / B".
            Dim parameters = (From e In parameterDefinitionElements Select New With {.Name = String.Format("{0} / {1}", e.Parent.@Name, e.@Name), .Id = e.@Id}).ToList
            parameters.Insert(0, New With {.Name = String.Empty, .Id = String.Empty})
            SetValue(ParametersProperty, parameters)
        End If

    End Sub

    Protected Overrides Sub OnPropertyChanged(ByVal e As System.Windows.DependencyPropertyChangedEventArgs)
        MyBase.OnPropertyChanged(e)
        ' The list is rebuilt only when DataContext changes, not when the profile's definitions
        ' are edited later.
        If e.Property Is DataContextProperty Then
            UpdateParameters()
        End If
    End Sub

    Private Sub CanAddDefinitionElement(ByVal sender As System.Object, ByVal e As System.Windows.Input.CanExecuteRoutedEventArgs)

        ' CanExecute stays at its default of False unless the editor's selected element has the
        ' local name DirectoryNameDefinition, whatever its namespace. Handled is set in every
        ' case.
        If Editor Is Nothing Then
            e.CanExecute = False
        Else
            If Editor.SelectedItem IsNot Nothing Then
                If Editor.SelectedItem.Name.LocalName = "DirectoryNameDefinition" Then
                    e.CanExecute = True
                End If
            End If
        End If
        e.Handled = True

    End Sub

    Private Sub AddDefinitionElement(ByVal sender As System.Object, ByVal e As System.Windows.Input.ExecutedRoutedEventArgs)

        Dim parameter As String = e.Parameter

        Dim elementToAdd As XElement = Nothing
        ' An unknown parameter leaves elementToAdd as Nothing, so nothing is inserted and Handled
        ' stays False.
        Select Case parameter
            Case "Parameter"
                ' New elements start with empty attribute values that are filled in through the
                ' item editors.
                elementToAdd = <fn:Parameter ParameterRef=""/>

            Case "String"
                elementToAdd = <fn:String Value=""/>

            Case "DirectorySeparator"
                elementToAdd = <fn:DirectorySeparator/>

        End Select

        If elementToAdd Is Nothing Then

        Else
            ' Inserting right after the selected item keeps the list order the user sees, and
            ' otherwise the element goes to the end of the definition.
            If SelectedDefinitionItemElement IsNot Nothing Then
                SelectedDefinitionItemElement.AddAfterSelf(elementToAdd)
            Else
                SelectedDefinitionElement.Add(elementToAdd)
            End If
            e.Handled = True
        End If

    End Sub

    Private Sub CanDeleteSelectedDefinitionElement(ByVal sender As System.Object, ByVal e As System.Windows.Input.CanExecuteRoutedEventArgs)

        ' Delete is enabled exactly when the list box has a selection.
        If SelectedDefinitionItemElement Is Nothing Then
            e.CanExecute = False
        Else
            e.CanExecute = True
        End If
        e.Handled = True

    End Sub

    Private Sub DeleteSelectedDefinitionElement(ByVal sender As System.Object, ByVal e As System.Windows.Input.ExecutedRoutedEventArgs)

        ' The handler checks the selection again rather than relying on CanExecute alone.
        If SelectedDefinitionItemElement IsNot Nothing Then
            SelectedDefinitionItemElement.Remove()
            e.Handled = True
        End If

    End Sub

    ''' <summary>
    ''' This is read-only from outside, and UpdateParameters is the only place that sets it.
    ''' </summary>
    Public ReadOnly Property Parameters() As IEnumerable
        Get
            Return GetValue(ParametersProperty)
        End Get
    End Property
End Class
