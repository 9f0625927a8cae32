' Menu command that asks the application to edit the profile. It is enabled only when
' ProfileEditor.exe sits in the same folder as this assembly.
Imports SolbeLia.Interfaces.Application

Namespace SolbeLia.ObveVik
	Public Class EditProfileCommand
		Inherits Library.MenuItemPresenterBase

		Private _application As Application

		Public Sub New(ByVal application As Application)
			MyBase.New(application)

			_application = application

			UpdateState()
		End Sub

		Public Sub New(ByVal application As Application, ByVal localizationPath As String)
			MyBase.New(application, localizationPath)

			_application = application

			UpdateState()
		End Sub

		Protected Sub UpdateState()
			' The file is checked only when UpdateState runs. If the editor is added later, the
			' command stays disabled until UpdateState is called again.
			Dim path As String = IO.Path.GetDirectoryName(Me.GetType().Assembly.Location) & "\ProfileEditor.exe"
			Me.CanExecute = IO.File.Exists(path)
		End Sub

		Protected Overrides Sub DoExecute(ByVal parameter As Object)
			MyBase.DoExecute(parameter)

			_application.EditProfile()
			' Executed is raised only after EditProfile has returned.
			Me.OnExecuted(EventArgs.Empty)
		End Sub


	End Class
End Namespace
