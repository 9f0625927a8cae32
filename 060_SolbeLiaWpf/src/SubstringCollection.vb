''' <summary>
''' Represents collection of the <see cref="Substring"/> objects.
''' </summary>
Public Class SubstringCollection

    Inherits System.Collections.ObjectModel.Collection(Of Substring)


#Region " Declarations "


    Private _splitter As StringSplitter


#End Region ' Declarations


#Region " Construction and Destruction "

    Friend Sub New(ByVal Splitter As StringSplitter)
        Me._splitter = Splitter
    End Sub


#End Region ' Construction and Destruction


#Region " Properties "

    ''' <summary>
    ''' Gets a object which owns this collection.
    ''' </summary>
    Friend ReadOnly Property Splitter() As StringSplitter
        Get
            Return Me._splitter
        End Get
    End Property

    ''' <summary>
    ''' This Shadows rather than overrides, so the growing behaviour applies only when the
    ''' collection is accessed through a SubstringCollection reference.
    ''' </summary>
    Default Public Shadows ReadOnly Property Item(ByVal index As Integer) As Substring
        Get

            If index < 0 Then Throw New ArgumentOutOfRangeException("index")

            If index >= Me.Count Then
                ' Owned substrings are appended until index exists; e.g. with Count 2, index 4
                ' adds three items at 2, 3 and 4.
                For i As Integer = Me.Count To index
                    Me.Add(New Substring(Me._splitter))
                Next
            End If

            Return MyBase.Item(index)

        End Get
    End Property


#End Region ' Properties

End Class
