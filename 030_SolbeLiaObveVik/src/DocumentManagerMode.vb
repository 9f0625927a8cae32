Imports System.Windows
Imports System.Windows.Input
Imports System.Xml.Linq
Imports SolbeLia.Cad
Imports SolbeLia.Cad.Proxies
Imports SolbeLia.ObveVik.Controllers
Imports SolbeLia.ObveVik.Mode
Imports SolbeLia.ObveVik.Resources
Imports <xmlns:scr="http://www.solbelia.com/Schemas/Scripting/ScriptHost.1.1.0.xsd">
Imports <xmlns:dm="http://www.solbelia.com/Schemas/Cad/DocumentManager.1.2.0.xsd">
Imports <xmlns:pd="http://www.solbelia.com/Schemas/Cad/ParameterDefinition.1.1.0.xsd">
Imports <xmlns:set="http://www.solbelia.com/Schemas/Settings.1.1.0.xsd">
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.5.10.0.xsd">

''' <summary>
''' Shared instances, because WPF matches a routed command to its bindings by object identity,
''' so every source and binding must use these same objects.
''' </summary>
Public Class DocumentManagerModeCommands
    Public Shared ReadOnly HideColumn As New RoutedCommand
    Public Shared ReadOnly ShowColumn As New RoutedCommand
End Class

''' <summary>
''' Base for the document-manager modes. Subclasses replace the UI, controller, name and
''' description, and inherit the resources and profile XML.
''' </summary>
Public Class DocumentManagerMode
    Inherits Mode

    ''' <summary>
    ''' Creates the <see cref="ResourceDictionary"/> which contains the add-in's resources.
    ''' </summary>
    ''' <returns>The resources.</returns>
    ''' <remarks>Use this method to create any resources shared across the entire add-in.</remarks>
    Public Overrides Function CreateResources(container As Resources.ResourceContainer) As System.Windows.ResourceDictionary

        ' Call the default implementation to get the standard settings that apply for all modes.
        Dim resources As ResourceDictionary = MyBase.CreateResources(container)

        ' Add a collection for the Root components
        Dim rootComponents As ComponentCollection = New ComponentCollection()
        ' EditPropertiesInTableController.CancelCommand reads this key back and casts it to
        ' ComponentCollection, so the key and type must stay in step. ResourceDictionary.Add
        ' throws if the base implementation already added the key.
        resources.Add("RootComponents", rootComponents)

        ' Needs MyBase.CreateResources to have registered "Documents" as a DocumentCollection.
        ' Otherwise the cast or the next line throws.
        Dim documents As Cad.DocumentCollection = CType(resources.Item("Documents"), Cad.DocumentCollection)


        ' Create a new SelectedItemProxy
        Dim selection As SelectedItemProxy = New SelectedItemProxy()
        ' The proxy describes the selected item with the same parameter definitions as the
        ' document collection.
        selection.ParameterDefinitions = documents.ParameterDefinitions

        ' Add some User Interface resources.
        resources.Add("SelectedItemProxy", selection)

        ' The base dictionary, plus "RootComponents" and "SelectedItemProxy".
        Return resources

    End Function

    Public Overrides Function CreateUserInterface(container As ResourceContainer) As UIElement
        ' Default tree for document-manager modes; PrintMode and EditPropertiesInTableMode
        ' override it.
        Return New DocumentTree()
    End Function

    ''' <summary>
    ''' Creates the mode specific <see cref="ResourceController">controller</see> instance.
    ''' </summary>
    ''' <returns>The controller instance.</returns>
    Public Overrides Function CreateController(container As Resources.ResourceContainer) As Controllers.ResourceController

        ' Passes this mode's Id so the controller is created for this mode.
        Return New DocumentManagerController(container, Me.Id)

    End Function


    ''' <summary>
    ''' Returns the Xml representation of this instance.
    ''' </summary>
    ''' <returns></returns>
    Public Overrides Function ToXml() As System.Xml.Linq.XElement

        ' Create the main element with the mode's properties and the required namespaces
        Dim element As XElement = <cw:DocumentManagerMode Id=<%= Id %> Name=<%= Name %> Description=<%= Description %>>
                                          <set:SettingResource/>
                                          <pd:Parameters/>
                                          <dm:ComponentProcessors/>
                                          <scr:ScriptActions/>
                                      </cw:DocumentManagerMode>

        ' Only the mode attributes and empty section elements are written. The namespace URIs
        ' come from the file-level Imports, so changing an Import changes the profile XML
        ' produced.
        Return element
    End Function
End Class


''' <summary>
''' Keeps the resources and XML of DocumentManagerMode; only the UI, controller, name and
''' description differ.
''' </summary>
<ModeAttribute()>
Public Class EditPropertiesInTableMode
    Inherits DocumentManagerMode


    ''' <summary>
    ''' Creates the mode's user interface.
    ''' </summary>
    ''' <param name="container">The <see cref="ResourceContainer"/> which contains the resources used by
    ''' this mode.</param>
    ''' <returns>The root of the user interface.</returns>
    ''' <remarks>This method is only called once by the <see cref="IApplication"/> instance, after which
    ''' it is cached.</remarks>
    Public Overrides Function CreateUserInterface(container As ResourceContainer) As UIElement

        Return New EditPropertiesTree

    End Function


    ''' <summary>
    ''' Creates the mode specific <see cref="ResourceController">controller</see> instance.
    ''' </summary>
    ''' <returns>The controller instance.</returns>
    Public Overrides Function CreateController(container As Resources.ResourceContainer) As Controllers.ResourceController

        ' Create the controller
        Dim c As EditPropertiesInTableController = New EditPropertiesInTableController(container, Me.Id)

        ' Get the profile's settings
        Dim specialAttributeDefinitions As String = String.Empty

        ' Get the current value from the profile
        specialAttributeDefinitions = container.Profile.Settings.Sections("General").Settings("SpecialAttributes").Value

        ' Assign them to the controller
        c.SpecialAttributeDefinitions = specialAttributeDefinitions

        ' The setting is copied once, when the controller is created. A later change in the
        ' profile does not reach this controller.
        Return c
    End Function

    ''' <summary>
    ''' Gets the name of the <see cref="Mode">action</see>.
    ''' </summary>
    ''' <value>The name.</value>
    ''' <remarks>This value is used as a display name.</remarks>
    Public Overrides ReadOnly Property Name As String
        Get

            ' Display name, also written into the Name attribute of the profile XML.
            Return "PropertyTable"

        End Get
    End Property

    ''' <summary>
    ''' Gets the description of the <see cref="Mode">action</see>.
    ''' </summary>
    ''' <value>The name.</value>
    Public Overrides ReadOnly Property Description As String
        Get

            Return "Edit document properties in table"

        End Get
    End Property
End Class
