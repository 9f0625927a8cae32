' Models one user interface with a name, a description and a classification reference, and holds
' its tab controls and group boxes. Legacy conversion maps every child element by local name to a
' TabsSection or a GroupBoxSection and fails on any other child. AllVariableInputSections walks
' the whole section tree below it to gather variable inputs. ToString prefixes the name with the
' owning mode's display name.
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik
Partial Public Class UserInterfaceSection
	Inherits UserDefinedProfileSection

#Region "Constructors"
	'----------------------------------------------------------------------------------------------------------------------------
	Public Sub New(parent As UserInterfacesSection, child As SerializedProfileSection)
		MyBase.New(parent, child)
	End Sub

	'----------------------------------------------------------------------------------------------------------------------------
	Friend Sub New(e As System.Xml.Linq.XElement)
		MyBase.New(e)
	End Sub

	'----------------------------------------------------------------------------------------------------------------------------
	Public Sub New()
	End Sub

#End Region

#Region "Properties"
	'----------------------------------------------------------------------------------------------------------------------------
	<IsEditableProperty()>
	Public Property Name() As String
		Get
			Return [Property]("Name").Value
		End Get

		Set(ByVal value As String)
			[Property]("Name").Value = value
		End Set
	End Property

	'----------------------------------------------------------------------------------------------------------------------------
	<IsEditableProperty()>
	Public Property Description() As String
		Get
			Return [Property]("Description").Value
		End Get

		Set(ByVal value As String)
			[Property]("Description").Value = value
		End Set
	End Property

	'----------------------------------------------------------------------------------------------------------------------------
	Public Property ClassificationRef() As String
		Get
			' ClassificationRef is a plain string with no IsEditableProperty tag, unlike Name and
			' Description.
			Return [Property]("ClassificationRef").Value
		End Get

		Set(ByVal value As String)
			[Property]("ClassificationRef").Value = value
		End Set
	End Property

	'----------------------------------------------------------------------------------------------------------------------------
	Public Overrides ReadOnly Property DisplayName() As String
		Get
			' The display name mirrors Name.
			Return Name
		End Get
	End Property

#End Region

#Region "Legacy data converter"
	'----------------------------------------------------------------------------------------------------------------------------
	Protected Overrides Sub ParseLegacyData()
		' Element.Elements() takes every child regardless of namespace, and the function below
		' chooses the section type for each one. An interface named "Main" gets the title "Main
		' Contents".
		ParseLegacyData(Of UserInterfaceElementSection)(Element.Elements(), String.Format("{0} Contents", Name),
			Function(e As System.Xml.Linq.XElement) As UserInterfaceElementSection
				Dim localName = e.Name.LocalName
				' Only the local name is compared, so the child's namespace plays no part in the
				' match.
				If localName = "TabControl" Then Return New TabsSection(e)
				If localName = "GroupBox" Then Return New GroupBoxSection(e)

				' Any other child, such as a Variable element placed directly here, stops the
				' whole conversion with this exception.
				Throw New InvalidOperationException("Failed to parse user interface element:" + e.Name.LocalName)
			End Function)

		MyBase.ParseLegacyData()
	End Sub
#End Region

#Region "Methods"
	'----------------------------------------------------------------------------------------------------------------------------
	Protected Overrides Function CreateElement() As XElement
		Return <cw:UserInterface Id=<%= System.Guid.NewGuid().ToString() %>/>
	End Function

	'--------------------------------------------------------------------------------------------------------------------------
	''' <summary>
	''' Return an enumerable for all variables used by this section
	''' </summary>
	Public ReadOnly Property AllVariableInputSections() As IEnumerable(Of VariableInputSection)
		Get
			' A new list is built on every read, so the result reflects the tree at that moment,
			' and changing the list does not change the sections.
			Dim retval As New List(Of VariableInputSection)

			' Declared as Nothing first so that the lambda assigned next can call itself through
			' this variable.
			Dim resolver As Action(Of ProfileSection) = Nothing
			resolver =
			Sub(ByVal ps As ProfileSection)
				For Each child In ps.Children
					' This is an exact type comparison: subclasses such as NumberSequenceSection
					' fail the test and are not collected, though their children are still
					' searched.
					If child.GetType() Is GetType(VariableInputSection) Then
						retval.Add(DirectCast(child, VariableInputSection))
					End If

					' Recursion continues into every child, matched or not. Inputs nested at any
					' depth, for example interface > tab control > tab > group box > input, are
					' found in depth-first order.
					resolver(child)
				Next
			End Sub

			resolver(Me)
			Return retval
		End Get
	End Property

	'--------------------------------------------------------------------------------------------------------------------------
	Public Overrides Function ToString() As String
		Dim modeSection = FindParent(Of ModeSection)()
		' Without a ModeSection ancestor, "?" is used, for example "? / User Interface Main".
		If modeSection Is Nothing Then Return String.Format("{0} / User Interface {1}", "?", Name)

		Return String.Format("{0} / User Interface {1}", modeSection.DisplayName, Name)
	End Function

#End Region
End Class
End Namespace
