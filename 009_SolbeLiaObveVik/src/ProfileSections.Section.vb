' UserInterfaceSection is a named, described user interface made of tab controls and group boxes.
' Legacy parsing maps each direct child element by its local name, so TabControl becomes a
' TabsSection and GroupBox becomes a GroupBoxSection. Any other element name stops parsing with an
' InvalidOperationException. AllVariableInputSections walks the whole section subtree depth first
' and collects the variable inputs it finds, and ToString names the enclosing mode.
Imports System.Xml.Linq
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik

  ''' <summary>Represents a UserInterface defintion that can contain multiple GroupBoxSection's each containing multiple VariableInputSections </summary>
  Public Class UserInterfaceSection
    Inherits UserDefinedProfileSection

    Public Sub New(parent As ProfileSection, child As SerializedProfileSection)
      MyBase.New(parent, child)
    End Sub
    Friend Sub New(e As XElement)
      MyBase.New(e)
    End Sub
    Public Sub New()
    End Sub

    <IsEditableProperty>
    <PropertyCategory("GeneralProperties")>
    Public Property Name As String
      Get
        Return Me.Property("Name").Value
      End Get
      Set(value As String)
        Me.Property("Name").Value = value
      End Set
    End Property

    <IsEditableProperty>
    <PropertyCategory("GeneralProperties")>
    Public Property Description As String
      Get
        Return Me.Property("Description").Value
      End Get
      Set(value As String)
        Me.Property("Description").Value = value
      End Set
    End Property

    ''' <summary>
    ''' The raw reference string, with no typed counterpart in this class.
    ''' </summary>
    Public Property ClassificationRef As String
      Get
        Return Me.Property("ClassificationRef").Value
      End Get
      Set(value As String)
        Me.Property("ClassificationRef").Value = value
      End Set
    End Property

    Public Overrides ReadOnly Property DisplayName As String
      Get
        Return Me.Name
      End Get
    End Property

    Protected Overrides Sub ParseLegacyData()
      ' The factory runs for every direct child element regardless of namespace; only the local
      ' name is tested.
      ParseLegacyData(Of UserInterfaceElementSection)(Me.Element.Elements(), $"{Me.Name} Contents", Function(e)
                                                                                                      Select Case e.Name.LocalName
                                                                                                        Case "TabControl"
                                                                                                          Return New TabsSection(e)
                                                                                                        Case "GroupBox"
                                                                                                          Return New GroupBoxSection(e)
                                                                                                        Case Else
                                                                                                          Throw New InvalidOperationException($"Failed to parse user interface element:{e.Name.LocalName}")
                                                                                                      End Select

                                                                                                    End Function)
      MyBase.ParseLegacyData()
    End Sub

    Protected Overrides Function CreateElement() As XElement
      Dim el As XElement = <cw:UserInterface Id=<%= Guid.NewGuid().ToString() %>/>
      Return el
    End Function

    ''' <summary>Get all VariableInputSections contained in this UserInterfaceSection</summary>
    Public ReadOnly Property AllVariableInputSections As IEnumerable(Of VariableInputSection)
      Get
        Dim inputSections As New List(Of VariableInputSection)
        Dim findVIS As Action(Of ProfileSection)
        findVIS = Sub(ps)
                    For Each child In ps.Children
                      ' This is an exact type match, so subclasses such as NumberSequenceSection
                      ' are not collected, although their children are still searched.
                      If child.GetType Is GetType(VariableInputSection) Then
                        inputSections.Add(DirectCast(child, VariableInputSection))
                      End If
                      ' Recursion runs for every child, matched or not, so inputs nested under
                      ' tabs and group boxes are reached.
                      findVIS(child)
                    Next
                  End Sub
        findVIS(Me)
        ' A new list is built on each read, so callers see the current tree and may modify the
        ' result without affecting the section.
        Return inputSections
      End Get
    End Property

    Public Overrides Function ToString() As String
      Dim m = Me.FindParent(Of ModeSection)()
      If m Is Nothing Then
        ' Example: "? / User Interface Main" when no ModeSection encloses this interface.
        Return $"{"?"} / User Interface {Me.Name}"
      End If
      Return $"{m.DisplayName} / User Interface {Me.Name}"
    End Function

  End Class


End Namespace
