' Describes a command-style variable type that ties a variable to an activity section by a stored
' reference. Both constructors keep the owning VariableSection because resolving the activity
' needs the section tree. The stored reference is read and written through the base indexer on the
' element. CreateElement builds a fresh empty Command element and passes it through
' AddDefaultValue.
Imports System.Xml.Linq
Imports System.ComponentModel

Namespace SolbeLia.ObveVik
    Public Class CommandVariableType
        Inherits VariableType

        Friend Sub New(e As XElement, s As VariableSection)
            MyBase.New(e, s)
            ' Kept separately so Activity can reach the section tree's root; both constructors set
            ' it, so it is never Nothing unless a Nothing section is passed in.
            _section = s
        End Sub


        Public Sub New(s As VariableSection)
            MyBase.New(s)
            _section = s
        End Sub


        Private _section As VariableSection

        Public ReadOnly Property Section As VariableSection
            Get
                Return _section

            End Get
        End Property

        <IsActivityReference("OnCommand")>
        Public Property ActivityRef As String
            Get
                Return Me("ActivityRef", Element)
            End Get
            Set(value As String)
                Me("ActivityRef", Element) = value
            End Set
        End Property

        ''' <summary>
        ''' Looks up the referenced ActivitySection among the root's children on every read, using
        ''' the current ActivityRef, so it always reflects the latest reference.
        ''' </summary>
        Public ReadOnly Property Activity As ActivitySection
            Get
                Return _section.Root.FindChild(Of ActivitySection)(ActivityRef)
            End Get
        End Property


        Friend Overrides Function CreateElement() As XElement

            Dim ns As XNamespace = "http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd"
            Dim variablens As XNamespace = "http://www.w3.org/2000/xmlns/"
            Dim VariableTargetName = ns.GetName("Command")
            Dim VariableTargetPrefix As XName = variablens.GetName("var")
            Dim e = <var:Command
                        xmlns:var="http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd">

                    </var:Command>

            ' The default value is added before returning, so a new Command element starts with a
            ' default value alongside its empty content.
            AddDefaultValue(e)
            Return e

        End Function


    End Class
End Namespace
