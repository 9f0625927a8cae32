' A profile mode section keeps all of its settings as attributes on its backing XML element, so
' every property reads or writes that element directly and holds no other state. The XElement
' constructor gives the element a unique default Id when it has none, by checking the ids already
' used under the root's modes. Clone copies this element's children and attributes into a new Mode
' element. It wraps that copy as a UserDefinedModeSection and builds the copy's child sections.
Namespace SolbeLia.ObveVik
Public Class PropertiesModeSection
    Inherits ModeSection


#Region " Constructors "

    Friend Sub New(parent As ModesSection, serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    Friend Sub New(parent As ProfileSection, e As XElement)

        ' Inherited constructor
        MyBase.New(parent, e)

        ' Set a default id
        Dim i As Integer
        ' A default id is the element's local name plus a counter starting at 1. For an element
        ' named Mode, it tries "Mode1", then "Mode2" if Root.Modes already has a child with id
        ' Mode1, and so on. The loop ends only when FindChild returns Nothing. Root must already
        ' be reachable once the base constructor has run.
        If e.Attribute("Id") Is Nothing Then
            i = 1
            Do While True
                Dim sDefaultId As String
                sDefaultId = e.Name.LocalName & i.ToString
                Dim child As ProfileSection = Me.Root.Modes.FindChild(sDefaultId)
                If child Is Nothing Then
                    e.@Id = sDefaultId
                    Exit Do
                End If
                i = i + 1
            Loop
        End If

    End Sub

    Protected Sub New(parent As ProfileSection)
        MyBase.New(parent)
    End Sub

#End Region

#Region " Public Properties "

    Public Property ShowTableViewsByDefault As Boolean
        Get
            Dim bValue As Boolean = False
            ' A missing or unparseable attribute leaves bValue False, so an absent setting reads
            ' as False.
            Boolean.TryParse(Me.Element.@ShowTableViewsByDefault, bValue)
            Return bValue
        End Get
        Set(value As Boolean)
            ' Invariant formatting writes "True" or "False", which the getter's TryParse reads
            ' back.
            Me.Element.@ShowTableViewsByDefault = value.ToString(Globalization.CultureInfo.InvariantCulture)
        End Set
    End Property

    Public Overloads Property Name As String
        Get
            Return Me.Element.@Name
        End Get
        Set(value As String)
            Me.Element.@Name = value
        End Set
    End Property

    Public Overrides ReadOnly Property DisplayName As String
        Get
            ' Falls back to the base display name when the Name attribute is absent, which reads
            ' as Nothing, or empty.
            If String.IsNullOrEmpty(Me.Name) Then
                Return MyBase.DisplayName
            Else
                Return Me.Name
            End If
        End Get
    End Property

#Region " Activities "

    ''' <summary>
    ''' Each activity reference is stored as a raw string attribute, and its getter returns Nothing
    ''' when the attribute is absent.
    ''' </summary>
    Public Property OnSaveAsActivityRef As String
        Get
            Return Me.Element.@OnSaveAsActivityRef
        End Get
        Set(value As String)
            Me.Element.@OnSaveAsActivityRef = value
        End Set
    End Property

    Public Property OnApplyActivityRef As String
        Get
            Return Me.Element.@OnApplyActivityRef
        End Get
        Set(value As String)
            Me.Element.@OnApplyActivityRef = value
        End Set
    End Property

    Public Property OnCancelActivityRef As String
        Get
            Return Me.Element.@OnCancelActivityRef
        End Get
        Set(value As String)
            Me.Element.@OnCancelActivityRef = value
        End Set
    End Property

    Public Property OnSelectionChangedActivityRef As String
        Get
            Return Me.Element.@OnSelectionChangedActivityRef
        End Get
        Set(value As String)
            Me.Element.@OnSelectionChangedActivityRef = value
        End Set
    End Property

    Public Property OnVariableValueChangedActivityRef As String
        Get
            Return Me.Element.@OnVariableValueChangedActivityRef
        End Get
        Set(value As String)
            Me.Element.@OnVariableValueChangedActivityRef = value
        End Set
    End Property

#End Region

#Region " Default File Names "

    ''' <summary>
    ''' The default file name references follow the same raw-attribute pattern as the activity
    ''' references.
    ''' </summary>
    Public Property PartFileNameDefinitionRef As String
        Get
            Return Me.Element.@PartFileNameDefinitionRef
        End Get
        Set(value As String)
            Me.Element.@PartFileNameDefinitionRef = value
        End Set
    End Property

    Public Property AssemblyFileNameDefinitionRef As String
        Get
            Return Me.Element.@AssemblyFileNameDefinitionRef
        End Get
        Set(value As String)
            Me.Element.@AssemblyFileNameDefinitionRef = value
        End Set
    End Property

    Public Property DrawingFileNameDefinitionRef As String
        Get
            Return Me.Element.@DrawingFileNameDefinitionRef
        End Get
        Set(value As String)
            Me.Element.@DrawingFileNameDefinitionRef = value
        End Set
    End Property
#End Region

#End Region


#Region " Overrides "

    Public Overloads Overrides ReadOnly Property DragDropBehavior As DragDropBehavior
        Get
            ' Returns CanBeCopied whatever the section's state.
            Return SolbeLia.ObveVik.DragDropBehavior.CanBeCopied
        End Get
    End Property

    Public Overrides Function Clone(newParent As ProfileSection) As ProfileSection

        ' Create a new element
        Dim xe As XElement = <cw:Mode xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd"/>
        ' newParent must be a ModesSection, or the CType cast below throws.
        With xe

            ' Add children
            For Each xchild As XElement In Me.Element.Elements
                ' Constructing from an existing XElement makes a deep copy, so the clone shares no
                ' nodes with this section's tree.
                .Add(New XElement(xchild))
            Next

            ' Add attributes
            For Each xatt As XAttribute In Me.Element.Attributes
                ' This skips attributes the new element already has, such as its cw namespace
                ' declaration, because adding a duplicate attribute would throw.
                If .Attribute(xatt.Name) Is Nothing Then .Add(New XAttribute(xatt))
            Next

            ' Set name and id
            xe.@Id = "TempId"
            ' Id and Name are overwritten after the copy, so the clone does not carry the source's
            ' Id or Name.
            xe.@Name = "Cloned properties mode"

        End With

        ' Load up the new element as something. 
        Dim action As New UserDefinedModeSection(CType(newParent, ModesSection), xe)

        ' Add the children
        action.CreateChildren()

        ' The section is returned only after CreateChildren has built child sections from the
        ' copied child elements.
        Return action
    End Function

#End Region

End Class
End Namespace
