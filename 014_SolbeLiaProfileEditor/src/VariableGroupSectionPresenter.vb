Option Explicit On
Option Strict On

Imports SolbeLia.Interfaces.Application

''' <summary>
''' Members after None are numbered from 1 in order (Text = 1, DimensionLink = 9), so inserting or
''' reordering members changes their numeric values.
''' </summary>
Public Enum VariableType
  None = 0
  Text
  List
  Toggle
  DateTime
  User
  Material
  Color
  NumberSequence
  DimensionLink
End Enum

Public MustInherit Class VariableGroupSectionPresenter
  Inherits XmlElementSectionPresenter

#Region " Constructors "

  ''' <summary>
  ''' Loads an existing group and builds one child section per variable definition in its XML.
  ''' </summary>
  Protected Sub New(parent As ProfileSectionPresenter, e As System.Xml.Linq.XElement)
    MyBase.New(parent, e)

    Me.CreateVariables()
    Me.Header = Me.Name
  End Sub

  ''' <summary>
  ''' A new group is registered with the profile's VariableDefinitions before CreateVariables
  ''' runs. Its new element has no children, so no variables are added and the header starts as
  ''' Nothing.
  ''' </summary>
  Public Sub New(ByVal parent As ProfileSectionPresenter)

    MyBase.New(parent)

    ' Add Element to Dbs
    Me.Root.Profile.VariableDefinitions.Add(Me.Element)
    Me.CreateVariables()
    Me.Header = Me.Name
  End Sub

#End Region ' Constructors

#Region " Properties "

  Public Property Name() As String
    Get
      Return Me.Element.@Name
    End Get
    Set(ByVal value As String)
      Me.Element.@Name = value
      ' Keeps the tree header in step with the XML name; setting Header alone does not change
      ' the XML.
      MyBase.Header = value
    End Set
  End Property

  Public Property Description() As String
    Get
      Return Me.Element.@Description
    End Get
    Set(ByVal value As String)
      Me.Element.@Description = value
    End Set
  End Property

#End Region ' Properties

#Region " Methods "

  ' Helper Methods

  Private Sub CreateVariables()

    ' Only VariableDefinition elements in the VariableDefinition 1.0.0 namespace become child
    ' sections.
    For Each item In Me.Element.Elements(XName.Get("VariableDefinition", "http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd"))
      Dim variable = New VariableSectionPresenter(Me, item)
      Me.Children.Add(variable)
    Next
  End Sub

#End Region ' Methods

#Region " Overloads "
  Protected Overrides Function CreateElement() As System.Xml.Linq.XElement
    Return <var:VariableDefinitionGroup Id="TempId" xmlns:var="http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd">
             </var:VariableDefinitionGroup>
  End Function

  ''' <summary>
  ''' Dropping a section onto itself is refused. Any variable group section is accepted; variable
  ''' sections are compared by exact type, so a subclass of VariableSectionPresenter is not
  ''' accepted. Holding Ctrl gives Copy and anything else gives Move.
  ''' </summary>
  Public Overrides Function CanDrop(other As IDragDropItem, effects As System.Windows.DragDropEffects, keyStates As System.Windows.DragDropKeyStates) As System.Windows.DragDropEffects

    If (other Is Me) Then
      Return System.Windows.DragDropEffects.None
    ElseIf TypeOf other Is VariableGroupSectionPresenter Or other.GetType() Is GetType(VariableSectionPresenter) Then

      If (keyStates And System.Windows.DragDropKeyStates.ControlKey) = System.Windows.DragDropKeyStates.ControlKey Then

        ' Can drop copy of Individual operation to this point

        Return System.Windows.DragDropEffects.Copy
      Else

        ' Can drag and drop operation from one point to the other

        Return System.Windows.DragDropEffects.Move
      End If

    Else
      Return System.Windows.DragDropEffects.None
    End If

  End Function

  ''' <summary>
  ''' Only an exact VariableSectionPresenter goes into this group; any other section is placed in
  ''' the parent, beside this group.
  ''' </summary>
  Friend Overrides Function GetActualDropTarget(ByVal droppedSection As ProfileSectionPresenter, effects As System.Windows.DragDropEffects, keyStates As System.Windows.DragDropKeyStates) As ProfileSectionPresenter
    If (droppedSection.GetType() Is GetType(VariableSectionPresenter)) Then
      Return Me
    Else
      Return Me.Parent
    End If
  End Function

  Public Overrides Function ToString() As String
    Return String.Format("Variable Group {0}", Me.Name)
  End Function

#End Region ' Overloads

End Class
