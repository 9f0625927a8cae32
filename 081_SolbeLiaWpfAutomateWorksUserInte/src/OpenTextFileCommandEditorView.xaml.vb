' Editor view for the open-text-file command, storing its presenter as DataContext for the
' bindings declared in XAML.
Imports SolbeLia.Interfaces.Application

<Represents(GetType(SolbeLia.AutomateWorks.OpenTextFileCommandEditorPresenter))> _
Partial Public Class OpenTextFileCommandEditorView
  Implements IView

  ''' <summary>
  ''' InitializeComponent loads the XAML markup, so named controls exist only after this call.
  ''' </summary>
  Public Sub New()
    InitializeComponent()
  End Sub

  Public Property Presenter As IPresenter Implements IView.Presenter
    Get
      Return DataContext
    End Get
    Set(ByVal Value As IPresenter)
      DataContext = Value
    End Set
  End Property
End Class
