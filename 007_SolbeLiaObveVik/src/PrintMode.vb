' Implements the batch mode for print profiles. The parameterized Activate takes the
' PrintModeSection from the first parameter and passes the rest on. While the mode is active, the
' CAD watchdog is disabled and document events are suspended; Terminate restores both. The mode
' also starts new CAD sessions through the watchdog, and it takes its target directory from its
' PrintModePresenter.
Imports System.Collections.Generic
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.Cad

Namespace SolbeLia.ObveVik
 <Mode(GetType(PrintModeSection))>
 Public Class PrintMode
  Inherits BatchMode

#Region "Constructors"

  Public Sub New(application As IApplication)
   MyBase.New(application)
  End Sub

#End Region 'Constructors

#Region "Properties"

  ''' <summary>
  ''' Stays Nothing until Activate(parameters) has run.
  ''' </summary>
  Public Overrides ReadOnly Property ModeSection As ModeSection
   Get
    Return Me._modeSection
   End Get
  End Property

#End Region 'Properties

#Region "Methods"

  Private _modeSection As PrintModeSection

  ''' <summary>
  ''' The first parameter must be the PrintModeSection, e.g. {section, a, b} leaves {a, b} for the
  ''' base; an empty array makes Dequeue throw.
  ''' </summary>
  Public Overrides Sub Activate(parameters() As Object)
   Dim queue As New Queue(Of Object)(parameters)
   Me._modeSection = CType(queue.Dequeue, PrintModeSection)
   MyBase.Activate(queue.ToArray)
   Me.Application.GetService(Of ICadWatchdog).IsEnabled = False
  End Sub

  ''' <summary>
  ''' The watchdog is re-enabled before base termination, and document events only after it.
  ''' </summary>
  Public Overrides Sub Terminate()
   Me.Application.GetService(Of ICadWatchdog).IsEnabled = True
   MyBase.Terminate()
   Me.Application.EnableDocumentEvents()
  End Sub

  ''' <summary>
  ''' The new session is started from any existing document context, with the given window
  ''' visibility and size.
  ''' </summary>
  Friend Function StartNewCadSession(hidden As Boolean, maximizeWindow As Boolean, windowWidth As Integer, windowHeight As Integer) As IDocumentContext
   Dim context = Me.Application.GetService(Of IDocumentContextService).GetContext(DocumentContextType.Any)
   Dim watchdog = Me.Application.GetService(Of ICadWatchdog)
   Return watchdog.StartNewContext(hidden, maximizeWindow, windowWidth, windowHeight, context)
  End Function

  ''' <summary>
  ''' Document events stay off from here until Terminate turns them back on.
  ''' </summary>
  Public Overrides Sub Activate()
   Me.Application.DisableDocumentEvents()
   MyBase.Activate()
  End Sub

  Protected Overrides Function SelectedItemId(item As Item) As String
   Return item.Id
  End Function

  Public Overrides Function CreatePresenter() As BatchModePresenter
   Return New PrintModePresenter(Me)
  End Function

  ''' <summary>
  ''' The cast relies on CreatePresenter having produced a PrintModePresenter.
  ''' </summary>
  Public Overrides ReadOnly Property TargetDirectory As String
   Get
    Return CType(Me.Presenter, PrintModePresenter).TargetDirectory
   End Get
  End Property

#End Region 'Methods

End Class 'PrintMode
End Namespace 'SolbeLia.ObveVik
