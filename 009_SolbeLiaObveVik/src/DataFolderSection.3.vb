' Represents a DataFolder element whose children are text-file and XML-file sections, and is
' compiled only when LISA is not defined. CreateChildren turns each TextFile and XmlFile child
' element into the matching section and skips elements with any other name. The folder's Path is
' read and written directly on the element's attribute.
Imports System.IO
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

#If Not LISA Then
Namespace SolbeLia.ObveVik
    Public Class DataFolderSection
        Inherits DataSourceSection


        ''' <summary>
        ''' Builds the folder from a serialized section, and requires a FileListsSection as parent.
        ''' </summary>
        Public Sub New(parent As FileListsSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub


        Public Sub New(parent As ProfileSection)
            MyBase.New(parent)
        End Sub

        Public Sub New(parent As ProfileSection, e As XElement)
            MyBase.New(parent, e)
        End Sub


        Protected Overrides Function CreateElement() As XElement
            ' Create element
            Dim myElement As XElement = <cw:DataFolder Id="TempId"/>
            Return myElement
        End Function


        Public Overrides Sub CreateChildren()

            For Each sourceElement In Element.Elements

                ' Elements are matched by local name only, so the namespace of a child element is
                ' not checked.
                Select Case sourceElement.Name.LocalName
                    Case "TextFile"
                        AddChild(New TextFileSection(Me, sourceElement), -1)
                    Case "XmlFile"
                        AddChild(New XmlFileSection(Me, sourceElement), -1)
                End Select
            Next

            ' The base children are created after the file sections.
            MyBase.CreateChildren()

        End Sub

        Public Property Path As String
            Get
                Return Element.@Path
            End Get
            Set(value As String)
                Element.@Path = value

            End Set
        End Property


        Public Overrides ReadOnly Property ValidDropTypes As IEnumerable(Of Type)
            Get
                ' Only text-file and XML-file sections may be dropped onto a folder.
                Return New Type() {GetType(TextFileSection), GetType(XmlFileSection)}
            End Get
        End Property

        Public Overrides ReadOnly Property DragDropBehavior As DragDropBehavior
            Get
                Return DragDropBehavior.CanBeCopied
            End Get
        End Property

    End Class
End Namespace
#End If
