' Hosts the script editing view: a script XML element is taken from the data context's profile,
' and its Code child is bound two-way to the Script property, so the syntax editor and the XML
' stay in step. Handlers add and remove assembly reference and script action elements directly in
' that same XML tree. A compile error picked from a list moves the editor's selection to that
' error's line. Replacing ScriptElement always re-runs UpdateScript through OnPropertyChanged, so
' the Script binding follows the current element.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Input
Imports SolbeLia.Library.Xml
Imports SolbeLia.Scripting
Imports QuaneniaSoftware.Windows.Controls.SyntaxEditor
Imports QuaneniaSoftware.Text
Imports <xmlns:scr="http://www.solbelia.com/Schemas/Scripting/ScriptHost.1.1.0.xsd">

''' <summary>
''' Interaction logic for ScriptSyntaxEditor.xaml
''' </summary>
Partial Public Class ScriptEditorControl
    Inherits UserControl

#Region "Script Element Dependency Property"

    Public Shared ReadOnly ScriptElementProperty As DependencyProperty = DependencyProperty.Register("ScriptElement", GetType(XElement), GetType(ScriptEditorControl), New FrameworkPropertyMetadata(Nothing))

    Public Property ScriptElement() As XElement
        Get
            Return GetValue(ScriptElementProperty)
        End Get
        Set(ByVal value As XElement)
            SetValue(ScriptElementProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Script is read-only to callers; its value comes only from the binding that UpdateScript sets
    ''' up or clears.
    ''' </summary>
    Public Shared ReadOnly ScriptProperty As DependencyProperty = DependencyProperty.Register("Script", GetType(String), GetType(ScriptEditorControl), New FrameworkPropertyMetadata(Nothing))

    Public ReadOnly Property Script() As String
        Get
            Return GetValue(ScriptProperty)
        End Get
    End Property

    Private Sub UpdateScript()
        If ScriptElement IsNot Nothing Then
            ' Requires at least one scr:Code child element; only the first one is bound.
            Dim codeElement As XElement = ScriptElement.<scr:Code>.First

            Dim b As New Binding("Value")
            b.Source = codeElement
            b.Mode = BindingMode.TwoWay
            ' Binding to the element's Value with PropertyChanged writes every change to Script
            ' straight back into the XML text, rather than waiting for a focus change.
            b.UpdateSourceTrigger = UpdateSourceTrigger.PropertyChanged

            SetBinding(ScriptProperty, b)
        Else
            ' With no script element, the old binding is removed so Script no longer points at a
            ' detached Code element.
            BindingOperations.ClearBinding(Me, ScriptProperty)
        End If
    End Sub

    Protected Overrides Sub OnPropertyChanged(ByVal e As System.Windows.DependencyPropertyChangedEventArgs)
        MyBase.OnPropertyChanged(e)
        ' Reacting here, rather than in property metadata, means any change to ScriptElement
        ' rebinds Script, including changes pushed by the binding set up in the constructor.
        If e.Property Is ScriptElementProperty Then
            UpdateScript()
        End If
    End Sub

#End Region


    Public Sub New()
        InitializeComponent()

        ' Using Me as the source with a DataContext-prefixed path means ScriptElement is
        ' re-evaluated whenever the control's DataContext or its Profile.Script changes.
        Dim UpdateScriptBinding As New Binding("DataContext.Profile.Script")
        UpdateScriptBinding.Source = Me
        SetBinding(ScriptEditorControl.ScriptElementProperty, UpdateScriptBinding)

        ' Add the command binding & input binding for the custom line break action
        SyntaxEditor1.CommandBindings.Add(New CustomLineBreakAction().CreateCommandBinding(CustomLineBreakAction.Command))
        ' Enter with no modifiers is routed to the custom line break command, so it replaces the
        ' editor's default Enter handling.
        SyntaxEditor1.InputBindings.Add(New KeyBinding(CustomLineBreakAction.Command, System.Windows.Input.Key.Enter, System.Windows.Input.ModifierKeys.None))
    End Sub

    Private Sub AddButton_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        ' The ProfileEditor comes from the clicked element's DataContext; if it is not a
        ' ProfileEditor, the click does nothing.
        Dim editor As ProfileEditor = TryCast(TryCast(sender, FrameworkElement).DataContext, ProfileEditor)
        If editor Is Nothing Then
            Exit Sub
        End If

        ' The descendant query searches the whole script tree; when there are several
        ' AssemblyReferences containers, the new entry goes into the first one, and when there are
        ' none, nothing is added.
        Dim assemblyReferenceXmlElements = From n In editor.Profile.Script...<scr:AssemblyReferences>

        If assemblyReferenceXmlElements IsNot Nothing AndAlso assemblyReferenceXmlElements.Count > 0 Then
            Dim newItem As XElement = <scr:AssemblyReference AssemblyName="" Location=""/>

            assemblyReferenceXmlElements.First.Add(newItem)
            ' Selecting the same XElement instance that was just added puts the new, still empty
            ' reference into focus for editing.
            Me.AssemblyReferences.SelectedItem = newItem
        End If
    End Sub

    Private Sub RemoveButton_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        RemoveSelectedReference()
    End Sub

    Private Sub AssemblyReferences_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.KeyEventArgs)
        If (e.Key = System.Windows.Input.Key.Delete) Then
            RemoveSelectedReference()
        End If
    End Sub

    ''' <summary>
    ''' The Remove button and the Delete key both come through here, and both detach the selected
    ''' element from its parent in the XML.
    ''' </summary>
    Private Sub RemoveSelectedReference()
        Dim selectedItem As XElement = TryCast(Me.AssemblyReferences.SelectedItem, XElement)
        If selectedItem IsNot Nothing Then
            selectedItem.Remove()
        End If
    End Sub

    Private Sub ListBox_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs)
        ' when the user selects a compile error, select the corresponding line in the script editor
        Dim selectedCompileError As SolbeLia.Interfaces.Scripting.CompileError = CType(CType(sender, ListBox).SelectedItem, SolbeLia.Interfaces.Scripting.CompileError)
        If selectedCompileError IsNot Nothing Then
            ' make sure the line number is greater than 0, as the dialog adds extra lines to the start of the script code causing a negative line number
            If selectedCompileError.LineNumber > 0 Then
                Dim selection As IEditorViewSelection = Me.SyntaxEditor1.ActiveView.Selection
                Dim range As TextPositionRange = New TextPositionRange(selectedCompileError.LineNumber - 1, 0, selectedCompileError.LineNumber, 0)
                selection.SelectRange(range)
            End If
        End If
    End Sub

    Private Sub ListBox_LostFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        ' Clearing the selection means picking the same error again later still raises
        ' SelectionChanged and moves the editor again.
        CType(sender, ListBox).SelectedItem = Nothing
    End Sub

    Private Sub AddScriptActionButton_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)

        Dim editor As ProfileEditor = TryCast(TryCast(sender, FrameworkElement).DataContext, ProfileEditor)
        If editor Is Nothing Then
            Exit Sub
        End If

        Dim scriptActionDefinitionsXmlElement = From n In editor.Profile.Script...<scr:ScriptActionDefinitions>

        If scriptActionDefinitionsXmlElement IsNot Nothing AndAlso scriptActionDefinitionsXmlElement.Count > 0 Then

            ' Each new action starts with the same fixed Id and Name, which stay that way until
            ' they are edited.
            Dim newItem As XElement = <scr:ScriptActionDefinition Id="TempId" Name="New Script Action"/>
            scriptActionDefinitionsXmlElement.First.Add(newItem)

            Me.ScriptActions.SelectedItem = newItem
        End If
    End Sub

    Private Sub RemoveScriptActionButton_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Me.RemoveSelectedScriptAction()
    End Sub

    Private Sub ScriptActions_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs)
        If (e.Key = System.Windows.Input.Key.Delete) Then
            Me.RemoveSelectedScriptAction()
        End If
    End Sub

    Private Sub RemoveSelectedScriptAction()
        Dim selectedItem As XElement = TryCast(Me.ScriptActions.SelectedItem, XElement)
        If selectedItem IsNot Nothing Then
            selectedItem.Remove()
        End If
    End Sub

End Class
