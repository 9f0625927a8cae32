' Base for document commands. It resolves the command's file name to an absolute path that
' subclasses read through EffectiveFileName.
Imports System.IO
Imports SolbeLia.Cad
Imports SolbeLia.Interfaces.Cad
Imports DocumentCommand = SolbeLia.Interfaces.Cad.DocumentCommand


Namespace SolbeLia.SolidWorks.CadSession
	Public MustInherit Class DocumentCommandImplementation
		Inherits ModelingCommandImplementation(Of DocumentCommand)

		Friend Sub New (info as DocumentCommand, context as DocumentContext)
			MyBase.New (info, context)
		End Sub

		Public ReadOnly Property EffectiveFileName As String
			Get
				Dim result As String

				Dim directoryNames As New List (Of String)
				
				Dim fileName = Command.EffectiveFileName
				' Rooted names are used as given. Relative ones are joined after
				' SourceInfo.RootDirectoryName with the directory separator, so "parts\a.sldprt"
				' under "C:\work" becomes "C:\work\parts\a.sldprt" before ToAbsolutePath.
				If Path.IsPathRooted (fileName) Then
					result = fileName
				Else
					directoryNames.Add (Command.SourceInfo.RootDirectoryName)
					directoryNames.Add (Command.EffectiveFileName)
					result = DocumentPrefixCommand.ToAbsolutePath (String.Join (Path.DirectorySeparatorChar, directoryNames))
				End If

				Return result
			End Get
		End Property
	End Class
End Namespace
