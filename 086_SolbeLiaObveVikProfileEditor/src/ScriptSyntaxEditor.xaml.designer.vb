<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class ScriptEditorControl
    Inherits System.Windows.Controls.UserControl
    Implements System.Windows.Markup.IComponentConnector

    Friend WithEvents ScriptSyntaxEditor As SolbeLia.ObveVik.ProfileEditor.ScriptEditorControl

    Friend WithEvents SyntaxEditor1 As QuaneniaSoftware.Windows.Controls.SyntaxEditor.SyntaxEditor

    Friend WithEvents AssemblyReferences As System.Windows.Controls.ListView

    Friend WithEvents AddReferenceButton As System.Windows.Controls.Button

    Friend WithEvents RemoveReferenceButton As System.Windows.Controls.Button

    Friend WithEvents AssemblyReferenceProperties As System.Windows.Controls.StackPanel

    Friend WithEvents ScriptActions As System.Windows.Controls.ListView

    Friend WithEvents AddScriptActionButton As System.Windows.Controls.Button

    Friend WithEvents RemoveScriptActionButton As System.Windows.Controls.Button

    Private _contentLoaded As Boolean

    <System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Public Sub InitializeComponent() Implements System.Windows.Markup.IComponentConnector.InitializeComponent
        If _contentLoaded Then
            Return
        End If
        _contentLoaded = true
        Dim resourceLocater As System.Uri = New System.Uri("/SolbeLia.ObveVik.ProfileEditor.Controls;component/script%20uis/scriptsyntaxedit"& _ 
                "or.xaml", System.UriKind.Relative)
        System.Windows.Application.LoadComponent(Me, resourceLocater)
    End Sub

    <System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
    Public Sub Connect(ByVal connectionId As Integer, ByVal target As Object) Implements System.Windows.Markup.IComponentConnector.Connect
        If (connectionId = 1) Then
            Me.ScriptSyntaxEditor = CType(target,SolbeLia.ObveVik.ProfileEditor.ScriptEditorControl)
            Return
        End If
        If (connectionId = 2) Then
            Me.SyntaxEditor1 = CType(target,QuaneniaSoftware.Windows.Controls.SyntaxEditor.SyntaxEditor)
            Return
        End If
        If (connectionId = 3) Then

            AddHandler CType(target,System.Windows.Controls.ListBox).SelectionChanged, New System.Windows.Controls.SelectionChangedEventHandler(AddressOf Me.ListBox_SelectionChanged)

            AddHandler CType(target,System.Windows.Controls.ListBox).LostFocus, New System.Windows.RoutedEventHandler(AddressOf Me.ListBox_LostFocus)
            Return
        End If
        If (connectionId = 4) Then
            Me.AssemblyReferences = CType(target,System.Windows.Controls.ListView)

            AddHandler Me.AssemblyReferences.KeyDown, New System.Windows.Input.KeyEventHandler(AddressOf Me.AssemblyReferences_KeyDown)
            Return
        End If
        If (connectionId = 5) Then
            Me.AddReferenceButton = CType(target,System.Windows.Controls.Button)

            AddHandler Me.AddReferenceButton.Click, New System.Windows.RoutedEventHandler(AddressOf Me.AddButton_Click)
            Return
        End If
        If (connectionId = 6) Then
            Me.RemoveReferenceButton = CType(target,System.Windows.Controls.Button)

            AddHandler Me.RemoveReferenceButton.Click, New System.Windows.RoutedEventHandler(AddressOf Me.RemoveButton_Click)
            Return
        End If
        If (connectionId = 7) Then
            Me.AssemblyReferenceProperties = CType(target,System.Windows.Controls.StackPanel)
            Return
        End If
        If (connectionId = 8) Then
            Me.ScriptActions = CType(target,System.Windows.Controls.ListView)

            AddHandler Me.ScriptActions.KeyDown, New System.Windows.Input.KeyEventHandler(AddressOf Me.ScriptActions_KeyDown)
            Return
        End If
        If (connectionId = 9) Then
            Me.AddScriptActionButton = CType(target,System.Windows.Controls.Button)

            AddHandler Me.AddScriptActionButton.Click, New System.Windows.RoutedEventHandler(AddressOf Me.AddScriptActionButton_Click)
            Return
        End If
        If (connectionId = 10) Then
            Me.RemoveScriptActionButton = CType(target,System.Windows.Controls.Button)

            AddHandler Me.RemoveScriptActionButton.Click, New System.Windows.RoutedEventHandler(AddressOf Me.RemoveScriptActionButton_Click)
            Return
        End If
        Me._contentLoaded = true
    End Sub
End Class
