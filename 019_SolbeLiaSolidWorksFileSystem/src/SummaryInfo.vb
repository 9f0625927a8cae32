' Represents a document's summary fields as a feature whose parameters are created on demand.
' GetParameters lists the five fields. CreateParameterInfo tags each field with the SummaryInfo
' parameter type. CreateParameter pairs an info with a SummaryInfoValue, which reads and writes
' the matching property of the native document.
Imports SolbeLia.Cad
Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.Library

Public Class SummaryInfo
    Inherits Feature

    Friend Sub New(parentDocument As Document)

        MyBase.New(parentDocument)

    End Sub

    ''' <summary>
    ''' The getter always returns Generic and the setter discards whatever is assigned, so summary
    ''' fields never vary by configuration.
    ''' </summary>
    Public Overrides Property ConfigurationSpecificity As ConfigurationSpecificity
        Get
            Return ConfigurationSpecificity.Generic
        End Get
        Set(value As ConfigurationSpecificity)
        End Set
    End Property

    Public Overrides Function CreateParameter(parameterInfo As IParameterInfo, configuration As IConfiguration) As IParameter

        Return New SummaryInfoValue(parameterInfo, configuration)

    End Function

    Public Overrides Function CreateParameterInfo(name As String) As IParameterInfo

        Return New ParameterInfo(Me, ParameterType.SummaryInfo, name)

    End Function

    Public Overrides ReadOnly Property Type As FeatureType

        Get
            Return FeatureType.SummaryInfo
        End Get

    End Property

    Public Overrides Function GetParameters() As IDictionary(Of String, IParameterInfo)

        ' The entry keyed "Comment" carries the name "Comments", and SummaryInfoValue matches on
        ' that name, not on the key.
        Dim dict = New ParameterInfoDictionary(Me) From {
            {"Title", CreateParameterInfo("Title")},
            {"Subject", CreateParameterInfo("Subject")},
            {"Author", CreateParameterInfo("Author")},
            {"Keywords", CreateParameterInfo("Keywords")},
            {"Comment", CreateParameterInfo("Comments")}
        }

        Return New ReadOnlyDictionary(Of String, IParameterInfo)(dict)

    End Function

End Class
