' Defines three classification rule sections and five builtin container sections that make up a
' profile's XML tree. The rule sections match a directory prefix, an internally saved component,
' or a reference to another classification. Each rule builds its own namespaced XML element with a
' fresh GUID Id, reports whether it is static and which parameter paths it reads, and answers
' AppliesTo for a CAD selection. The builtin sections give only an element name, a display name
' and an Index. GlobalClassificationsSection also repairs a classification reference by swapping
' the text after its last '@' for the Id of a mode's classifications section.
Imports System.IO
Imports System.Xml.Linq
Imports System.Diagnostics
Imports SolbeLia.Library.Xml.Contracts
Imports SolbeLia.Library.Settings
Imports SolbeLia.Interfaces

Namespace SolbeLia.ObveVik

    ''' <summary>
    ''' A rule that matches selections whose full path begins with a configured directory; it
    ''' depends only on its own stored value.
    ''' </summary>
    Public Class DirectoryRuleSection
        Inherits ClassificationRuleSectionBase

        ''' <summary>
        ''' Initializes <see cref="DirectoryRuleSection"/> instance wrapping existing 
        ''' section element stored in <paramref name="parent"/> section.
        ''' </summary>      
        Public Sub New(ByVal parent As ProfileSection,
                       ByVal serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Public Sub New(ByVal parent As ClassificationSection,
                       ByVal serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal element As XElement)
            MyBase.New(element)
        End Sub

        ''' <summary>
        ''' Always static, because the result depends only on the stored DirectoryName and the
        ''' selection path, never on classification parameters.
        ''' </summary>
        Public Overrides ReadOnly Property IsStatic As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' An empty array, since this rule reads no parameters.
        ''' </summary>
        Public Overrides ReadOnly Property ReferencedParameterPaths As IEnumerable(Of String)
            Get
                Return {}
            End Get
        End Property

        ''' <summary>
        ''' Reads return the cached property value and writes go through the property's Value, so
        ''' the setting is kept in the section's element.
        ''' </summary>
        <PropertyCategory("Behavior")>
        <IsEditableProperty()>
        Public Property DirectoryName As String
            Get
                Return [Property]("DirectoryName").CachedValue
            End Get
            Set(value As String)
                [Property]("DirectoryName").Value = value
            End Set
        End Property


        ''' <summary>
        ''' Each call makes a new GUID, so every newly created rule element carries a distinct Id
        ''' under the cw namespace prefix.
        ''' </summary>
        Protected Overrides Function CreateElement() As XElement
            Dim result As XElement = <cw:DirectoryNameRule Id=<%= System.Guid.NewGuid().ToString() %>
                                         xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd"/>
            Return result
        End Function


        ''' <summary>
        ''' A null selection is logged as a warning and gives False instead of throwing; the logger
        ''' argument is not consulted here.
        ''' </summary>
        Public Overrides Function AppliesTo(selection As Interfaces.Cad.ISelection, logger As Interfaces.Application.ILogger) As Boolean
            If selection Is Nothing Then
                Using New SolbeLia.Library.TraceCategory

                    Trace.TraceWarning("Cannot evaluate rule. Selection is null.")
                End Using

                Return False
            End If

            ' Environment variables are expanded only when the value contains '%', so a plain path
            ' is compared exactly as stored.
            Dim directoryPath As String = DirectoryName
            If directoryPath.Contains("%"c) Then
                directoryPath = Environment.ExpandEnvironmentVariables(directoryPath)
            End If

            ' A case-insensitive text prefix test under the current culture, not a test on path
            ' segments: "C:\Parts" matches "c:\parts\bolt.prt" and also "C:\PartsOld\x.prt".
            Return selection.FullPath.StartsWith(directoryPath, StringComparison.CurrentCultureIgnoreCase)
        End Function
    End Class

    ''' <summary>
    ''' A rule that matches a file by two fixed markers, one in the file name and one in its
    ''' directory path.
    ''' </summary>
    Public Class InternallySavedComponentRuleSection
        Inherits ClassificationRuleSectionBase

        Public Sub New(ByVal parent As ProfileSection,
                       ByVal serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Public Sub New(ByVal parent As ClassificationSection,
                       ByVal serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal element As XElement)
            MyBase.New(element)
        End Sub

        ''' <summary>
        ''' Always static, because only the selection path is inspected.
        ''' </summary>
        Public Overrides ReadOnly Property IsStatic As Boolean
            Get
                Return True
            End Get
        End Property

        Public Overrides ReadOnly Property ReferencedParameterPaths As IEnumerable(Of String)
            Get
                Return {}
            End Get
        End Property

        Protected Overrides Function CreateElement() As XElement
            Dim result As XElement = <cw:InternallySavedComponentRule Id=<%= System.Guid.NewGuid().ToString() %>
                                         xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd"/>
            Return result
        End Function


        ''' <summary>
        ''' Same null guard as the other rules: warn, then return False.
        ''' </summary>
        Public Overrides Function AppliesTo(selection As Interfaces.Cad.ISelection, logger As Interfaces.Application.ILogger) As Boolean
            If selection Is Nothing Then
                Using New SolbeLia.Library.TraceCategory

                    Trace.TraceWarning("Cannot evaluate rule. Selection is null.")
                End Using

                Return False
            End If

            ' The file name and the directory are split from the same full path, so each marker is
            ' looked for only in its own part.
            Dim name As String = System.IO.Path.GetFileName(selection.FullPath)
            Dim directoryPath As String = System.IO.Path.GetDirectoryName(selection.FullPath)

            ' Both tests must hold, for example "C:\x\VC~~12\part^asm.prt" gives True, while
            ' "C:\x\part^asm.prt" gives False for lack of "VC~~" in the directory.
            Return name.Contains("^"c) And directoryPath.Contains("VC~~")
        End Function
    End Class

    ''' <summary>
    ''' A rule that delegates to another classification section, letting one classification reuse
    ''' another's match logic.
    ''' </summary>
    Public Class ClassificationRuleSection
        Inherits ClassificationRuleSectionBase

        ''' <summary>
        ''' Initializes <see cref="ClassificationRuleSection"/> instance wrapping existing 
        ''' section element stored in <paramref name="parent"/> section.
        ''' </summary>      
        Public Sub New(ByVal parent As ProfileSection,
                       ByVal serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Public Sub New(ByVal parent As ClassificationSection,
                       ByVal serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal element As XElement)
            MyBase.New(element)
        End Sub

        ''' <summary>
        ''' Static when nothing is referenced; otherwise it inherits the referenced classification's
        ''' answer.
        ''' </summary>
        Public Overrides ReadOnly Property IsStatic As Boolean
            Get
                Return Classification Is Nothing OrElse Classification.IsStatic
            End Get
        End Property

        ''' <summary>
        ''' Passes through the referenced classification's parameter paths, or an empty array when
        ''' none is set.
        ''' </summary>
        Public Overrides ReadOnly Property ReferencedParameterPaths As IEnumerable(Of String)
            Get
                Return If(Classification Is Nothing,
                    New String() {},
                    Classification.ResolveReferencedParameterPaths)
            End Get
        End Property

        ''' <summary>
        ''' Holds a reference to another profile section rather than a plain value; reads use the
        ''' cached typed value.
        ''' </summary>
        <PropertyCategory("Behavior")>
        <IsProfileSectionReference()>
        Public Property Classification As ClassificationSectionBase
            Get
                Return Me.TypedProperty(Of ClassificationSectionBase)("Classification").CachedValue
            End Get
            Set(value As ClassificationSectionBase)
                Me.TypedProperty(Of ClassificationSectionBase)("Classification").TypedValue = value
            End Set
        End Property

        Protected Overrides Function CreateElement() As XElement
            Dim result As XElement = <cw:ClassificationRule Id=<%= System.Guid.NewGuid().ToString() %>
                                         xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd"/>
            Return result
        End Function


        Public Overrides Function AppliesTo(selection As Interfaces.Cad.ISelection, logger As Interfaces.Application.ILogger) As Boolean
            If selection Is Nothing Then
                Using New SolbeLia.Library.TraceCategory

                    Trace.TraceWarning("Cannot evaluate rule. Selection is null.")
                End Using

                Return False
            End If

            ' The property is read once into a local so the null check and the later calls use the
            ' same instance.
            Dim referencedClassification As ClassificationSectionBase = Classification
            If (referencedClassification Is Nothing) Then Return False
            ' A referenced classification with no ClassificationsSection ancestor gives False even
            ' though it exists.
            Dim parentClassifications As ClassificationsSection = referencedClassification.FindParent(Of ClassificationsSection)
            If (parentClassifications Is Nothing) Then Return False
            Return referencedClassification.AppliesTo(selection, logger)
        End Function

        ''' <summary>
        ''' Supplies the choices offered for the Classification property; all other properties fall
        ''' through to the base.
        ''' </summary>
        Friend Overrides Function GetPotentialValuesFor(prop As ProfileSectionProperty) As IEnumerable(Of Object)
            If prop.PropertyInfo.Name = "Classification" Then
                Dim parentClassifications As ClassificationsSection = Me.FindParent(Of ClassificationsSection)
                Dim currentSection As ClassificationSectionBase = Me.FindParent(Of ClassificationSectionBase)

                'We need to prevent cyclic references which would cause the element to be referenced as its own parent...
                Dim potentialValues As List(Of ClassificationSectionBase) = parentClassifications.FindChildren(Of ClassificationSectionBase)(Nothing).ToList
                ' Nothing is placed first so the editor can offer clearing the reference.
                potentialValues.Insert(0, Nothing)
                ' Except removes the classification that encloses this rule, so it cannot pick
                ' itself; as a set operation it also drops duplicate entries.
                Return potentialValues.Except({currentSection})
            End If

            Return MyBase.GetPotentialValuesFor(prop)
        End Function
    End Class

    ''' <summary>
    ''' Builtin container for rules; its Index is 3, after Variables 0, Validations 1 and Default
    ''' Values 2.
    ''' </summary>
    Public Class ClassificationRulesSection
        Inherits BuiltinProfileSection

        Friend Sub New(ByVal e As XElement)
            MyBase.New(e)
        End Sub

        Friend Sub New()
            MyBase.New()
        End Sub

        Protected Overrides ReadOnly Property Index As Integer
            Get
                return 3
            End Get
        End Property

        Public Overrides ReadOnly Property DisplayName As String
            Get
                Return "Rules"
            End Get
        End Property

        Protected Overrides Function CreateElement() As XElement
            Return <cw:ClassificationRules xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd"/>
        End Function
    End Class

    Public Class ClassificationVariableValidationsSection
        Inherits BuiltinProfileSection

        Friend Sub New(ByVal e As XElement)
            MyBase.New(e)
        End Sub

        Friend Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Index 1 places Validations between Variables and Default Values.
        ''' </summary>
        Protected Overrides ReadOnly Property Index As Integer
            Get
                return 1
            End Get
        End Property

        Public Overrides ReadOnly Property DisplayName As String
            Get
                Return "Validations"
            End Get
        End Property

        Protected Overrides Function CreateElement() As XElement
            Return <cw:ClassificationRules xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd"/>
        End Function
    End Class

    Public Class ClassificationVariablesSection
        Inherits BuiltinProfileSection

        Friend Sub New(ByVal e As XElement)
            MyBase.New(e)
        End Sub

        Friend Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Index 0 puts Variables first among these builtin sections.
        ''' </summary>
        Protected Overrides ReadOnly Property Index As Integer
            Get
                return 0
            End Get
        End Property

        Public Overrides ReadOnly Property DisplayName As String
            Get
                Return "Variables"
            End Get
        End Property

        Protected Overrides Function CreateElement() As XElement
            Return <cw:ClassificationVariables xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd"/>
        End Function
    End Class

    Public Class ClassificationDefaultValuesSection
        Inherits BuiltinProfileSection

        Friend Sub New(ByVal e As XElement)
            MyBase.New(e)
        End Sub

        Friend Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Index 2 places Default Values before Rules.
        ''' </summary>
        Protected Overrides ReadOnly Property Index As Integer
            Get
                return 2
            End Get
        End Property

        Public Overrides ReadOnly Property DisplayName As String
            Get
                Return "Default Values"
            End Get
        End Property

        Protected Overrides Function CreateElement() As XElement
            Return <cw:ClassificationDefaultValues xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd"/>
        End Function
    End Class

    ''' <summary>
    ''' Builtin container for global classifications; it also repairs references that point into a
    ''' mode.
    ''' </summary>
    Public Class GlobalClassificationsSection
        Inherits BuiltinProfileSection

        Friend Sub New(ByVal parent As ClassificationSection,
                       ByVal serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Friend Sub New()
            MyBase.New()
        End Sub

        Friend Sub New(ByVal element As XElement)
            MyBase.New(element)
        End Sub

        Protected Overrides Function CreateElement() As XElement
            Return <cw:GlobalClassifications xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd"/>
        End Function


        ''' <summary>
        ''' Only the reference text is rewritten; when the reference cannot be resolved, the section
        ''' is left untouched.
        ''' </summary>
        Friend Sub TryFixBrokenClassification(brokenSection As IClassificationReferringSection)
            Dim classificationReference As String = brokenSection.ClassificationRef
            ' References without '@' are not in the "prefix@id" form this repair handles, so they
            ' are skipped.
            If String.IsNullOrEmpty(classificationReference) OrElse Not classificationReference.Contains("@") Then Return

            ' Last takes the text after the final '@': "a@b@c" gives "c".
            Dim classsificationId As String = classificationReference.Split("@"c).Last
            ' The id is looked up among the root section's modes, not among classifications.
            Dim foundMode As ModeSection = Me.RootSection.Modes.FindChild(Of ModeSection)(classsificationId)

            If foundMode IsNot Nothing Then
                Dim modeClassifications As ClassificationsSection = foundMode.GetClassifications

                ' A mode with no classifications section gives nothing to point at, so the
                ' reference stays as it was.
                If modeClassifications Is Nothing Then Return

                ' Keeps everything up to and including the last '@' and appends the
                ' classifications Id: with "abc@m1" and a mode whose classifications Id is "k7",
                ' the result is "abc@k7".
                brokenSection.ClassificationRef = classificationReference.Substring(0, classificationReference.LastIndexOf("@"c) + 1) &
                        modeClassifications.Id
            End If
        End Sub
    End Class
End Namespace
