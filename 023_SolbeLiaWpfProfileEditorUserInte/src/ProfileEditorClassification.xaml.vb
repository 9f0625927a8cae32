' Defines fourteen WPF user controls for the profile editor, each tagged with one presenter type
' from SolbeLia.ProfileEditor and with the theme names Light and Dark. Every control implements
' IView by keeping its presenter in DataContext, so the bindings declared in its markup read from
' whatever presenter is assigned. Each constructor only runs InitializeComponent to build the
' markup-defined element tree. The controls share no state with one another. Only
' FixedClassificationEditorView2 adds behaviour: when it loads, it logs the theme name resolved
' for it.
Imports System.Windows.Controls

Imports SolbeLia.Interfaces.Application

''' <summary>
''' Tagged with ClassificationEditorPresenter's type and two theme names; apart from DataContext,
''' the control holds no state of its own.
''' </summary>
<Represents(GetType(SolbeLia.ProfileEditor.ClassificationEditorPresenter))>
<Theme("Light")>
<Theme("Dark")>
Public Class ClassificationEditorView2
    Inherits UserControl
    Implements IView

#Region "IView"

    ''' <summary>
    ''' Presenter is stored nowhere but DataContext, so any markup binding without an explicit
    ''' source resolves against it, and assigning a new presenter rebinds the whole control at once.
    ''' </summary>
    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            ' DataContext is typed Object, so the value is converted to IPresenter at run time.
            ' Before anything is assigned here, WPF returns the DataContext inherited from the
            ' parent element. A value that is not an IPresenter makes the conversion throw
            ' InvalidCastException.
            Return Me.DataContext
        End Get
        Set(ByVal Presenter As IPresenter)
            ' Child elements that do not set their own DataContext inherit this value, so they all
            ' see the new presenter.
            Me.DataContext = Presenter
        End Set
    End Property

#End Region

    ''' <summary>
    ''' InitializeComponent creates the child elements declared in the markup; a presenter assigned
    ''' later reaches them through the inherited DataContext.
    ''' </summary>
    Public Sub New()
        ' Tento volání je vyžadováno návrháři.
        Me.InitializeComponent()
    End Sub

    Private Sub GenericEditorView_Loaded(sender As Object, e As System.Windows.RoutedEventArgs)
    End Sub
End Class

''' <summary>
''' Same pattern, tagged with ClassificationFileNamePresenter's type; Presenter and DataContext are
''' one value, so setting either replaces the other.
''' </summary>
<Represents(GetType(SolbeLia.ProfileEditor.ClassificationFileNamePresenter))>
<Theme("Light")>
<Theme("Dark")>
Public Class ClassificationFileNameView2
    Inherits UserControl
    Implements IView

#Region "IView"

    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return Me.DataContext
        End Get
        Set(ByVal Presenter As IPresenter)
            Me.DataContext = Presenter
        End Set
    End Property

#End Region

    Public Sub New()
        ' Tento volání je vyžadováno návrháři.
        Me.InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
    End Sub
End Class

''' <summary>
''' Tagged with ClassificationRulePresenter's type; the class name and the presenter name differ,
''' and only the attribute argument connects the two.
''' </summary>
<Represents(GetType(SolbeLia.ProfileEditor.ClassificationRulePresenter))>
<Theme("Light")>
<Theme("Dark")>
Public Class RuleView2
    Inherits UserControl
    Implements IView

#Region "IView"

    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return Me.DataContext
        End Get
        Set(ByVal Presenter As IPresenter)
            Me.DataContext = Presenter
        End Set
    End Property

#End Region

    Public Sub New()
        ' Tento volání je vyžadováno návrháři.
        Me.InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
    End Sub
End Class

''' <summary>
''' Tagged with ClassificationVariablesPresenter's type, the plural counterpart of the
''' single-variable view that follows.
''' </summary>
<Represents(GetType(SolbeLia.ProfileEditor.ClassificationVariablesPresenter))>
<Theme("Light")>
<Theme("Dark")>
Public Class ClassificationVariablesEditorView2
    Inherits UserControl
    Implements IView

