' VariableInputSection places one variable on a user interface under a header, and
' CanBeCreatedByUser(False) marks it as not creatable by users. Legacy parsing turns Command child
' elements into CommandSections. Helper members report the enclosing group box header, whether the
' input counts as unused, and which classifications use its variable. The display name comes from
' the variable when one is set.
Imports System.Xml.Linq
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik
  <CanBeCreatedByUser(False)>
  Public Class VariableInputSection
    Inherits UserInterfaceElementSection

    Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
      MyBase.New(parent, serializedSection)
    End Sub
    Public Sub New()
    End Sub

    Friend Sub New(e As XElement)
      MyBase.New(e)
    End Sub
    Public Overrides ReadOnly Property IsBuiltinSection As Boolean
      Get
        Return False
      End Get
    End Property

    <IsProfileSectionReference>
    <PropertyCategory("Behavior")>
    Public Property Variable As VariableSection
      Get
        Return Me.TypedProperty(Of VariableSection)("Variable").TypedValue
      End Get
      Set(value As VariableSection)
        Me.TypedProperty(Of VariableSection)("Variable").TypedValue = value
      End Set
    End Property

    <IsEditableProperty>
    <PropertyCategory("Behavior")>
    Public Property Header As String
      Get
        Return Me.Property("Header").Value
      End Get
      Set(value As String)
        If value <> Me.Property("Header").Value Then
          Me.Property("Header").Value = value
        End If
      End Set
    End Property


    Protected Overrides Function CreateElement() As XElement
      Return <cw:Variable Id=<%= Guid.NewGuid().ToString() %>/>
    End Function

    Protected Overrides Sub ParseLegacyData()
      ' Each Command child becomes a CommandSection before base parsing runs.
      ParseLegacyData(Of CommandSection)(Me.Element.<cw:Command>, "Commands for {0}")
      MyBase.ParseLegacyData()
    End Sub

    Public ReadOnly Property GroupBoxHeader() As String
      Get
        Dim gs = TryCast(Me.Parent, GroupBoxSection)
        If gs Is Nothing Then
          Return "?"
        End If
        Return gs.Header
      End Get
    End Property

    ''' <summary>
    ''' An input with no variable counts as unused; otherwise the answer comes from the variable's
    ''' own IsUnused.
    ''' </summary>
    Public ReadOnly Property IsUnused() As Boolean
      Get
        If Me.Variable Is Nothing Then
          Return True
        End If
        Return Me.Variable.IsUnused
      End Get
    End Property


    ''' <summary>
    ''' Searches every classification under the nearest PropertiesModeSection, recursively, for
    ''' ClassificationVariableSections whose Variable is the same object as this input's. Each
    ''' owning classification is added once. The result is empty when there is no properties mode or
    ''' no variable.
    ''' </summary>
    Public Function ResolveUsedInClassifications() As IEnumerable(Of ClassificationSectionBase)
      Dim refs As New List(Of ClassificationSectionBase)
      Dim rec As Action(Of ProfileSection)
      rec = Sub(s)
              Dim v = TryCast(s, ClassificationVariableSection)
              If v IsNot Nothing AndAlso Me.Variable IsNot Nothing AndAlso v.Variable Is Me.Variable Then
                Dim c = v.FindParent(Of ClassificationSectionBase)()
                If c IsNot Nothing AndAlso Not refs.Contains(c) Then
                  refs.Add(c)
                End If
              End If
              For Each ch In s.Children
                rec(ch)
              Next
            End Sub
      Dim pm = Me.FindParent(Of PropertiesModeSection)()
      If pm IsNot Nothing Then
        ' The loop variable is typed, so each child of Classifications is cast to
        ' ClassificationSectionBase; a child of another type would raise InvalidCastException.
        For Each a As ClassificationSectionBase In pm.Classifications.Children
          rec(a)
        Next
      End If

      Return refs
    End Function

    ''' <summary>
    ''' Falls back to the base display name when no variable is bound.
    ''' </summary>
    Public Overrides ReadOnly Property DisplayName As String
      Get
        Dim v = Me.Variable
        If v Is Nothing Then
          Return MyBase.DisplayName
        End If
        Return v.DisplayName
      End Get
    End Property

  End Class
End Namespace
