' Base for built-in classifications. The Id is formed from the element's local name and the Id of
' the enclosing ClassificationsSection, and applicability is a bit test against the selection's
' classification flags.
Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.Library

Namespace SolbeLia.ObveVik
''' <summary>
''' Base class for fixed class classifications. The identifier of the class classification is derives from
''' the name of class
''' </summary>
Public MustInherit Class FixedClassificationSection
    Inherits ClassificationSectionBase
    Implements IBuiltinSection

    Friend Sub New(ByVal element As XElement)
        MyBase.New(element)
    End Sub

    Friend Sub New()
    End Sub

    Public Overrides ReadOnly Property IsBuiltinSection As Boolean
        Get
            Return True
        End Get
    End Property

    Private _id As String
    Public Overrides ReadOnly Property Id As String
        Get
            ' The Id is computed once and cached. While there is no ClassificationsSection
            ' ancestor, the hash code is returned without caching, so the real Id appears once the
            ' section is attached. For example, an element PartsClassification under a section
            ' with Id abc gives PartsClassification@abc.
            If _id Is Nothing Then
                Dim parent = Me.FindParent(Of ClassificationsSection)()
                If parent Is Nothing Then
                    Return GetHashCode().ToString ()
                End If
                _id = String.Format("{0}@{1}",
                                      Element.Name.LocalName,
                                      parent.Id)
            End If
            Return _id
        End Get
    End Property

    Public Overrides Function AppliesTo(selection As ISelection, ByVal logger As Interfaces.Application.ILogger) As Boolean
        If selection Is Nothing Then
            Using New TraceCategory ()
                Trace.TraceWarning("Cannot evaluate classification. Selection is null.")
            End Using
            Return False
        End If
        ' Any shared bit makes it apply: flags 0110 against a mask of 0100 give 4, which is above
        ' 0.
        Return (selection.Classification And Me.ClassificationBitmask) > 0
    End Function

    Public Overrides Function ToString() As String
        Dim parent = Me.FindParent(Of ClassificationsSection)()
        If parent Is Nothing Then
            Return Me.Element.Name.LocalName
        End If
        Return String.Format("{0} / {1}", parent.DisplayName, Me.Element.Name.LocalName)
    End Function

    Public Sub UpdateId(newId As String) Implements IBuiltinSection.UpdateId
        ' Replaces the cached Id, using the given Id in place of the current parent's.
        _id = String.Format("{0}@{1}", Element.Name.LocalName, newId)
    End Sub
End Class

End Namespace
