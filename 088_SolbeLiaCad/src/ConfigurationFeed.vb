' Pairs a document feed message with three configuration references: previous, parent and child.
' Those references are set once in the constructor and exposed read-only through
' IConfigurationFeed. The shorter constructor forwards to the full one.
Imports System.Diagnostics
Imports System.Runtime.CompilerServices
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.Library.Common

Public Class ConfigurationFeed
    Inherits DocumentFeed
    Implements IConfigurationFeed

    Public Sub New(ByVal document As IDocument, ByVal message As String, ByVal source As Object, ByVal previousConfiguration As IConfiguration, ByVal parentConfiguration As IConfiguration, ByVal childConfiguration As IConfiguration)
        ' Forwards to the full constructor, supplying TraceLevel.Verbose as the default trace
        ' level.
        Me.New(document, message, source, TraceLevel.Verbose, previousConfiguration, parentConfiguration, childConfiguration)
    End Sub

    Public Sub New(ByVal document As IDocument, ByVal message As String, ByVal source As Object, ByVal traceLevel As TraceLevel, ByVal previousConfiguration As IConfiguration, ByVal parentConfiguration As IConfiguration, ByVal childConfiguration As IConfiguration)
        ' Document, message, source and trace level are handled entirely by the DocumentFeed base.
        MyBase.New(document, message, source, traceLevel)
        ' The configurations are stored without null checks, so any of them may be Nothing. The
        ' argument order differs from the parameter order, but each argument goes to its matching
        ' field.
        _PreviousConfiguration = previousConfiguration
        _ChildConfiguration = childConfiguration
        _ParentConfiguration = parentConfiguration
    End Sub

    Private _ChildConfiguration As IConfiguration
    Public ReadOnly Property ChildConfiguration As IConfiguration Implements IConfigurationFeed.ChildConfiguration
        Get
            Return Me._ChildConfiguration
        End Get
    End Property

    Private _ParentConfiguration As IConfiguration
    Public ReadOnly Property ParentConfiguration As IConfiguration Implements IConfigurationFeed.ParentConfiguration
        Get
            Return Me._ParentConfiguration
        End Get
    End Property

    Private _PreviousConfiguration As IConfiguration
    Public ReadOnly Property PreviousConfiguration As IConfiguration Implements IConfigurationFeed.PreviousConfiguration
        Get
            Return Me._PreviousConfiguration
        End Get
    End Property

End Class
