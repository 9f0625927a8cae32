Imports System.Globalization
Imports System.Xml.Linq
Imports Microsoft.Win32
Imports <xmlns:set="http://www.solbelia.com/Schemas/Settings.1.1.0.xsd">

''' <summary>
''' Wraps one set:SettingResource element. Edits made through Sections go straight into that
''' element, which is compared with the copy taken when it was wrapped, loaded or saved to report
''' unsaved changes. In the registry, each section is a subkey of RegistryKeyName under the current
''' user and each setting a string value of its section's key.
''' </summary>
Public Class SettingResource

    Private _element As XElement
    Private _originalElement As XElement
    Private _registryKeyName As String

    Public Sub New()
        Me.New(<set:SettingResource/>)
    End Sub

    ''' <summary>
    ''' The element is wrapped, not copied, so edits change the document it belongs to.
    ''' </summary>
    Public Sub New(ByVal source As XElement)
        _element = source
        _originalElement = New XElement(source)
    End Sub

    Public Property RegistryKeyName As String
        Get
            Return _registryKeyName
        End Get
        Set(ByVal value As String)
            _registryKeyName = value
        End Set
    End Property

    Public ReadOnly Property Sections As SectionCollection
        Get
            Return New SectionCollection(_element, Me)
        End Get
    End Property

    Public ReadOnly Property HasChanges As Boolean
        Get
            Return Not XNode.DeepEquals(_element, _originalElement)
        End Get
    End Property

    ''' <summary>
    ''' Returns a copy, so adding it to another document leaves this resource's element in place.
    ''' </summary>
    Public Function ToXml() As XElement
        Return New XElement(_element)
    End Function

    Public Shared Function LoadFrom(ByVal fileName As String) As SettingResource
        Return New SettingResource(XDocument.Load(fileName).Root)
    End Function

    Public Sub SaveTo(ByVal fileName As String)
        Dim document As New XDocument(New XElement(_element))
        document.Save(fileName)
        _originalElement = New XElement(_element)
    End Sub

    ''' <summary>
    ''' Adds the sections and values found under RegistryKeyName to those already held; a missing
    ''' key reads nothing.
    ''' </summary>
    Public Sub ReadFromRegistry()
        Using key As RegistryKey = Registry.CurrentUser.OpenSubKey(_registryKeyName)
            If key IsNot Nothing Then
                For Each subKeyName As String In key.GetSubKeyNames()
                    Using subKey As RegistryKey = key.OpenSubKey(subKeyName)
                        ReadSection(subKey, Me.Sections(subKeyName))
                    End Using
                Next
            End If
        End Using
    End Sub

    Private Shared Sub ReadSection(ByVal key As RegistryKey, ByVal section As Section)
        For Each valueName As String In key.GetValueNames()
            section.Settings(valueName).Value = Convert.ToString(key.GetValue(valueName), CultureInfo.InvariantCulture)
        Next
        For Each subKeyName As String In key.GetSubKeyNames()
            Using subKey As RegistryKey = key.OpenSubKey(subKeyName)
                ReadSection(subKey, section.Sections(subKeyName))
            End Using
        Next
    End Sub

    ''' <summary>
    ''' Writes every setting that holds a value; settings that were never given one are skipped.
    ''' </summary>
    Public Sub WriteToRegistry()
        Using key As RegistryKey = Registry.CurrentUser.CreateSubKey(_registryKeyName)
            For Each sectionElement As XElement In _element.<set:Sections>.<set:Section>
                WriteSection(key, sectionElement)
            Next
        End Using
    End Sub

    Private Shared Sub WriteSection(ByVal parentKey As RegistryKey, ByVal sectionElement As XElement)
        Using key As RegistryKey = parentKey.CreateSubKey(sectionElement.@Name)
            For Each settingElement As XElement In sectionElement.<set:Settings>.<set:Setting>
                If Not settingElement.IsEmpty Then
                    key.SetValue(settingElement.@Name, settingElement.Value, RegistryValueKind.String)
                End If
            Next
            For Each childElement As XElement In sectionElement.<set:Sections>.<set:Section>
                WriteSection(key, childElement)
            Next
        End Using
    End Sub

End Class