#Region "IView"

    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return Me.DataContext
        End Get
        Set(ByVal Presenter As IPresenter)
            Me.DataContext = Presenter
        End Set
    End Property

#End Region

    Public Sub New()
        ' Tento volání je vyžadováno návrháři.
        Me.InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
    End Sub
End Class

''' <summary>
''' Tagged with ClassificationVariablePresenter's type; it binds one variable's presenter through
''' DataContext.
''' </summary>
<Represents(GetType(SolbeLia.ProfileEditor.ClassificationVariablePresenter))>
<Theme("Light")>
<Theme("Dark")>
Public Class ClassificationVariableView2
    Inherits UserControl
    Implements IView

#Region "IView"

    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return Me.DataContext
        End Get
        Set(ByVal Presenter As IPresenter)
            Me.DataContext = Presenter
        End Set
    End Property

#End Region

    Public Sub New()
        ' Tento volání je vyžadováno návrháři.
        Me.InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
    End Sub
End Class

''' <summary>
''' Tagged with DirectoryRulePresenter's type; its structure is identical to the other rule views.
''' </summary>
<Represents(GetType(SolbeLia.ProfileEditor.DirectoryRulePresenter))>
<Theme("Light")>
<Theme("Dark")>
Public Class DirectoryRuleView2
    Inherits UserControl
    Implements IView

#Region "IView"

    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return Me.DataContext
        End Get
        Set(ByVal Presenter As IPresenter)
            Me.DataContext = Presenter
        End Set
    End Property

#End Region

    Public Sub New()
        ' Tento volání je vyžadováno návrháři.
        Me.InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
    End Sub
End Class

''' <summary>
''' Tagged with FixedClassificationEditorPresenter's type; this is the only control here with a load
''' handler.
''' </summary>
<Represents(GetType(SolbeLia.ProfileEditor.FixedClassificationEditorPresenter))>
<Theme("Light")>
<Theme("Dark")>
Public Class FixedClassificationEditorView2
    Inherits UserControl
    Implements IView

#Region "IView"

    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return Me.DataContext
        End Get
        Set(ByVal Presenter As IPresenter)
            Me.DataContext = Presenter
        End Set
    End Property

#End Region

    Public Sub New()
        ' Tento volání je vyžadováno návrháři.
        Me.InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
    End Sub

    ''' <summary>
    ''' Handles Me.Loaded runs this each time the control enters a loaded element tree, which WPF
    ''' may do more than once if the control is removed and added again, so one trace line is
    ''' written per load.
    ''' </summary>
    Private Sub FixedClassificationEditorView2_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ' The control itself is passed to UserInterfaceTheme.GetThemeName, and the returned name
        ' is only logged, never acted on.
        Dim CurrentThemeName = UserInterfaceTheme.GetThemeName(Me)
        ' TraceInformation sends the message to the configured trace listeners; with only the
        ' default listener, it reaches debugger output.
        Trace.TraceInformation("FixedClassificationEditorView2_Loaded: " & CurrentThemeName)
    End Sub

End Class

''' <summary>
''' Tagged with InheritedDirectoryNamePresenter's type; it is the inherited counterpart of the
''' directory-name editing views.
''' </summary>
<Represents(GetType(SolbeLia.ProfileEditor.InheritedDirectoryNamePresenter))>
<Theme("Light")>
<Theme("Dark")>
Public Class InheritedDirectoryNameView2
    Inherits UserControl
    Implements IView

#Region "IView"

    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return Me.DataContext
        End Get
        Set(ByVal Presenter As IPresenter)
            Me.DataContext = Presenter
        End Set
    End Property

#End Region

    Public Sub New()
        ' Tento volání je vyžadováno návrháři.
        Me.InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
    End Sub
End Class

