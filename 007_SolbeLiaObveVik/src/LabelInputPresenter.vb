' Shows a variable's string value as a label, optionally as a hyperlink whose format comes from
' the label type section. Values flow both ways: UpdateValue copies the proxy's value in and
' raises notifications without writing anything back, while setting Value from the UI raises a
' notification and requests a write to the variable.
Imports System.ComponentModel
Imports System.Threading

Namespace SolbeLia.ObveVik
''' <summary>
''' A presenter for label parameter input.
''' </summary>
Public Class LabelInputPresenter
    Inherits HeaderInputPresenter(Of LabelVariableTypeSection)

    Private _hyperlinkFormat As String
    Private _value As String

#Region " Constructor(s)"

    ''' <summary>
    ''' Creates a new instance.
    ''' </summary>
    ''' <param name="parent">The presenter that is the parent of this presenter.</param>
    ''' <param name="section">The section from the user interface document defining the presenter.</param>
    Public Sub New(ByVal parent As UserInterfaceElementPresenter, ByVal section As VariableInputSection, keepUnchangedByUser As Boolean)
        MyBase.New(parent, section, keepUnchangedByUser)
        Dim variableSection = section.Variable
        If (variableSection IsNot Nothing) Then
            Dim labelTypeSection = CType(variableSection.Type, LabelVariableTypeSection)
            ' If the section has no variable, the hyperlink format stays Nothing.
            _hyperlinkFormat = labelTypeSection.HyperlinkFormat
        End If
    End Sub

    ''' <summary>
    ''' Creates a new instance.
    ''' </summary>
    Public Sub New(ByVal documentManagerModePresenter As DocumentManagerModePresenter,
                   ByVal variable As VariableProxy, keepUnchangedByUser As Boolean)
        MyBase.New(documentManagerModePresenter, variable, keepUnchangedByUser)
        _hyperlinkFormat = CType(variable.Definition.Type, LabelVariableTypeSection).HyperlinkFormat
    End Sub

#End Region ' Constructor(s)

#Region " Properties "

    Public ReadOnly Property HyperlinkFormat As String
        Get
            Return _hyperlinkFormat
        End Get
    End Property

    Public Overrides ReadOnly Property Header As String
        Get
            Return If(Me.VariableType.ShowHeader, Me.VariableSection.Name, String.Empty)
        End Get
    End Property

    Public Property Value As String
        Get
            Return _value
        End Get
        Set(ByVal value As String)
            ' Assigning equal text does nothing, so no write is requested; VB string comparison
            ' treats Nothing and an empty string as equal, so switching between them is ignored
            ' too.
            If _value <> value Then
                _value = value
                OnPropertyChanged(New PropertyChangedEventArgs("Value"))
                ' The write is requested only after listeners have seen the new value.
                RequestWriteValue()
            End If
        End Set
    End Property

    Public ReadOnly Property ShowAsHyperlink As Boolean
        Get
            Return Me.VariableType.ShowAsHyperlink
        End Get
    End Property

    Public Overrides ReadOnly Property ReadonlyValue As String
        Get
            Return _value
        End Get
    End Property

#End Region ' Properties

#Region " Method(s) "

    Protected Overrides Sub UpdateValue(token As CancellationToken)
        If Me.IsDisposed Or token.IsCancellationRequested Then Return
        ' The field is assigned directly rather than through Value, so refreshing from the
        ' variable never triggers RequestWriteValue back to it.
        _value = Me.VariableProxy.Value
        OnPropertyChanged(New PropertyChangedEventArgs("Value"))
        MyBase.OnValueChanged(EventArgs.Empty)
        ' The base refresh runs last, after the local value and notifications are done.
        MyBase.UpdateValue(token)
    End Sub

#End Region ' Method(s)

End Class ' LabelInputPresenter

End Namespace
