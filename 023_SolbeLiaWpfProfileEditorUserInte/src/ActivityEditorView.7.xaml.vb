Imports SolbeLia.ObveVik.Activities.Api
Imports SolbeLia.ObveVik.Activities.Api.Helpers
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Wpf.ProfileEditor.Icons

''' <summary>
''' Represents the element which represents the Editor view
''' </summary>
<Represents(GetType(Global.SolbeLia.ProfileEditor.ActivityEditor))>
Partial Public Class ActivityEditorView
    Inherits System.Windows.Controls.UserControl
    Implements IView

#Region "Constructor"
    ''' <summary>
    ''' Overload constructor
    ''' </summary>
    Public Sub New(ByVal model As Global.SolbeLia.ProfileEditor.ActivityEditor)
        ' Chaining to the parameterless constructor runs InitializeComponent first, so the
        ' XAML content exists before the model is assigned.
        Me.New()
        ' Stores the given editor model as this view's Model; the parameterless constructor
        ' leaves it unset.
        Me.Model = model
    End Sub

    ''' <summary>
    ''' Constructor
    ''' </summary>
    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
    End Sub
#End Region

End Class
