' Two sections of the profile tree that wrap XML elements and keep their settings as attributes on
' them. UserInterfaceSection turns a cw:UserInterface element's tab controls and group boxes into
' child sections and can collect every VariableInputSection nested below it. VariableInputSection
' wraps a cw:Variable element and reaches its variable definition through the VariableRef
' attribute. It also checks the classifications of its enclosing ModeSection for that same
' reference, to tell whether it is used and where.
Imports System.Xml.Linq
Imports SolbeLia.ObveVik.Api
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">
Imports <xmlns:var="http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd">

Namespace SolbeLia.ObveVik

  ''' <summary>
  ''' Wraps a cw:UserInterface element; its built children are tab controls and group boxes, the
  ''' same two types ValidDropTypes allows.
  ''' </summary>
  Public Class UserInterfaceSection
    Inherits XmlElementSection

    Public Sub New(parent As UserInterfacesSection, child As SerializedProfileSection)
      MyBase.New(parent, child)
    End Sub

    Public Sub New(parent As ProfileSection, e As XElement)
      MyBase.new(parent, e)
    End Sub

    Public Sub New(parent As ProfileSection)
      MyBase.New(parent)
    End Sub

#Region "Properties"

    Public Property Name As String
      Get
        Return Element.@Name
      End Get
      Set(value As String)
        Element.@Name = value
      End Set
    End Property

    Public Property Description As String
      Get
        Return Element.@Description
      End Get
      Set(value As String)
        Element.@Description = value
      End Set
    End Property

    Public Property ClassificationRef As String
      Get
        Return Element.@ClassificationRef
      End Get
      Set(value As String)
        Element.@ClassificationRef = value
      End Set
    End Property

#End Region

#Region "Functions"

    ''' <summary>
    ''' Matches direct child elements by local name only, so the namespace is not checked and other
    ''' elements get no section; the base call runs after these children are added.
    ''' </summary>
    Public Overrides Sub CreateChildren()
      Dim x As XElement
      For Each x In Element.Elements
        Select Case x.Name.LocalName
          Case "TabControl"
            AddChild(New TabsSection(Me, x), -1)
          Case "GroupBox"
            AddChild(New GroupBoxSection(Me, x), -1)
        End Select
      Next
      MyBase.CreateChildren()
    End Sub

    Protected Overrides Function CreateElement() As XElement
      Dim uiElement As XElement = <cw:UserInterface Id="TempId"/>
      Return uiElement
    End Function

    ''' <summary>
    '''   Returns all children recursively.
    ''' </summary>
    Public ReadOnly Property AllVariableInputSections As IEnumerable(Of VariableInputSection)
      Get
        ' Built anew on each read, so the result is a snapshot of the current tree.
        Dim variableInputSections As List(Of VariableInputSection) = New List(Of VariableInputSection)()
        ' Declared before assignment so the lambda can call itself recursively.
        Dim helper As Action(Of ProfileSection)
        helper = Sub(ps As ProfileSection)
                   Dim section As ProfileSection
                   For Each section In ps.Children
                     ' Exact type match, so subclasses of VariableInputSection are not collected.
                     If section.GetType Is GetType(VariableInputSection) Then
                       variableInputSections.Add(DirectCast(section, VariableInputSection))
                     End If

                     ' Recurses into every child, matching or not, giving a depth-first pre-order
                     ' list.
                     helper(section)
                   Next
                 End Sub
        helper(Me)
        Return variableInputSections
      End Get
    End Property

#End Region

#Region "Overrides"

    Public Overrides ReadOnly Property ValidDropTypes As IEnumerable(Of Type)
      Get
        Return {GetType(GroupBoxSection), GetType(TabsSection)}
      End Get
    End Property

    Public Overrides ReadOnly Property DragDropBehavior As DragDropBehavior
      Get
        Return DragDropBehavior.CanBeCopied
      End Get
    End Property

#End Region

  End Class

  Public Class VariableInputSection
    Inherits UserInterfaceElementSection

    Public Sub New(parent As GroupBoxSection,
                   serializedSection As SerializedProfileSection)
      MyBase.New(parent, serializedSection)
    End Sub

    Public Sub New(parent As ProfileSection)
      MyBase.New(parent)
    End Sub

    Public Sub New(parent As ProfileSection, e As XElement)
      MyBase.New(parent, e)
    End Sub

#Region "Properties"

    Public ReadOnly Property VariableSection As VariableSection
      Get
        ' Looked up through the root's variables by VariableRef on each read, not cached, so it
        ' follows changes to the attribute.
        Return Root.Variables.FindChild(Of VariableSection)(VariableRef)
      End Get
    End Property

    Public Property VariableRef As String
      Get
        Return Element.@VariableRef
      End Get
      Set(value As String)
        Element.@VariableRef = value
      End Set
    End Property

#End Region

#Region "Overrides"

    Protected Overrides Function CreateElement() As XElement
      Dim variableInputElement As XElement = <cw:Variable Id="TempId"/>
      Return variableInputElement
    End Function

    Public Overrides Sub CreateChildren()
      Dim x As XElement
      ' Only direct cw:Command children become CommandSection children, before the base
      ' CreateChildren runs.
      For Each x In Element.<cw:Command>
        AddChild(New CommandSection(Me, x), -1)
      Next
      MyBase.CreateChildren()
    End Sub

    Public ReadOnly Property IsUnused As Boolean
      Get
        Dim parentMode As ModeSection = Me.FindParent(Of ModeSection)()

        ' Outside a ModeSection the input is never reported as unused.
        If parentMode Is Nothing Then
          Return False
        End If

        ' Searches every var:Variable descendant of the mode's classifications element; VB string
        ' = treats a missing attribute as empty, so with no VariableRef set, elements lacking one
        ' count as uses.
        Dim variableRefs = parentMode.Classifications.Element...<var:Variable>.Where(Function(e) e.@VariableRef = VariableRef).Select(Function(e) e)
        Return variableRefs.Count() = 0
      End Get
    End Property

    Public Function ResolveUsedInClassifications() As IEnumerable(Of ClassificationSectionBase)
      Dim classifications = New List(Of ClassificationSectionBase)()
      Dim parentMode = Me.FindParent(Of ModeSection)()

      ' No enclosing ModeSection yields an empty list, not Nothing.
      If parentMode Is Nothing Then
        Return classifications
      End If

      Dim helper As Action(Of ClassificationSectionBase)
      helper = Sub(c As ClassificationSectionBase)
                 Dim variable As ClassificationVariable
                 For Each variable In c.Variables
                   ' An empty VariableRef matches nothing; the Contains check lists a
                   ' classification once even when several of its variables match.
                   If Not String.IsNullOrEmpty(VariableRef) AndAlso variable.VariableRef = VariableRef AndAlso Not classifications.Contains(c) Then
                     classifications.Add(c)
                   End If
                 Next

                 Dim section As ClassificationSectionBase
                 ' Recursion continues whether or not this classification matched, so nested
                 ' classifications are reported too.
                 For Each section In c.Children
                   helper(section)
                 Next
               End Sub

      Dim cls As ClassificationSectionBase
      For Each cls In parentMode.Classifications.Children
        helper(cls)
      Next
      Return classifications
    End Function

#End Region

#Region "Overrides"

    Public Overrides ReadOnly Property DragDropBehavior As DragDropBehavior
      Get
        Return DragDropBehavior.CanBeCopied
      End Get
    End Property

#End Region

  End Class

End Namespace
