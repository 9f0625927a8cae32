Imports System.Windows.Input
Imports SolbeLia.Library.Application
Imports Xunit

Public Class ModeMenuTests

    ''' <summary>
    ''' The menu item of a mode follows the application's license: while the license is invalid it
    ''' cannot execute; once valid, executing it makes that mode the active one.
    ''' </summary>
    <Fact>
    Public Sub ModeMenuItemActivatesTheModeOnlyWhileTheLicenseIsValid()
        Dim license As New TestLicense With {.IsValid = False}
        Using app As New TestApplication(New TestSettings(), license)
            app.ActivateHomeMode()
            Assert.IsType(Of HomeMode)(app.ActiveMode)
            Dim survey = app.AvailableModes.Single(Function(d) d.ModeType Is GetType(SurveyMode))
            Dim item As ICommand = New ActivateModeMenuItem(app.Presenter, survey)

            Assert.False(item.CanExecute(Nothing))

            license.IsValid = True
            Assert.True(item.CanExecute(Nothing))
            item.Execute(Nothing)
            Assert.IsType(Of SurveyMode)(app.ActiveMode)
        End Using
    End Sub

    ''' <summary>
    ''' The activation mode's command is made to execute always, so a user without a valid license
    ''' can still reach the activation screen; an ordinary mode's command cannot.
    ''' </summary>
    <Fact>
    Public Sub CommandThatCanAlwaysExecuteIgnoresTheInvalidLicense()
        Dim license As New TestLicense With {.IsValid = False}
        Using app As New TestApplication(New TestSettings(), license)
            Dim survey = app.AvailableModes.Single(Function(d) d.ModeType Is GetType(SurveyMode))
            Dim gated As ICommand = New ActivateModeCommandPresenter(app, survey, license, False, Nothing)
            Dim always As ICommand = New ActivateModeCommandPresenter(app, survey, license, True, Nothing)

            Assert.False(gated.CanExecute(Nothing))
            Assert.True(always.CanExecute(Nothing))
            always.Execute(Nothing)
            Assert.IsType(Of SurveyMode)(app.ActiveMode)
        End Using
    End Sub

End Class
