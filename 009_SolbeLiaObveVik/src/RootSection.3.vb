' Top section of a profile document, bound to its root XML element. It reads and writes the header
' texts and an optional legacy script, and it exposes the built-in child sections such as
' variables, lists and features. ParseLegacyData and CreateChildren walk the children in a fixed
' order: file and directory names go first when parsing, and features go last when creating.
' CreateChildren also moves the features element so that it sits right after the lists element.
' CreateProfileExpressionService builds an expression service whose parts and converters resolve
' references against these same variables and child sections.
Imports System.Runtime.InteropServices
Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.Library
Imports System.Xml.Linq
Imports System.Xml.XPath
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">
Imports <xmlns:sh="http://www.solbelia.com/Schemas/Scripting/ScriptHost.1.1.0.xsd">

Namespace SolbeLia.ObveVik
Partial Public Class RootSection
    Inherits AttachedXmlElementSection

    ''' <summary>
    ''' Binds to the profile's document element and keeps the profile for the Profile property.
    ''' </summary>
    Friend Sub New(profile As Profile)
        MyBase.New(profile.DocumentElement)
        _profile = profile
    End Sub

    Friend Sub New(e As XElement)
        MyBase.New(e)
        CreateElements()
    End Sub

    Public Overrides ReadOnly Property IsBuiltinSection As Boolean
        Get
            Return True
        End Get
    End Property

    Public ReadOnly Property Profile As Profile

    Public Property ProfileDescription As String
        Get
            ' First throws if the root has no cw:Header or the header has no
            ' cw:ProfileDescription. The same holds for the setter and for ProfileComments.
            Return Element.<cw:Header>.First().<cw:ProfileDescription>.First().Value
        End Get
        Set(value As String)
            Element.<cw:Header>.First().<cw:ProfileDescription>.First().Value = value
        End Set
    End Property

    Public Property ProfileComments As String
        Get
            Return Element.<cw:Header>.First().<cw:Comments>.First().Value
        End Get
        Set(value As String)
            Element.<cw:Header>.First().<cw:Comments>.First().Value = value
        End Set
    End Property

    Public Property LegacyScript As String
        Get
            ' Yields Nothing when there is no sh:Script, when it has no sh:Code, or when the code
            ' text is empty. XElement.Value is never Nothing, so the nested check below reduces to
            ' the empty test.
            Dim script = Element.<sh:Script>.FirstOrDefault()
            If script Is Nothing Then
                Return Nothing
            End If
            Dim code = script.<sh:Code>.FirstOrDefault()
            If code Is Nothing Then
                Return Nothing
            End If
            If code.Value IsNot Nothing Then
                If String.IsNullOrEmpty(code.Value) Then
                    Return Nothing
                End If
            End If
            Return code.Value
        End Get
        Set(value As String)
            ' The setter never creates a script: with no sh:Script or sh:Code it does nothing. An
            ' empty or Nothing value removes the whole sh:Script element, after which later sets
            ' do nothing as well.
            Dim script = Element.<sh:Script>.FirstOrDefault()
            If script Is Nothing Then
                Exit Property
            End If
            Dim code = script.<sh:Code>.FirstOrDefault()
            If code Is Nothing Then
                Exit Property
            End If
            If String.IsNullOrEmpty(value) Then
                script.Remove()
            Else
                code.Value = value
            End If
        End Set
    End Property

    Public Overrides ReadOnly Property Id As String
        Get
            ' Cuts the type name at its last "Section", so RootSection yields "Root".
            Return Me.GetType().Name.Substring(0, Me.GetType().Name.LastIndexOf("Section"))
        End Get
    End Property

    Public ReadOnly Property Variables As VariablesSection
        Get
            Return _variables
        End Get
    End Property

    Public ReadOnly Property NumberGenerators As NumberGeneratorsSection
        Get
            Return _numberGenerators
        End Get
    End Property

    Public ReadOnly Property SharedActivities As SharedActivitiesSection
        Get
            Return _sharedActivities
        End Get
    End Property

    Public ReadOnly Property Connections As ConnectionsSection
        Get
            Return _connections
        End Get
    End Property

    Public ReadOnly Property FileNames As FileNamesSection
        Get
            Return _fileNames
        End Get
    End Property

    Public ReadOnly Property DirectoryNames As DirectoryNamesSection
        Get
            Return _directoryNames
        End Get
    End Property

    Public ReadOnly Property Modes As ModesSection
        Get
            Return _modes
        End Get
    End Property

    Public ReadOnly Property Lists As ListsSection
        Get
            Return _lists
        End Get
    End Property

    Public ReadOnly Property Features As FeaturesSection
        Get
            Return _features
        End Get

    End Property

    Friend Sub ParseLegacyData()
        ' The child list is copied before any parsing, so the loop visits only the sections that
        ' existed at this point.
        Dim sections = Children.ToArray()


        ' File names are parsed first and directory names second, before every other child. The
        ' loop below skips both types so that neither is parsed twice.
        Dim lastFileNameSection = FindChildren(Of FileNamesSection)(Nothing).FirstOrDefault()
        If lastFileNameSection IsNot Nothing Then
            lastFileNameSection.ForceParseLegacyData()
        End If

        Dim lastDirectoryNameSection = FindChildren(Of DirectoryNamesSection)(Nothing).FirstOrDefault()
        If lastDirectoryNameSection IsNot Nothing Then
            lastDirectoryNameSection.ForceParseLegacyData()
        End If
        For Each s As ProfileSection In sections
            If TypeOf s Is FileNamesSection Or TypeOf s Is DirectoryNamesSection Then
                Continue For
            End If
            s.ForceParseLegacyData()
        Next


    End Sub

    Public Overrides Sub CreateChildren()
        CreateElements()

        ' Every other child builds its children first; features is left out here and built
        ' afterwards on its own.
        For Each section In Children.Except({_features}).ToArray()
            section.CreateChildren()
        Next

        _features.CreateChildren()
        Dim header = Element.<cw:Header>.FirstOrDefault()
        ' header is Nothing when the root lacks cw:Header, so this step needs a header whenever
        ' the lists element is still detached.
        If _lists.Element.Parent Is Nothing Then
            header.AddAfterSelf(_lists.Element)
        End If
        ' LINQ to XML adds a copy of an element that already has a parent. Without this Remove,
        ' the features element would be duplicated instead of moved next to lists.
        If _features.Element.Parent IsNot Nothing Then
            _features.Element.Remove()
        End If

        _lists.Element.AddAfterSelf(_features.Element)

    End Sub

    Private Function CreateExpressionConverters() As IEnumerable(Of IExpressionPartConverter)
        Dim list As New List(Of IExpressionPartConverter)()
        ' References are resolved through FindChild on Variables, through FindVariableByName, and
        ' through FindChild on this root. SeparatorConverter handles the separators.
        list.Add(New VariableReferenceConverter(Function([ref]) Variables.FindChild(Of VariableSection)([ref])))
        list.Add(New VariableNameReferenceConverter(Function([ref]) Variables.FindVariableByName([ref])))
        list.Add(New ProfileSectionConverter(Function([ref]) FindChild(Of ProfileSection)([ref])))
        list.Add(New SeparatorConverter())
        Return list
    End Function


    Public Function CreateProfileExpressionService() As IExpressionService
        Return New ExpressionService(Function()
                                         ' Builds a new list on every call: one part for each
                                         ' variable in Variables.AllVariables, then a single "-"
                                         ' separator part at the end.
                                         Dim parts As New List(Of ExpressionPart)()
                                         For Each variable As VariableSection In Variables.AllVariables
                                             Dim p As VariableSectionPart = New VariableSectionPart(variable)
                                             parts.Add(p)
                                         Next
                                         parts.Add(New SeparatorPart("-"))
                                         Return parts
                                     End Function,
                                     Function([ref] As String) As Object
                                         Dim section As Object = FindChild([ref], False)
                                         Return Nothing
                                     End Function,
                                     CreateExpressionConverters())
    End Function

End Class

End Namespace
