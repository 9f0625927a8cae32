' Wraps one res:String element of a string resource document and reads or writes its text in the
' resource's current language. A string is identified by its Id attribute, and each language
' element under the first res:Languages node holds res:Value entries that point back to that Id
' through StringRef. ValueElement is looked up on every access, so a change of the resource's
' current language changes what Value returns.
Imports System
Imports System.Linq
Imports System.Windows
Imports System.Xml.Linq
Imports <xmlns:res="http://www.solbelia.com/Schemas/Library/StringResource.1.2.0.xsd">

Public Class [String]
    Private ReadOnly _stringResource As StringResource
    Private ReadOnly _stringElement As XElement
    Public Sub New(stringElement As XElement, stringResource As StringResource)
        Me._stringElement = stringElement
        Me._stringResource = stringResource
    End Sub
    ''' <summary>
    ''' Builds a detached res:String element with a new GUID as Id so value entries can reference
    ''' it; the element itself is not added to the document here.
    ''' </summary>
    Public Sub New(name As String, stringResource As StringResource)
        _stringElement = <res:String Name=<%= name %>
                             xmlns:res="http://www.solbelia.com/Schemas/Library/StringResource.1.2.0.xsd"/>
        _stringElement.@Id = Guid.NewGuid().ToString()
        Me._stringResource = stringResource
    End Sub
    Public Sub New(name As String, value As String, stringResource As StringResource)
        _stringElement = <res:String Name=<%= name %>
                             xmlns:res="http://www.solbelia.com/Schemas/Library/StringResource.1.2.0.xsd"/>
        _stringElement.@Id = Guid.NewGuid().ToString()
        Me._stringResource = stringResource
        ' SetValue goes through ValueElement, so this already adds a res:Value entry under the
        ' current language in the resource's document.
        Me.SetValue(value)
    End Sub
    Private ReadOnly Property LanguageName() As String
        Get
            Return _stringResource.CurrentLanguage.Name
        End Get
    End Property
    Public ReadOnly Property Element() As XElement
        Get
            Return _stringElement
        End Get
    End Property
    Friend ReadOnly Property Name() As String
        Get
            Return _stringElement.@Name
        End Get
    End Property
    Public Property Value() As String
        Get
            Return GetValue()
        End Get
        Set(value As String)
            SetValue(value)
        End Set
    End Property
    ''' <summary>
    ''' The getter stores defaultValue when the current text is null or empty, so reading has a side
    ''' effect: an empty string read with "OK" writes "OK" and returns it.
    ''' </summary>
    Public Property Value(defaultValue As String) As String
        Get
            If String.IsNullOrEmpty(GetValue()) Then
                SetValue(defaultValue)
            End If
            Return GetValue()
        End Get
        Set(value As String)
            SetValue(value)
        End Set
    End Property
    Private Function GetValue() As String
        Dim valueNode As XElement = Me.ValueElement
        If valueNode Is Nothing Then
            Return String.Empty
        End If
        Return valueNode.Value
    End Function
    ''' <summary>
    ''' The write is dropped when the current language has no element in the document.
    ''' </summary>
    Private Sub SetValue(newValue As String)
        Dim valueNode As XElement = Me.ValueElement
        If valueNode IsNot Nothing Then
            valueNode.Value = newValue
        End If
    End Sub
    ''' <summary>
    ''' Finds the current language's element by Name, then its res:Value whose StringRef equals this
    ''' Id; a missing entry is created and appended, so even a read adds an empty entry. Returns
    ''' Nothing only when the language is absent.
    ''' </summary>
    Private ReadOnly Property ValueElement() As XElement
        Get
            Dim StringID As String = _stringElement.@Id
            Dim eValue = From eLan In _stringResource.XmlDocument.Root.<res:Languages>.First.Elements
                         Where eLan.@Name.Equals(LanguageName)
                         Select eLan
            If eValue.Count = 0 Then
                Return Nothing
            End If
            Dim eLanguage = eValue.First
            Dim eLanValue = From eRef In eLanguage.<res:Value>
                            Where eRef.@StringRef.Equals(StringID)
                            Select eRef
            Dim eVal As XElement = Nothing
            If eLanValue.Count > 0 Then
                eVal = eLanValue.First
            Else
                eVal = <res:Value StringRef=<%= StringID %>></res:Value>
                eLanguage.Add(eVal)
            End If
            Return eVal
        End Get

    End Property

    Public Overloads Overrides Function ToString() As String
        Return Name
    End Function
End Class
