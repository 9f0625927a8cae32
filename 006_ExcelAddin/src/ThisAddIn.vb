Imports System.Globalization
Imports System.IO
Imports Microsoft.Office.Tools.Ribbon

Public Class ThisAddIn

    Private _stringResource As StringResource

    ''' <summary>
    ''' The add-in is installed in the AutomateWorks setup folder, beside the programs and the documentation the ribbon
    ''' starts; the code base is that folder also where the host loads a shadow copy.
    ''' </summary>
    Public Shared ReadOnly Property SetupDirectoryName As String
        Get
            Return Path.GetDirectoryName(New Uri(GetType(ThisAddIn).Assembly.CodeBase).LocalPath)
        End Get
    End Property

    Friend ReadOnly Property StringResource As StringResource
        Get
            Return _stringResource
        End Get
    End Property

    ''' <summary>
    ''' Labels of the ribbon's tab, groups and buttons, read from keys such as
    ''' "AutomateWorksTab.RunGroup.RunButton.Label"; a missing key keeps the designer's label.
    ''' </summary>
    Friend Sub Translate(ribbon As RibbonBase)
        For Each ribbonTab In ribbon.Tabs
            ribbonTab.Label = _stringResource.Translate(ribbonTab.Name & ".Label", ribbonTab.Label)
            For Each group In ribbonTab.Groups
                group.Label = _stringResource.Translate(String.Join(".", ribbonTab.Name, group.Name, "Label"), group.Label)
                For Each button In group.Items.OfType(Of RibbonButton)()
                    button.Label = _stringResource.Translate(String.Join(".", ribbonTab.Name, group.Name, button.Name, "Label"), button.Label)
                Next
            Next
        Next
    End Sub

    ''' <summary>
    ''' Loads the translations in the user's language where the file has it, otherwise in en-US.
    ''' </summary>
    Private Sub ThisAddIn_Startup() Handles Me.Startup
        _stringResource = New StringResource()
        _stringResource.Load(Path.Combine(SetupDirectoryName, "ExcelAddin.StringResource.xml"))
        Dim userLanguage = _stringResource.Languages.FirstOrDefault(Function(l) l.Name = CultureInfo.CurrentUICulture.Name)
        _stringResource.CurrentLanguage = If(userLanguage, _stringResource.CurrentLanguage)
    End Sub

End Class
