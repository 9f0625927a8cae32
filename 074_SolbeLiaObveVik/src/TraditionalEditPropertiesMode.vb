' Defines the properties-editing mode. It builds the controller, passing it the special-attribute
' definitions read from the profile's General settings. It extends the base resources with a
' SelectedItemProxy that shares the documents' parameter definitions; CancelCommand looks this
' proxy up by the same key. The user interface is produced by transforming the profile's XML with
' an embedded stylesheet.
Imports System.Xml.XPath
Imports SolbeLia.Cad
Imports SolbeLia.Cad.Document
Imports SolbeLia.Cad.Proxies
Imports SolbeLia.ObveVik.Mode
Imports SolbeLia.Library
Imports SolbeLia.Library.Xml
Imports SolbeLia.Wpf
Imports System.Xml.Linq
Imports SolbeLia.ObveVik.Resources
Imports SolbeLia.ObveVik.Controllers
Imports SolbeLia.ObveVik.Profile
Imports System.Windows
Imports System.Windows.Controls

''' <summary>
''' Mode used to edit document properties in the traditional user interface.
''' </summary>
''' <remarks></remarks>
<ModeAttribute()> _
	Public Class TraditionalEditPropertiesMode
	Inherits SolbeLia.ObveVik.Mode

	Public Overrides ReadOnly Property Name() As String
		Get
			Return "Properties"
		End Get
	End Property

	Public Overrides ReadOnly Property Description() As String
		Get
			Return "Edit document properties in traditional ObveVik user interface"
		End Get
	End Property

	Public Overrides Function CreateController(ByVal container As ResourceContainer) As ResourceController
		Dim editCtrl As TraditionalEditPropertiesController = New TraditionalEditPropertiesController(container, Me.Id)

		Dim specialAttributeDefinitions As String = String.Empty

		' read and set special attribute definitions setting from config manager
		specialAttributeDefinitions = container.Profile.Settings.Sections.Item("General").Settings.Item("SpecialAttributes").Value
		editCtrl.SpecialAttributeDefinitions = specialAttributeDefinitions

		Return editCtrl
	End Function

	Public Overrides Function CreateResources(ByVal container As ResourceContainer) As System.Windows.ResourceDictionary
		Dim resources As ResourceDictionary = MyBase.CreateResources(container)

		' The base resources must hold a DocumentCollection under the key Documents; its parameter
		' definitions are shared with the new proxy.
		Dim doc = CType(resources("Documents"), SolbeLia.Cad.DocumentCollection)

		Dim p As New Cad.Proxies.SelectedItemProxy
		p.ParameterDefinitions = doc.ParameterDefinitions
		resources.Add("SelectedItemProxy", p)
		Return resources

	End Function

	Public Overrides Function CreateUserInterface(ByVal container As ResourceContainer) As UIElement
		Dim ui As New TraditionalEditPropertiesUserInterface

		Try
			' The profile must be a VersionedXmlDocument; its root element is the input to the
			' transform.
			Dim data As XElement = CType(container.Profile, VersionedXmlDocument).Document.Root

			' PropertiesMode.xslt is read from this assembly's embedded resources.
			Dim uiTransform As IXPathNavigable = XmlProcessor.GetXmlDocumentFromResource( _
				GetType(TraditionalEditPropertiesMode).Assembly, "PropertiesMode.xslt")

			ui.Content = UIElementFactory.CreateUIElement(data.ToXPathNavigable, uiTransform)

		Catch ex As Exception
			Throw
		End Try

		Return ui
	End Function

	''' <summary>
	''' Writes the mode's id, name and description, together with an empty settings resource and a
	''' user-interface reference with Id UserInterface1, in the profile's schema namespaces.
	''' </summary>
	Public Overrides Function ToXml() As System.Xml.Linq.XElement
		Return <cw:TraditionalEditPropertiesMode Id=<%= Me.Id %> Name=<%= Me.Name %> Description=<%= Me.Description %>
					   xmlns:set="http://www.solbelia.com/Schemas/Settings.1.1.0.xsd"
					   xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.5.10.0.xsd">
					   <set:SettingResource/>
					   <cw:UserInterface Id="UserInterface1"/>
				   </cw:TraditionalEditPropertiesMode>
	End Function
End Class
