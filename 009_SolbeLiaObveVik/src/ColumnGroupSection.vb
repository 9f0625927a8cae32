' Wraps a ColumnGroup element of the profile XML as a tree section whose children are column
' sections. The one-argument constructor gets a fresh element from CreateElement through the base
' class and appends it to the parent's element, while the two-argument constructor wraps an
' element that already exists. CreateChildren rebuilds the column sections from the Column child
' elements, and Columns filters the current child list each time it is read.
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik
    Public Class ColumnGroupSection
        Inherits XmlElementSection

        Public Sub New(parent As ProfileSection)
            MyBase.New(parent)
            ' The parent must be an XmlElementSection, or the cast throws InvalidCastException
            ' before the new element is attached to the parent's XML.
            DirectCast(parent, XmlElementSection).Element.Add(Element)
        End Sub

        Public Sub New(parent As ProfileSection, e As XElement)
            MyBase.New(parent, e)
        End Sub

        Public ReadOnly Property Columns As IEnumerable(Of DataColumnSection)
            Get
                Dim columnList As New List(Of DataColumnSection)

                ' Query the child sections for all columns and store in a list
                Dim columnQuery = (From c As ProfileSection In Children Where TypeOf c Is DataColumnSection
                            Select DirectCast(c, DataColumnSection))

                ' The result is a new list filled at call time, so children added or removed later
                ' are not seen by a caller holding it.
                columnList.AddRange(columnQuery)

                Return columnList

            End Get
        End Property

        Public Overrides Sub CreateChildren()
            Dim ns As XNamespace = XNamespace.Get("http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd")

            ' Create child columns
            Dim queryListXName As XName = ns + "Column"

            ' The base children are created first, so the column sections are added after them.
            MyBase.CreateChildren()

            For Each columnElement As XElement In Element.Elements(queryListXName)
                Dim newColumn As New DataColumnSection(Me, columnElement)
                AddChild(newColumn, -1)
                ' The column is attached with AddChild before it builds its own children, so it
                ' already has its parent when its group keys are created.
                newColumn.CreateChildren()
            Next
        End Sub


        Public Overrides ReadOnly Property Id As String
            Get
                Return MyBase.Id
            End Get
        End Property

        Protected Overrides Function CreateElement() As XElement
            ' Create element
            Dim myElement As XElement = <cw:ColumnGroup Id="TempId"/>
            Return myElement
        End Function


        Public Overrides ReadOnly Property ValidDropTypes As IEnumerable(Of Type)
            Get
                ' Only column sections may be dropped onto a column group.
                Return New Type() {GetType(DataColumnSection)}
            End Get
        End Property

    End Class

End Namespace
