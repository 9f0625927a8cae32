' Turns a string key into a new XML element template for a profile editor, built with Visual Basic
' XML literals in one of the six namespaces imported here. Most templates are single empty
' elements carrying the placeholder Id "TempId". Several keys instead return a small prebuilt
' subtree, such as a content row that pairs a label with an input control. A key with no literal
' case falls through to the registered component processors and is matched against their runtime
' type names. Each literal is evaluated anew on every call, so each call returns a new element
' tree.
Imports <xmlns:pd="http://www.solbelia.com/Schemas/Cad/ParameterDefinition.1.1.0.xsd">
Imports <xmlns:pl="http://www.solbelia.com/Schemas/Cad/ParameterLink.1.1.0.xsd">
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.5.10.0.xsd">
Imports <xmlns:data="http://www.solbelia.com/Schemas/Data.1.1.0.xsd">
Imports <xmlns:scr="http://www.solbelia.com/Schemas/Scripting/ScriptHost.1.1.0.xsd">
Imports <xmlns:fn="http://www.solbelia.com/Schemas/Cad/FileNames.1.2.0.xsd">

Imports SolbeLia.Cad

''' <summary>
''' Holds no state; the single shared method is the whole class.
''' </summary>
Public Class ProfileElementFactory

    ''' <summary>
    ''' The key is compared against each Case string in turn and the first match builds the result.
    ''' A key that matches no case and no component processor returns Nothing, so the result can be
    ''' null.
    ''' </summary>
    Public Shared Function CreateProfileElement(ByVal key As String) As XElement

        Select Case key

            Case "ParameterDefinitionGroup"

                ' Every Id-bearing template uses the same literal "TempId", so two elements from
                ' two calls carry identical Id values; nothing here makes them unique.
                Dim parameterDefinitionGroupElement As XElement = <pd:ParameterDefinitionGroup Id="TempId"/>

                Return parameterDefinitionGroupElement

            Case "ParameterDefinition"

                Dim parameterDefinitionElement As XElement = <pd:ParameterDefinition Id="TempId"/>

                Return parameterDefinitionElement

            Case "ParameterLinkDefinition"

                Dim parameterLinkDefinitionElement As XElement = <pl:ParameterLinkDefinition Id="TempId"/>

                Return parameterLinkDefinitionElement

            Case "ParameterLinkType"

                Dim parameterLinkTypeElement As XElement = <pl:ParameterLinkType Id="TempId"/>

                Return parameterLinkTypeElement

            Case "ParameterLinkItem"

                ' Some templates, such as this item and the content row below, get no Id attribute
                ' at all.
                Dim parameterLinkItemElement As XElement = <pl:ParameterLinkItem/>

                Return parameterLinkItemElement

            Case "ParameterLink"

                ' This link element lives in the profile namespace, unlike the definition and type
                ' elements above, which use the parameter-link namespace.
                Dim parameterLinkElement As XElement = <cw:ParameterLink Id="TempId"/>

                Return parameterLinkElement

            Case "UserInterface"

                Dim userInterfaceElement As XElement = <cw:UserInterface Id="TempId"/>

                Return userInterfaceElement

            Case "ContentRow"

                Dim contentRowElement As XElement = <cw:ContentRow/>

                Return contentRowElement

            Case "TabControl"

                Dim tabControlElement As XElement = <cw:TabControl Id="TempId"/>

                ' A new tab control starts with one tab item child.
                tabControlElement.Add(<cw:TabItem Id="TempId"/>)

                Return tabControlElement

            Case "TabItem"

                Dim tabItemElement As XElement = <cw:TabItem Id="TempId"/>

                Return tabItemElement

            ' The "Material" key builds a content row rather than a Material element: a 100-wide
            ' label with header "Material", a text box, and a 19-wide "..." button holding an
            ' empty context menu, each with Id "TempId".
            Case "Material"

                Dim contentRowElement As XElement = <cw:ContentRow/>

                contentRowElement.Add(<cw:Label Id="TempId" Width="100" Header="Material"/>)

                contentRowElement.Add(<cw:TextBox Id="TempId"/>)

                contentRowElement.Add(<cw:Button Id="TempId" Width="19" Height="*" Header="...">
                                              <cw:ContextMenu Id="TempId"/>
                                          </cw:Button>)

                Return contentRowElement

            Case "DataSet"

                Dim dataSetElement As XElement = <data:DataSet Id="TempId"/>

                Return dataSetElement

            Case "DataTable"

                Dim dataTableElement As XElement = <data:DataTable Id="TempId"/>

                ' The table is seeded with one column, "Column1" of type System.String, and below
                ' it one empty row.
                dataTableElement.Add(<data:Columns>
                                             <data:Column Id="Column1" DataType="System.String"/>
                                         </data:Columns>)

                dataTableElement.Add(<data:Rows>
                                             <data:Row/>
                                         </data:Rows>)

                Return dataTableElement

            Case "DataView"

                Dim dataViewElement As XElement = <data:DataView Id="TempId"/>

                ' A new data view comes with one filter child already in place.
                dataViewElement.Add(<data:DataFilter Id="TempId"/>)

                Return dataViewElement

            Case "DataFilter"

                Dim dataFilterElement As XElement = <data:DataFilter Id="TempId"/>

                Return dataFilterElement

            Case "Button"

                Dim buttonElement As XElement = <cw:Button Id="TempId"/>

                Return buttonElement

            Case "RadioButton"

                Dim radioButtonElement As XElement = <cw:RadioButton Id="TempId"/>

                Return radioButtonElement

            Case "Label"

                ' The variable name says radio button, but the element built is a label, 100 wide
                ' and right-aligned.
                Dim radioButtonElement As XElement = <cw:Label Id="TempId" Width="100" HorizontalAlignment="Right"/>

                Return radioButtonElement

            Case "CheckBox"

                Dim radioButtonElement As XElement = <cw:CheckBox Id="TempId"/>

                Return radioButtonElement

            Case "ComboBox"

                ' The "ComboBox" key, like "TextBox" below, returns a content row holding a
                ' 100-wide label and then the control, not the bare control.
                Dim contentRowElement As XElement = <cw:ContentRow/>

                contentRowElement.Add(<cw:Label Id="TempId" Width="100"/>)

                contentRowElement.Add(<cw:ComboBox Id="TempId"/>)

                Return contentRowElement

            Case "AutoFill"

                ' This element is in the parameter-definition namespace and has no Id.
                Dim autoFillElement As XElement = <pd:AutoFill/>

                Return autoFillElement

            Case "GroupBox"

                Dim groupBoxElement As XElement = <cw:GroupBox Id="TempId"/>

                Return groupBoxElement

            Case "TextBox"

                Dim contentRowElement As XElement = <cw:ContentRow/>

                contentRowElement.Add(<cw:Label Id="TempId" Width="100"/>)

                contentRowElement.Add(<cw:TextBox Id="TempId"/>)

                Return contentRowElement

            Case "ScriptActionDefinition"

                Dim scriptActionDefinitionElement As XElement = <scr:ScriptActionDefinition Id="TempId"/>

                Return scriptActionDefinitionElement

            Case "Setting"

                ' A setting is named through a Name attribute instead of an Id.
                Dim settingElement As XElement = <cw:Setting Name="TempId"/>

                Return settingElement

            Case "LegacyNumberGenerator"

                Dim legacyNumberGeneratorElement As XElement = <cw:LegacyNumberGenerator Id="TempId"/>

                Return legacyNumberGeneratorElement

            Case "SqlNumberGenerator"

                ' The default connection string points at a local SQL Express instance, a
                ' ObveVik catalog and integrated Windows security.
                Dim sqlNumberGeneratorElement As XElement = <cw:SqlNumberGenerator Id="TempId" ConnectionString="Data Source=.\SQLEXPRESS;Initial Catalog=ObveVik;Integrated Security=True"/>

                Return sqlNumberGeneratorElement

            Case "XmlNumberGenerator"

                Dim xmlNumberGeneratorElement As XElement = <cw:XmlNumberGenerator Id="TempId"/>

                Return xmlNumberGeneratorElement

            Case "FileSystemDataSource"

                Dim fileSystemDataSourceElement As XElement = <data:FileSystemDataSource Id="TempId"/>

                Return fileSystemDataSourceElement

            Case "XmlDataSource"

                ' This is the only data source template that sets a Type attribute, with the value
                ' "Default".
                Dim xmlDataSourceElement As XElement = <data:XmlDataSource Id="TempId" Type="Default"/>

                Return xmlDataSourceElement

            Case "DatabaseDataSource"

                Dim databaseDataSourceElement As XElement = <data:DatabaseDataSource Id="TempId"/>

                Return databaseDataSourceElement

            Case "TextFile"

                Dim textFileElement As XElement = <data:TextFile Id="TempId"/>

                Return textFileElement

            Case "XmlFile"

                Dim xmlFileElement As XElement = <data:XmlFile Id="TempId"/>

                Return xmlFileElement

            Case "MaterialDataSource"

                Dim materialDataSourceElement As XElement = <data:MaterialDataSource Id="TempId"/>

                Return materialDataSourceElement

            Case "Query"

                Dim queryElement As XElement = <data:Query Id="TempId"/>

                Return queryElement

            Case "Parameter"

                Dim parameterElement As XElement = <data:Parameter Id="TempId"/>

                Return parameterElement

            Case "FileNameDefinition"

                Dim fileNameDefinitionElement As XElement = <fn:FileNameDefinition Id="TempId"/>

                Return fileNameDefinitionElement

            Case "DirectoryNameDefinition"

                Dim directoryNameDefinitionElement As XElement = <fn:DirectoryNameDefinition Id="TempId"/>

                Return directoryNameDefinitionElement

            Case Else

                ' Keys with no literal case are looked up among the component processors held by
                ' the factory.
                Dim componentProcessors As ComponentProcessorCollection = ComponentProcessorFactory.ComponentProcessors

                ' A missing or empty processor collection skips the search and goes straight to
                ' returning Nothing.
                If componentProcessors IsNot Nothing AndAlso componentProcessors.Count > 0 Then
                    For Each processor As ComponentProcessor In componentProcessors
                        ' The key must equal the processor's simple runtime type name exactly,
                        ' using String.Equals, which is ordinal and case-sensitive. For example,
                        ' "Foo" does not match a type named "foo". If two processors have the same
                        ' type name, the first one in enumeration order wins.
                        If processor.GetType().Name.Equals(key) Then
                            ' The element returned here comes from the processor's own ToXml, not
                            ' from a literal in this method.
                            Return processor.ToXml()
                        End If
                    Next
                End If

                ' Reached when no case and no processor matched the key.
                Return Nothing

        End Select

    End Function

End Class
