Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library.Application

Namespace SolbeLia.ObveVik

    ''' <summary>
    ''' Menu item that activates the properties mode of one of the profile's mode sections.
    ''' </summary>
    Public Class ActivatePropertiesModeItem
        Inherits ActivateModeMenuItem

        Private ReadOnly _section As PropertiesModeSection

        Public Sub New(parent As IMenuItemPresenter, applicationPresenter As IApplicationPresenter, section As PropertiesModeSection)
            MyBase.New(parent, applicationPresenter, New ApplicationModeDescriptor(applicationPresenter.Application, GetType(PropertiesMode)), New Object() {section})
            _section = section
        End Sub

        ''' <summary>
        ''' The place of the mode among the profile's user-defined modes; it names the item's
        ''' callbacks in the CAD system ("UserDefinedMode_0").
        ''' </summary>
        Friend Property Index As Integer

        Public Overrides ReadOnly Property LocalizationPath As String
            Get
                Return $"UserDefinedMode.{Index}"
            End Get
        End Property

        ''' <summary>
        ''' The icon the profile gives the mode: the name of its ModeIcon, or the mode's own name
        ''' when it uses the default icon.
        ''' </summary>
        Public Shadows ReadOnly Property IconResourceKey As String
            Get
                If _section.Icon = ModeIcon.UseDefaultIcon Then Return _section.ModeName
                Return _section.Icon.ToString()
            End Get
        End Property

    End Class

End Namespace