''' <summary>
''' Tagged with InheritedFileNamePresenter's type, alongside ClassificationFileNameView2 for the
''' non-inherited case.
''' </summary>
<Represents(GetType(SolbeLia.ProfileEditor.InheritedFileNamePresenter))>
<Theme("Light")>
<Theme("Dark")>
Public Class InheritedFileNameView2
    Inherits UserControl
    Implements IView

#Region "IView"

    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return Me.DataContext
        End Get
        Set(ByVal Presenter As IPresenter)
            Me.DataContext = Presenter
        End Set
    End Property

#End Region

    Public Sub New()
        ' Tento volání je vyžadováno návrháři.
        Me.InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
    End Sub
End Class

''' <summary>
''' Tagged with InheritedVariablesPresenter's type; it pairs with
''' ClassificationVariablesEditorView2.
''' </summary>
<Represents(GetType(SolbeLia.ProfileEditor.InheritedVariablesPresenter))>
<Theme("Light")>
<Theme("Dark")>
Public Class InheritedVariablesEditorView2
    Inherits UserControl
    Implements IView

#Region "IView"

    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return Me.DataContext
        End Get
        Set(ByVal Presenter As IPresenter)
            Me.DataContext = Presenter
        End Set
    End Property

#End Region

    Public Sub New()
        ' Tento volání je vyžadováno návrháři.
        Me.InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
    End Sub
End Class

''' <summary>
''' Tagged with InheritedClassificationVariablePresenter's type, although the class name drops the
''' word Classification.
''' </summary>
<Represents(GetType(SolbeLia.ProfileEditor.InheritedClassificationVariablePresenter))>
<Theme("Light")>
<Theme("Dark")>
Public Class InheritedVariableView2
    Inherits UserControl
    Implements IView

#Region "IView"

    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return Me.DataContext
        End Get
        Set(ByVal Presenter As IPresenter)
            Me.DataContext = Presenter
        End Set
    End Property

#End Region

    Public Sub New()
        ' Tento volání je vyžadováno návrháři.
        Me.InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
    End Sub
End Class

''' <summary>
''' Tagged with RootDocumentRulePresenter's type; like every view here, it keeps its presenter only
''' in DataContext.
''' </summary>
<Represents(GetType(SolbeLia.ProfileEditor.RootDocumentRulePresenter))>
<Theme("Light")>
<Theme("Dark")>
Public Class RootDocumentRuleView2
    Inherits UserControl
    Implements IView

#Region "IView"

    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return Me.DataContext
        End Get
        Set(ByVal Presenter As IPresenter)
            Me.DataContext = Presenter
        End Set
    End Property

#End Region

    Public Sub New()
        ' Tento volání je vyžadováno návrháři.
        Me.InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
    End Sub
End Class

''' <summary>
''' Tagged with InternallySavedComponentRulePresenter's type; its structure is the same as the other
''' rule views.
''' </summary>
<Represents(GetType(SolbeLia.ProfileEditor.InternallySavedComponentRulePresenter))>
<Theme("Light")>
<Theme("Dark")>
Public Class InternallySavedComponentRuleView2
    Inherits UserControl
    Implements IView

#Region "IView"

    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return Me.DataContext
        End Get
        Set(ByVal Presenter As IPresenter)
            Me.DataContext = Presenter
        End Set
    End Property

#End Region

    Public Sub New()
        ' Tento volání je vyžadováno návrháři.
        Me.InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
    End Sub
End Class

''' <summary>
''' Tagged with TimestampRulePresenter's type; it is the last of the views sharing this pattern.
''' </summary>
<Represents(GetType(SolbeLia.ProfileEditor.TimestampRulePresenter))>
<Theme("Light")>
<Theme("Dark")>
Public Class TimestampRuleView2
    Inherits UserControl
    Implements IView

#Region "IView"

    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return Me.DataContext
        End Get
        Set(ByVal Presenter As IPresenter)
            Me.DataContext = Presenter
        End Set
    End Property

#End Region

    Public Sub New()
        ' Tento volání je vyžadováno návrháři.
        Me.InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
    End Sub
End Class
