' Presents five text fields of a SolidWorks document's summary information (title, subject,
' author, keywords and comments) as ordinary feature parameters. SummaryInfo lists the field names
' and creates one SummaryInfoValue for each requested parameter. That value maps its name to a
' swSummInfoField_e member, then reads or writes the field through the native ModelDoc2. The name
' strings are the only link between the list and the two mappings, so all three must agree.
Imports SolbeLia.Cad
Imports SolbeLia.Interfaces
Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.Library
Imports SolidWorks.Interop.swconst
Imports IParameter = SolbeLia.Interfaces.Cad.IParameter
Imports IParameterInfo = SolbeLia.Interfaces.Cad.IParameterInfo
Imports FeatureType = SolbeLia.Interfaces.Cad.FeatureType
Imports ParameterInfo = SolbeLia.Cad.ParameterInfo
Imports ParameterType = SolbeLia.Interfaces.Cad.ParameterType

Namespace SolbeLia.SolidWorks.CadSession
    ''' <summary>
    ''' Feature with no native feature behind it. It exposes the document's summary fields as
    ''' parameters.
    ''' </summary>
    Public Class SummaryInfo : Inherits Feature
        ''' <summary>
        ''' Only the parent document is handed to the base class; ReadValue and WriteValue later
        ''' reach it again through Info.Feature.Document.
        ''' </summary>
        Friend Sub New(parentDocument As Document)
            MyBase.New(parentDocument, Nothing)
        End Sub

        ''' <summary>
        ''' Every summary parameter gets the same class, and the field it touches is decided later
        ''' from the info's name, not here; the configuration is passed on to the base Parameter.
        ''' </summary>
        Public Overrides Function CreateParameter(parameterInfo As IParameterInfo, configuration As IConfiguration) As IParameter
            Return New SummaryInfoValue(parameterInfo, configuration)
        End Function

        Public Overrides Function CreateParameterInfo(name As String) As IParameterInfo
            ' Every info created here has ParameterType.SummaryInfo, so the name is the only thing
            ' that tells the five fields apart; for example, "Author" later selects
            ' swSumInfoAuthor.
            Return New ParameterInfo(Me, ParameterType.SummaryInfo, name)
        End Function

        ''' <summary>
        ''' These names must match the Case labels in SummaryInfoValue.ReadValue and WriteValue.
        ''' </summary>
        Public Overrides Function GetParameters() As IDictionary(Of String, IParameterInfo)
            ' A fresh five-entry dictionary is built and wrapped on every call.
            Return New ReadOnlyDictionary(Of String, IParameterInfo)(New ParameterInfoDictionary(Me) From {
                                        CreateParameterInfo("Title"),
                                        CreateParameterInfo("Subject"),
                                        CreateParameterInfo("Author"),
                                        CreateParameterInfo("Keywords"),
                                         CreateParameterInfo("Comments")
                                         })
        End Function

        Public Overrides ReadOnly Property Type As SolbeLia.Interfaces.Cad.FeatureType
            Get
                Return FeatureType.SummaryInfo
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Keeps no state beyond the base Parameter, so each read or write goes straight to the native
    ''' document.
    ''' </summary>
    Public Class SummaryInfoValue
        Inherits Parameter
        Friend Sub New(info As IParameterInfo, configuration As IConfiguration)
            MyBase.New(info, configuration)
        End Sub

        ''' <summary>
        ''' Starts from ParameterValue.Empty and fills both EvaluatedValue and Expression from the
        ''' same summary string; a title of "Bracket" comes back as "Bracket" in both.
        ''' </summary>
        Protected Overrides Function ReadValue() As ParameterValue
            Dim result As ParameterValue = ParameterValue.Empty
            Dim summaryInfoField As swSummInfoField_e

            ' Keep this mapping in step with WriteValue and with the names listed in
            ' SummaryInfo.GetParameters.
            Select Case Info.Name
                Case "Title"
                    summaryInfoField = swSummInfoField_e.swSumInfoTitle
                Case "Subject"
                    summaryInfoField = swSummInfoField_e.swSumInfoSubject
                Case "Author"
                    summaryInfoField = swSummInfoField_e.swSumInfoAuthor
                Case "Keywords"
                    summaryInfoField = swSummInfoField_e.swSumInfoKeywords
                Case "Comments"
                    summaryInfoField = swSummInfoField_e.swSumInfoComment
            End Select

            ' CType to this project's Document exposes NativeDocument, and it throws
            ' InvalidCastException if the feature's document is of any other type.
            Dim nativeDoc As Global.SolidWorks.Interop.sldworks.ModelDoc2 = CType(Info.Feature.Document, Document).NativeDocument

            ' The summary field is used as both the evaluated value and its text expression.
            result.EvaluatedValue = nativeDoc.SummaryInfo(summaryInfoField)
            result.Expression = result.EvaluatedValue.ToString()

            Return result
        End Function

        Protected Overrides Sub WriteValue(value As ParameterValue)
            Dim summaryInfoField As swSummInfoField_e

            ' Same name-to-field mapping as ReadValue; the two must stay identical.
            Select Case Info.Name
                Case "Title"
                    summaryInfoField = swSummInfoField_e.swSumInfoTitle
                Case "Subject"
                    summaryInfoField = swSummInfoField_e.swSumInfoSubject
                Case "Author"
                    summaryInfoField = swSummInfoField_e.swSumInfoAuthor
                Case "Keywords"
                    summaryInfoField = swSummInfoField_e.swSumInfoKeywords
                Case "Comments"
                    summaryInfoField = swSummInfoField_e.swSumInfoComment
            End Select

            Dim nativeDoc As Global.SolidWorks.Interop.sldworks.ModelDoc2 = CType(Info.Feature.Document, Document).NativeDocument

            ' Only the Expression is written. SetSaveFlag marks the document modified so the
            ' change is saved.
            nativeDoc.SummaryInfo(summaryInfoField) = value.Expression
            nativeDoc.SetSaveFlag()
        End Sub
    End Class
End Namespace
