' Presents the modes a user can switch to from the home mode. HomeModePresenter takes the
' application's available mode descriptors and skips the one whose key equals the home mode's key.
' It wraps each remaining descriptor in an AvailableModePresenter, which exposes the descriptor's
' description, tooltip and an activation command. The list is filled once, in the constructor, so
' later changes to the application's modes are not picked up.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.Security


Namespace SolbeLia.Library.Application


   ''' <summary>
   ''' One selectable mode. It copies the descriptor's text when constructed and builds an
   ''' ActivateModeCommandPresenter for it, using the application's license.
   ''' </summary>
   Public Class AvailableModePresenter
       Inherits PresenterBase
       Implements IAvailableModePresenter


      Private Readonly _license As ILicense


      Private Readonly _activateModeCommand As ICommandPresenter


      Private ReadOnly _description As String


      Private ReadOnly _toolTip As String


      Public Sub New(ByVal application As IApplication, ByVal mode As IApplicationModeDescriptor)

         MyBase.New(application)

         Me._activateModeCommand = New ActivateModeCommandPresenter(application, mode, application.License, True, Nothing)

         Me._description = mode.Description
         Me._toolTip = mode.ToolTip
      End Sub


      Public ReadOnly Property License As ILicense
         Get
            Return Me._license
         End Get
      End Property


#Region " IAvailableModePresenter Implementation "

      Public ReadOnly Property ActivateModeCommand As System.Windows.Input.ICommand Implements IAvailableModePresenter.ActivateModeCommand
         Get
            Return Me._activateModeCommand
         End Get
      End Property


      Public ReadOnly Property Description As String Implements IAvailableModePresenter.Description
         Get
            Return Me._description
         End Get
      End Property


      Public ReadOnly Property ToolTip As String Implements IAvailableModePresenter.ToolTip
         Get
            Return Me._toolTip
         End Get
      End Property

#End Region

   End Class


   Public Class HomeModePresenter
      Inherits PresenterBase
      Implements IHomeModePresenter


      Private ReadOnly _homeMode As HomeMode


      ''' <summary>
      ''' Filled only by UpdateAvailableModes during construction; nothing in this class clears it.
      ''' </summary>
      Private Readonly _availableModes As List(Of AvailableModePresenter) = New List(Of AvailableModePresenter)


      Friend Sub New(ByVal homeMode As HomeMode)
         MyBase.New(homeMode.Application)
         Me._homeMode = homeMode
         UpdateAvailableModes()
      End Sub


      Public ReadOnly Property NoneMode As HomeMode
         Get
            Return Me._homeMode
         End Get
      End Property


      Private Sub UpdateAvailableModes()
         For Each descriptor As IApplicationModeDescriptor In Me._homeMode.Application.AvailableModes
            ' Keys are compared with Equals, so the key type decides what counts as a match. A
            ' descriptor matching the home mode is never offered as a choice.
            If descriptor.Key.Equals(Me._homeMode.Key) Then Continue For
            Me._availableModes.Add(New AvailableModePresenter(Me._homeMode.Application, descriptor))
         Next descriptor
      End Sub


#Region " IHomeModePresenter Implementation "

      Public ReadOnly Property AvailableModes As IEnumerable(Of IAvailableModePresenter) Implements IHomeModePresenter.AvailableModes
         Get
            ' ToArray returns a fresh copy on each read, so callers cannot add to or remove from
            ' the internal list.
            Return Me._availableModes.ToArray()
         End Get
      End Property


      Public ReadOnly Property Header As String Implements IHomeModePresenter.Header
         Get
            ' The runtime type's full name, e.g. "SolbeLia.Library.Application.HomeModePresenter",
            ' or a derived class's name.
            Return Me.GetType().ToString()
         End Get
      End Property

#End Region


   End Class


End Namespace
