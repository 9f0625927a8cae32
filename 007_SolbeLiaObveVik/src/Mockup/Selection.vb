' Wraps a selected Component together with the configuration names picked for it and the
' SelectionManagerPresenter that receives change notices. Parameter reads and writes go through
' Component.ParameterValue. When exactly one configuration is held, they target that
' configuration; with zero or several, they pass an empty configuration name instead. Each write
' then notifies the manager presenter. ToString renders the component id followed by the held
' configuration list.
Imports System.ComponentModel
Imports System.Collections.ObjectModel

Namespace SolbeLia.ObveVik.Mockup
    ''' <summary>
    ''' Represent current selection.
    ''' </summary>
    Public Class Selection
        Inherits Library.PresenterBase

        Public Sub New(ByVal manager As SelectionManagerPresenter, ByVal component As Component)
            _selectionManagerPresenter = manager
            _component = component
        End Sub

        Private _selectionManagerPresenter As SelectionManagerPresenter

        Public ReadOnly Property SelectionManagerPresenter As SelectionManagerPresenter
            Get
                Return _selectionManagerPresenter
            End Get
        End Property

        Private _component As Component

        ''' <summary>
        ''' Gets/Sets the component.
        ''' </summary>
        Public Property Component As Component
            Get
                Return _component
            End Get
            Set(value As Component)
                _component = value
            End Set
        End Property

        ''' <summary>
        ''' Starts empty, and AddConfiguration appends without checking for duplicates, so adding
        ''' one name twice makes the count 2 and parameter access stops using that name.
        ''' </summary>
        Private _configurations As New ObservableCollection(Of String)

        ''' <summary>
        ''' Gets the configuration
        ''' </summary>
        Public ReadOnly Property Configurations As ObservableCollection(Of String)
            Get
                Return _configurations
            End Get
        End Property

        ''' <summary>
        ''' Gets id of the selected component.
        ''' </summary>
        Public ReadOnly Property Id As String
            Get
                Return _component.Id
            End Get
        End Property

        ''' <summary>
        ''' Add a configuration name
        ''' </summary>
        ''' <param name="configuration"></param>
        Public Sub AddConfiguration(configuration As String)
            _configurations.Add(configuration)
        End Sub

        Public Function GetParameterValue(parameterId As String) As String
            Dim value As String = String.Empty

            ' Example: with configurations {"Default"} the lookup uses "Default"; with none, or
            ' with {"A","B"}, it passes String.Empty.
            If _configurations.Count = 1 Then
                value = _component.ParameterValue(parameterId, _configurations.First)

            Else
                value = _component.ParameterValue(parameterId, String.Empty)
            End If

            Return value
        End Function

        Public Sub SetParameterValue(parameterId As String, value As String)
            If _configurations.Count = 1 Then
                _component.ParameterValue(parameterId, _configurations.First) = value

            Else
                _component.ParameterValue(parameterId, String.Empty) = value
            End If
            ' Notification runs after the write even when Component found no parameter and skipped
            ' the assignment, so listeners get a change call either way.
            _selectionManagerPresenter.OnParameterValueChanged(Me, parameterId)
        End Sub

        Public Overrides Function ToString() As String
            Dim selectionText As String = String.Empty

            ' Example: id "Bracket" with configurations A and B yields "Bracket {A B }", including
            ' a trailing space before the closing brace.
            selectionText = _component.Id & " {"
            For Each configurationName As String In Configurations
                selectionText = selectionText & configurationName & " "
            Next
            selectionText = selectionText & "}"
            Return selectionText

        End Function


    End Class

End Namespace
