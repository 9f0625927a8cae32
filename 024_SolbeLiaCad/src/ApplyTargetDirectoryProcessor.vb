''' <summary>
''' Gives every checked component that has no proposed new directory yet the TargetFolderPath as its
''' proposed directory, and leaves existing proposals untouched. All the work happens in Terminate,
''' which needs FlattenedComponents assigned and writes the proposals before the base termination
''' runs.
''' </summary>
<ComponentProcessor()>
Public Class ApplyTargetDirectoryProcessor
    Inherits ComponentProcessor

#Region "Private Fields"

    Private _flattened As ComponentCollection
    Private Const ProcessorDescription As String = "Apply target directory processor"

    Private _targetFolderPath As String

#End Region

#Region "Public Properties"

    Public Property FlattenedComponents As ComponentCollection
        Get
            Return _flattened
        End Get
        Set(value As ComponentCollection)
            _flattened = value
        End Set
    End Property

    ''' <summary>
    ''' Copied as it is into the proposals. An empty or Nothing value leaves the affected components
    ''' without a directory, which the empty-directory check in ValidateFilePathsProcessor rejects.
    ''' </summary>
    Public Property TargetFolderPath As String
        Get
            Return _targetFolderPath
        End Get
        Set(value As String)
            _targetFolderPath = value
        End Set
    End Property

#End Region

#Region "Constructors"

    Public Sub New()

        MyBase.New(GetType(ApplyTargetDirectoryProcessor))
        Me.Description = ProcessorDescription

    End Sub

    Public Sub New(source As XElement)

        MyBase.New(source)
        Me.Description = ProcessorDescription

    End Sub

#End Region

    Protected Overrides Sub Initialize()

        MyBase.Initialize()

    End Sub

    Protected Overrides Sub Terminate()

        ' Unchecked components are skipped, and a component that already has a proposed directory
        ' keeps it.
        For Each c As Component In FlattenedComponents
            If ComponentProcessor.GetIsChecked(c.Data) Then
                If String.IsNullOrEmpty(CopyModelStructureProcessor.GetProposedNewDirectoryName(c.Data)) Then
                    CopyModelStructureProcessor.SetProposedNewDirectoryName(c.Data, Me._targetFolderPath)
                End If
            End If
        Next

        ' The base termination runs only after the proposals have been written.
        MyBase.Terminate()

    End Sub

    Protected Overrides Function ShouldPostProcessComponent(component As Component) As Boolean
        Return False
    End Function

    Protected Overrides Function ShouldPreProcessComponent(component As Component) As Boolean
        Return False
    End Function

End Class
