Imports System.Xml.XPath
Imports SolbeLia.Library.Xml
Imports SolbeLia.ObveVik
Imports Xunit
Imports <xmlns:var="http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd">

' The classic properties mode (074) is joined, not run, under Mono: its Mode base and screen are
' WPF. This covers what runs of its CreateUserInterface: the profile turned into the XAML that
' UIElementFactory loads, with the style sheet embedded in the modes assembly.
Public Class PropertiesModeTests

    ' Job 14: the classic properties mode builds its screen from the profile's variables.
    <Fact>
    Public Sub ClassicPropertiesMode_TurnsEachVariableOfTheProfileIntoABoundFieldBesideTheMainSelectionBox()
        Dim profile = <Profile>
                          <var:VariableDefinitions>
                              <var:VariableDefinition Id="1" Name="Description"/>
                              <var:VariableDefinition Id="2" Name="Material"/>
                          </var:VariableDefinitions>
                      </Profile>
        Dim styleSheet = XmlProcessor.GetXmlDocumentFromResource(GetType(ModeFactory).Assembly, "PropertiesMode.xslt")

        Dim xaml = XElement.Parse(XmlProcessor.TransformXml(profile.ToXPathNavigable(), styleSheet).CreateNavigator().OuterXml)

        Dim x As XNamespace = "http://schemas.microsoft.com/winfx/2006/xaml"
        Assert.Contains(xaml.Elements(), Function(e) CStr(e.Attribute(x + "Name")) = "MainSelectionBox")
        Assert.Equal({"{Binding Path=[Description]}", "{Binding Path=[Material]}"},
                     xaml.Elements().Where(Function(e) e.Name.LocalName = "TextBox").Select(Function(e) CStr(e.@Text)))
    End Sub

End Class
