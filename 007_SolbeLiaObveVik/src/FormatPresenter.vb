' Header input presenter for a format variable, whose text is a preview built from the previews of
' the selectors in the profile's user interface. Each value update detaches from the previously
' watched selectors and listens to the first selector found for each variable id. It then gathers
' their previews into a map from id to preview and asks the format type proxy to build the preview
' string, raising PropertyChanged for Text. A preview change in any watched selector triggers the
' same rebuild.
Imports SolbeLia.ObveVik.Library
Imports System.Threading
Imports System.ComponentModel

Namespace SolbeLia.ObveVik

    Public Class FormatPresenter
        Inherits HeaderInputPresenter(Of FormatVariableTypeSection)
        Implements IPreviewListener


        Private _text As String
        ''' <summary>
        ''' Selectors this presenter has set itself as preview listener on; they are detached on
        ''' each rebuild and on Dispose.
        ''' </summary>
        Private _currentSelectors As List(Of SelectorPresenter) = New List(Of SelectorPresenter)

        Public Sub New(ByVal parent As UserInterFaceElementPresenter, ByVal section As VariableInputSection, keepUnchangedByUser As Boolean)
            MyBase.New(parent, section, keepUnchangedByUser)
        End Sub

        Public Sub New(documentManagerModePresenter As DocumentManagerModePresenter, variable As VariableProxy, keepUnchangedByUser As Boolean)
            MyBase.New(documentManagerModePresenter, variable, keepUnchangedByUser)
        End Sub

        Public ReadOnly Property ParameterId As String
            Get
                Return Me.VariableSection.Id
            End Get
        End Property

        Public Property Text As String
            Get
                Return Me._text
            End Get
            Set(value As String)

            End Set
        End Property

        ''' <summary>
        ''' The preview is rebuilt before the base update; a cancelled token skips both.
        ''' </summary>
        Protected Overrides Sub UpdateValue(ByVal token As System.Threading.CancellationToken)

            If token.IsCancellationRequested Then Exit Sub
            Me.UpdatePreview()
            MyBase.UpdateValue(token)

        End Sub

        Protected Overrides Sub WriteValue(ByVal token As System.Threading.CancellationToken)
            MyBase.WriteValue(token)

        End Sub

        ''' <summary>
        ''' Detaches from the watched selectors, so they no longer call OnPreviewChanged on a
        ''' disposed presenter.
        ''' </summary>
        Protected Overrides Sub Dispose(disposing As Boolean)
            MyBase.Dispose(disposing)
            Me.ClearSelectors()
            Me._currentSelectors = Nothing
        End Sub

        Private Sub ClearSelectors()
            For Each s As SelectorPresenter In Me._currentSelectors
                s.PreviewListener = Nothing
            Next
            Me._currentSelectors.Clear()
        End Sub

        ''' <summary>
        ''' Returns the last computed preview, the same value as Text.
        ''' </summary>
        Public Overrides ReadOnly Property ReadonlyValue As String
            Get
                Return Me._text
            End Get
        End Property


        Private Sub UpdatePreview()

            ' Old listeners are cleared first, so selectors no longer found stop notifying this
            ' presenter.
            Me.ClearSelectors()

            Dim selectors As List(Of SelectorPresenter) = Me.DocumentManagerModePresenter.ProfileUserInterface.FindDescendants(Of SelectorPresenter)()
            Dim values As Dictionary(Of String, String) = New Dictionary(Of String, String)

            For Each sp As SelectorPresenter In selectors

                ' Only the first selector per variable id contributes and is watched. If two
                ' selectors edit the same variable, the first one's preview is used and the second
                ' is ignored.
                If Not values.ContainsKey(sp.VariableSection.Id) Then

                    Me._currentSelectors.Add(sp)
                    sp.PreviewListener = Me
                    values.Add(sp.VariableSection.Id, sp.Preview)

                End If

            Next

            ' CType throws InvalidCastException if the variable type is not a
            ' FormatVariableTypeProxy.
            Dim preview As String = CType(Me.VariableProxy.VariableType, VariableProxy.FormatVariableTypeProxy).GetPreview(values)
            Me._text = preview
            Me.OnPropertyChanged(New PropertyChangedEventArgs("Text"))

        End Sub

        ''' <summary>
        ''' Any selector's change triggers a full rebuild, which also re-subscribes to the
        ''' selectors.
        ''' </summary>
        Public Sub OnPreviewChanged(s As SelectorPresenter) Implements IPreviewListener.OnPreviewChanged

            Me.UpdatePreview()

        End Sub


    End Class

End Namespace
