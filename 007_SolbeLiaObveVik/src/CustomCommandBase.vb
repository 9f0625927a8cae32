' Base class for menu commands that are defined by a profile section. Id comes from that section.
' The localization path is built from an index that friend code assigns after construction.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ObveVik

Namespace SolbeLia.ObveVik

	Public MustInherit Class CustomCommandBase
		Inherits Library.MenuItemPresenterBase
		Implements ICustomCommand

		Private _section As ProfileSection
		Private _application As Application
		Private _index As Integer

		Protected Sub New(ByVal application As Application, ByVal section As ProfileSection)
			MyBase.New(application)
			_section = section
			_application = application
		End Sub

		Public ReadOnly Property Section As ProfileSection
			Get
				Return _section
			End Get
		End Property

		Public ReadOnly Property Id As String Implements ICustomCommand.Id
			Get
				Return _section.Id
			End Get
		End Property

		Public ReadOnly Property Application As Application
			Get
				Return _application
			End Get
		End Property

		''' <summary>
		''' Write-only, so the index can only be read back through LocalizationPath.
		''' </summary>
		Friend WriteOnly Property Index As Integer
			Set(value As Integer)
				_index = value
			End Set
		End Property

		Public Overrides ReadOnly Property LocalizationPath As String
			Get
				' An index of 3 gives "CustomCommand_3". If the index is never set, it stays 0 and
				' gives "CustomCommand_0".
				Return $"CustomCommand_{_index}"
			End Get
		End Property
	End Class

End Namespace
