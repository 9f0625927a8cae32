' Defines two groups of ResourceController commands. The first switches modes:
' ModeCommandBase.DoExecute hands TargetModeKey to Controller.ChangeModeTo, and each of the five
' subclasses only supplies a name, tooltip, icon and key. The second covers profiles: three
' commands forward to BrowseProfile, ReloadProfile or EditProfile on the controller's
' ResourceContainer. Every command here sets CanExecute to True in its constructor, so none starts
' out disabled.
Imports System.ComponentModel
Imports System.Windows.Markup
Imports SolbeLia.Wpf.Icons

Partial Public Class ResourceController

#Region "ResourceControllerCommand Icons"
#Region "ModeCommandBase Class"

  ''' <summary>
  ''' Switches the application mode to TargetModeKey. Mode commands are enabled from construction
  ''' on.
  ''' </summary>
  Public Class ModeCommandBase
    Inherits ResourceControllerCommand

#Region "Constructors"

    ''' <summary>
    ''' Both constructors enable the command as soon as the base constructor returns. TargetModeKey
    ''' is still Nothing at that point and is only assigned afterwards, in the subclass constructor.
    ''' </summary>
    Friend Sub New(ByVal controller As ResourceController, ByVal name As String, ByVal toolTip As String, ByVal icon As Windows.UIElement)
      MyBase.New(controller, name, toolTip, icon)
      Me.CanExecute = True
    End Sub

    ''' <summary>
    ''' This overload also passes a description to the base command. The Properties, Copy,
    ''' Properties in Table and Print commands use it.
    ''' </summary>
    Friend Sub New(ByVal controller As ResourceController, ByVal name As String, ByVal toolTip As String, ByVal description As String, ByVal icon As Windows.UIElement)
      MyBase.New(controller, name, toolTip, description, icon)
      Me.CanExecute = True
    End Sub

#End Region

    ''' <summary>
    ''' Each subclass sets this in its constructor. It is passed to
    ''' ResourceContainer.SetApplicationMode unchanged.
    ''' </summary>
    Protected Property TargetModeKey As String

    ''' <summary>
    ''' MyBase.DoExecute runs before the CanExecute check, so the base step happens even when the
    ''' command has been disabled.
    ''' </summary>
    Protected Overrides Sub DoExecute(ByVal parameter As Object)
      MyBase.DoExecute(parameter)
      If Not CanExecute Then
        Return
      End If
      ' An empty key or a missing controller makes the command do nothing.
      If Not String.IsNullOrEmpty(TargetModeKey) AndAlso Me.Controller IsNot Nothing Then
        If Controller IsNot Nothing Then
          ' The key is passed through without any checking here. For example, PrintModeCommand
          ' passes "SolbeLia.ObveVik.PrintMode" exactly as written in its constructor.
          Controller.ChangeModeTo(Me.TargetModeKey)
        End If
      End If
    End Sub

  End Class
  ''' <summary>
  ''' The mode commands differ only in their text, icon and TargetModeKey.
  ''' </summary>
  Public Class PropertiesModeCommand
    Inherits ModeCommandBase

    Public Sub New(ByVal controller As ResourceController)
      MyBase.New(controller, "Properties", "Properties", "Edit model properties.", New PropertiesModeIcon())
      ' The mode key and the display text are independent strings, so renaming the button text
      ' does not change which mode it selects.
      Me.TargetModeKey = "SolbeLia.ObveVik.TraditionalEditPropertiesMode"
    End Sub

  End Class
  Public Class CopyModeCommand
    Inherits ModeCommandBase

    Public Sub New(ByVal controller As ResourceController)
      MyBase.New(controller, "Copy", "Copy", "Copy model.", New CopyModeIcon())
      Me.TargetModeKey = "SolbeLia.ObveVik.CopyMode"
    End Sub

  End Class
  Public Class PropertiesInTableModeCommand
    Inherits ModeCommandBase

    Public Sub New(ByVal controller As ResourceController)
      MyBase.New(controller, "Properties in Table", "Properties in Table", "Edit properties in table.", New TableModeIcon())
      Me.TargetModeKey = "SolbeLia.ObveVik.EditPropertiesInTableMode"
    End Sub

  End Class
  ''' <summary>
  ''' Uses the constructor without a description.
  ''' </summary>
  Public Class NoneModeCommand
    Inherits ModeCommandBase

    Public Sub New(ByVal controller As ResourceController)
      MyBase.New(controller, "ObveVik Home", "ObveVik Home", New ObveVikLogoIcon2())
      Me.TargetModeKey = "SolbeLia.ObveVik.NoneMode"
    End Sub

  End Class
  Public Class PrintModeCommand
    Inherits ModeCommandBase

    Public Sub New(ByVal controller As ResourceController)
      MyBase.New(controller, "Print", "Print", "Print documents.", New PrintModeIcon())
      Me.TargetModeKey = "SolbeLia.ObveVik.PrintMode"
    End Sub

  End Class
#End Region

#End Region

#Region "Profile Commands"

#Region "BrowseProfileCommand"
  ''' <summary>
  ''' Always enabled. Does nothing once the controller or its container is Nothing, for example
  ''' after Terminate. The reload and edit commands behave the same way.
  ''' </summary>
  Public Class BrowseProfileCommand
    Inherits ResourceControllerCommand

#Region "Constructors"
    Friend Sub New(ByVal controller As ResourceController)
      MyBase.New(controller, "Browse", "Browse profile", New BrowseIcon())
      Me.CanExecute = True

    End Sub
#End Region

#Region "DoRedo"
    Protected Overrides Sub DoExecute(ByVal parameter As Object)
      MyBase.DoExecute(parameter)
      ' AndAlso short-circuits, so ResourceContainer is only read once Controller is known to be
      ' non-Nothing.
      If Controller IsNot Nothing AndAlso Controller.ResourceContainer IsNot Nothing Then
        ' The command only forwards the call. What browsing does is decided entirely by
        ' ResourceContainer.BrowseProfile.
        Controller.ResourceContainer.BrowseProfile()
      End If
    End Sub
#End Region
  End Class
#End Region

#Region "ReloadProfileCommand"
  Public Class ReloadProfileCommand
    Inherits ResourceControllerCommand

#Region "Constructors"
    Friend Sub New(ByVal controller As ResourceController)
      MyBase.New(controller, "Reload", "Reload profile", New ReloadIcon())
      Me.CanExecute = True

    End Sub
#End Region

#Region "DoRedo"
    Protected Overrides Sub DoExecute(ByVal parameter As Object)
      MyBase.DoExecute(parameter)
      If Controller IsNot Nothing AndAlso Controller.ResourceContainer IsNot Nothing Then
        ' Reloading is delegated in the same way, after the same two Nothing checks.
        Controller.ResourceContainer.ReloadProfile()
      End If
    End Sub
#End Region
  End Class
#End Region

#Region "EditProfileCommand"
  Public Class EditProfileCommand
    Inherits ResourceControllerCommand

#Region "Constructors"
    Friend Sub New(ByVal controller As ResourceController)
      MyBase.New(controller, "Edit", "Edit profile", New EditIcon())
      Me.CanExecute = True

    End Sub
#End Region

#Region "DoRedo"
    Protected Overrides Sub DoExecute(ByVal parameter As Object)
      MyBase.DoExecute(parameter)
      If Controller IsNot Nothing AndAlso Controller.ResourceContainer IsNot Nothing Then
        ' Editing is delegated to the container as well, and nothing is shown when the checks
        ' fail.
        Controller.ResourceContainer.EditProfile()
      End If
    End Sub
#End Region
  End Class
#End Region

#End Region

End Class
