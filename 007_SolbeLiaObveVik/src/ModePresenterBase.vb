Imports SolbeLia.Library
Imports SolbeLia.Library.Application
Imports SolbeLia.Interfaces.Cad
Imports System.ComponentModel

Namespace SolbeLia.ObveVik
    ''' <summary>
    ''' Presenter for ModeBase
    ''' </summary>
    ''' <seealso cref="Mode" />
    Public Class ModePresenterBase
        Inherits PresenterBase

#Region "Fields"

        ''' <summary>
        ''' Cleared in Dispose, so Mode returns Nothing afterwards.
        ''' </summary>
        Private _mode As Mode
        Private _homeCommand As HomeCommand

#End Region

#Region "Constructors"

        ''' <summary>
        ''' Initializes a new instance of the <see cref="ModePresenterBase"/> class.
        ''' </summary>
        ''' <param name="mode">The mode.</param>
        Protected Sub New(mode As Mode)
            ' mode must not be Nothing, since its Application is passed to the base.
            MyBase.New(mode.Application)
            Me._mode = mode
            ' The home command is owned by this presenter and lives until Dispose.
            Me._homeCommand = New HomeCommand(Me, True)
        End Sub

#End Region

#Region "Properties"

        ''' <summary>
        ''' Gets the mode.
        ''' </summary>
        ''' <value>The mode.</value>
        Public ReadOnly Property Mode() As Mode
            Get
                Return Me._mode
            End Get
        End Property

        ''' <summary>
        ''' Gets the home command.
        ''' </summary>
        ''' <value>The home command.</value>
        Public ReadOnly Property HomeCommand() As HomeCommand
            Get
                Return Me._homeCommand
            End Get
        End Property

#End Region

        ''' <summary>
        ''' Does nothing by default. ModeBase calls it before its own feed handling.
        ''' </summary>
        Public Overridable Sub HandleDocumentContextFeed([Feed] As IDocumentContextFeed)
        End Sub

#Region "Dispose pattern"

#Region "Methods"

        ''' <summary>
        ''' Releases allocated resources.
        ''' </summary>
        ''' <param name="disposing">Set to <c>true</c> to release both managed and unmanaged resources. Set to <c>false</c> to release only unmanaged resources.</param>
        Protected Overrides Sub Dispose(disposing As Boolean)
            MyBase.Dispose(disposing)

            Me._mode = Nothing
            If Me._homeCommand IsNot Nothing Then
                ' Field cleared after disposal so a second Dispose skips it.
                Me._homeCommand.Dispose()
                Me._homeCommand = Nothing
            End If
        End Sub

#End Region

#End Region

    End Class
End Namespace
