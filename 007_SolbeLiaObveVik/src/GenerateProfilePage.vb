' Base page for wizard steps that build a new profile in memory and choose the file it will be
' saved to. Activate makes a fresh Profile and a save-as command, proposes a numbered file name in
' the user's personal folder, then calls the subclass's GenerateProfile to fill the profile.
' Choosing a file and confirming with OK replaces ProfileFileName, which the finish page later
' uses to save and load the profile.
Imports SolbeLia.Library.Application

Imports SolbeLia.ObveVik.Profile

Namespace SolbeLia.ObveVik

    Public MustInherit Class GenerateProfilePage
        Inherits ProfileWizardPage

        ''' <summary>
        ''' Shared by all instances and raised on every Activate, so default names count up within
        ''' the process: Generated Profile 1.cwpx, then Generated Profile 2.cwpx.
        ''' </summary>
        Private Shared _generatedProfileCount As Integer = 1

        Sub New(parent As ProfileWizardPresenter, previousPage As ProfileWizardPage)
            MyBase.New(parent, previousPage)

            Title = "Save Profile"
        End Sub

        ''' <summary>
        ''' Created in Activate, so SaveProfileAsCommand returns Nothing until the page has been
        ''' activated once.
        ''' </summary>
        Private WithEvents _saveAsCommand As SaveFileAsCommand

        Public ReadOnly Property SaveProfileAsCommand() As SaveFileAsCommand
            Get
                Return _saveAsCommand
            End Get
        End Property

        Private _profileFileName As String
        Public Property ProfileFileName() As String
            Get
                Return _profileFileName
            End Get
            Private Set(value As String)
                _profileFileName = value
                OnPropertyChanged(New System.ComponentModel.PropertyChangedEventArgs("ProfileFileName"))
            End Set
        End Property

        Private _profile As Profile
        Public ReadOnly Property Profile() As Profile
            Get
                Return _profile
            End Get
        End Property

        ''' <summary>
        ''' Called at the end of Activate, once Profile and ProfileFileName are set; subclasses fill
        ''' Profile here.
        ''' </summary>
        Protected MustOverride Sub GenerateProfile()

        Public Overrides Function GetNextPage(previousPage As WizardPagePresenter) As WizardPagePresenter
            ' Each call builds a new finish page linked to this one, which reads Profile and
            ' ProfileFileName from it.
            Return New FinishPagePresenter(CType(Parent, ProfileWizardPresenter), Me)
        End Function

        Public Overrides Sub Activate()
            MyBase.Activate()

            ' Every activation starts from a new, empty profile, so returning to this page
            ' discards the earlier one.
            _profile = New Profile(ServiceContainer)

            _saveAsCommand = New SaveFileAsCommand(ServiceContainer, Nothing, "ObveVik Profiles (*.cwpx)|*.cwpx", False)

            Dim _initial_directory As String = Environment.GetFolderPath(Environment.SpecialFolder.Personal)
            Dim _initial_file_name = String.Format("Generated Profile {0}.cwpx", _generatedProfileCount)
            _generatedProfileCount += 1

            _saveAsCommand.InitialDirectory = _initial_directory
            _saveAsCommand.SelectedFileName = _initial_file_name

            ' With a personal folder such as C:\Users\x\Documents and a counter of 2, this gives
            ' C:\Users\x\Documents\Generated Profile 2.cwpx.
            ProfileFileName = _initial_directory & System.IO.Path.DirectorySeparatorChar & _initial_file_name

            GenerateProfile()
        End Sub

        Private Sub _saveAsCommand_Executed(sender As Object, e As System.EventArgs) Handles _saveAsCommand.Executed
            ' A cancelled dialog keeps the earlier file name.
            If CType(e, Library.Application.DialogResultEventArgs).Result = System.Windows.Forms.DialogResult.OK Then
                ProfileFileName = _saveAsCommand.SelectedFileName
            End If
        End Sub
    End Class
End Namespace
