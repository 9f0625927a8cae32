' Declares an activity shaped like CreateItem: a sequence for composing an item id, a body
' sequence, a string-builder variable and a Boolean variable. CacheMetadata registers all of them
' with the workflow runtime. The class body overrides only CacheMetadata, so no logic here
' schedules either sequence.
Imports System.Activities
Imports System.Activities.Statements
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Collections.ObjectModel
Imports SolbeLia.ObveVik.Activities
Imports SolbeLia.ObveVik.Api

Namespace SolbeLia.ObveVik
    <Designer("SolbeLia.ObveVik.Activities.CreateItemDesigner, SolbeLia.ObveVik.Activities")>
    Public Class CreateItemReference
        Inherits ActivityBase

        Private ReadOnly _composeId As New Sequence()
        Private ReadOnly _innerSequence As New Sequence()

        Private ReadOnly _idBuilder As New Variable(Of StringBuilderWrapper)
        Private ReadOnly _referenceAlreadyExists As New Variable(Of Boolean)

        Protected Overrides Sub CacheMetadata(ByVal metadata As NativeActivityMetadata)
            MyBase.CacheMetadata(metadata)
            metadata.AddImplementationChild(_composeId)
            metadata.AddImplementationChild(_innerSequence)
            metadata.AddImplementationVariable(_idBuilder)
            metadata.AddImplementationVariable(_referenceAlreadyExists)
        End Sub

        ''' <summary>
        ''' Like CreateItem, ComposeItemIdActivities and Activities return the inner sequences' own
        ''' lists, so adding to them edits those sequences directly.
        ''' </summary>
        Public ReadOnly Property ComposeItemIdActivities As Collection(Of Activity)
            Get
                Return _composeId.Activities
            End Get
        End Property

        Public ReadOnly Property Activities() As Collection(Of Activity)
            Get
                Return _innerSequence.Activities
            End Get
        End Property


    End Class
End Namespace
