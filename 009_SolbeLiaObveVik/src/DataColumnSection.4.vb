' Wraps a Column element as a section that can have one GroupKeys child, exposing the column's
' name, its group keys and a query parameter name built from its Id. New columns create their own
' element and append it to the parent's element. The existing-element constructor wraps XML that
' is already loaded.
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik
    Public Class DataColumnSection
        Inherits XmlElementSection

        Public Sub New(parent As ProfileSection)
            MyBase.New(parent)
            ' The cast requires an XmlElementSection parent; the new Column element is appended to
            ' that parent's element.
            DirectCast(parent, XmlElementSection).Element.Add(Element)
        End Sub

        Public Sub New(parent As ProfileSection, e As XElement)
            MyBase.New(parent, e)
        End Sub

        Public Overrides ReadOnly Property Id As String
            Get
                Return MyBase.Id
            End Get
        End Property

        ''' <summary>
        ''' Holds the parameter name once it has been built, and stays Nothing until
        ''' QueryParameterName is first read.
        ''' </summary>
        Private _queryParameterName As String
        Public ReadOnly Property QueryParameterName As String
            Get
                If _queryParameterName Is Nothing Then
                    ' Only spaces are removed: an Id of "Unit Price" gives "@UnitPrice". The value
                    ' is cached, so a later change of Id is not reflected here.
                    _queryParameterName = "@" & Id.Replace(" ", "")
                End If

                Return _queryParameterName
            End Get
        End Property

        Protected Overrides Function CreateElement() As XElement
            ' Create element
            Dim myElement As XElement = <cw:Column Id="TempId"/>
            Return myElement
        End Function

        Public Overrides Sub CreateChildren()
            Dim ns As XNamespace = XNamespace.Get("http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd")

            ' Create group keys
            Dim queryListXName As XName = ns + "GroupKeys"
            For Each groupKeysElement As XElement In Element.Elements(queryListXName)
                Dim newGroupKeys As New GroupKeysSection(Me, groupKeysElement)
                AddChild(newGroupKeys, -1)
            Next

            ' Here the group keys are added before the base children, which is the reverse of the
            ' order in ColumnGroupSection.
            MyBase.CreateChildren()
        End Sub

        Public ReadOnly Property GroupKeys As IEnumerable(Of GroupKeySection)
            Get
                Dim groupKeysList As New List(Of GroupKeySection)
                ' Only the first GroupKeysSection child is used; any further ones are ignored, and
                ' with none an empty list is returned.
                Dim groupKeysRoot = (From c As ProfileSection In Children Where TypeOf c Is GroupKeysSection
                            Select DirectCast(c, GroupKeysSection)).FirstOrDefault

                If groupKeysRoot IsNot Nothing Then
                    Dim groupKeyQuery = (From c As ProfileSection In groupKeysRoot.Children Where TypeOf c Is GroupKeySection
                                Select DirectCast(c, GroupKeySection))
                    groupKeysList.AddRange(groupKeyQuery)
                End If

                Return groupKeysList

            End Get
        End Property


        Public Property Name As String
            Get
                Return Element.@Name
            End Get
            Set(value As String)
                ' Nothing happens when the new name equals the current one. Otherwise RenameColumn
                ' receives the old name, read before the attribute is overwritten.
                If Element.@Name <> value Then
                    RenameColumn(Element.@Name, value)
                    Element.@Name = value
                End If

            End Set
        End Property

        Private Sub RenameColumn(oldName As String, newName As String)

        End Sub

    End Class

End Namespace
