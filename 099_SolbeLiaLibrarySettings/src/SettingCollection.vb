Imports System.Xml.Linq
Imports <xmlns:set="http://www.solbelia.com/Schemas/Settings.1.1.0.xsd">

''' <summary>
''' The set:Setting elements under the set:Settings child of a section element.
''' </summary>
Public Class SettingCollection

    Private ReadOnly _sectionElement As XElement
    Private ReadOnly _root As SettingResource

    Friend Sub New(ByVal sectionElement As XElement, ByVal root As SettingResource)
        _sectionElement = sectionElement
        _root = root
    End Sub

    ''' <summary>
    ''' Names match ignoring case, as registry key and value names do. A missing setting is
    ''' created and attached without a value.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal name As String) As Setting
        Get
            Dim settingsElement As XElement = _sectionElement.<set:Settings>.FirstOrDefault()
            If settingsElement Is Nothing Then
                settingsElement = <set:Settings/>
                _sectionElement.Add(settingsElement)
            End If

            Dim settingElement As XElement = (From s In settingsElement.<set:Setting> Where String.Equals(s.@Name, name, StringComparison.OrdinalIgnoreCase)).FirstOrDefault()
            If settingElement Is Nothing Then
                settingElement = <set:Setting Name=<%= name %>/>
                settingsElement.Add(settingElement)
            End If

            Return New Setting(settingElement, _root)
        End Get
    End Property

End Class
