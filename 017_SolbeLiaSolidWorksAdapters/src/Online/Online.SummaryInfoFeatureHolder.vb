' Presents the document summary fields Title, Subject, Author, Keywords and Comment as string
' parameters, reading and writing them through the SOLIDWORKS SummaryInfo property. Both accessors
' map a parameter name to a swSummInfoField_e member by prefixing "swSumInfo" and parsing the
' result case-insensitively, so only names that match a member work. The configuration argument is
' not used, so every configuration sees the same values. Each accessor is bracketed by trace Enter
' and Leave calls.
Imports SolbeLia.Interfaces
Imports SW = SolidWorks.Interop.sldworks
Imports SWConst = SolidWorks.Interop.swconst
Imports SolbeLia.Library.Diagnostics

Namespace Online
    Public Class SummaryInfoFeatureHolder
        Inherits OnlineFeatureHolder

#Region "Constructor"
        Friend Sub New(ByVal key As IFeatureInfo, ByVal parentDocument As DocumentHolder, ByVal parentFeature As FeatureHolder, ByVal feature As SW.Feature)
            MyBase.New(key, parentDocument, parentFeature, feature)
        End Sub
#End Region

#Region "Methods"

        Public Overrides Function GetParameters() As ParameterInfoCollection
            Dim parameters As New ParameterInfoCollection
            ' Values are from entity swSummInfoField_e
            parameters.Add(New ParameterInfo("Title", "Title@SummaryInfo", ParameterType.String, Nothing, Nothing, False))
            parameters.Add(New ParameterInfo("Subject", "Subject@SummaryInfo", ParameterType.String, Nothing, Nothing, False))
            parameters.Add(New ParameterInfo("Author", "Author@SummaryInfo", ParameterType.String, Nothing, Nothing, False))
            parameters.Add(New ParameterInfo("Keywords", "Keywords@SummaryInfo", ParameterType.String, Nothing, Nothing, False))
            parameters.Add(New ParameterInfo("Comment", "Comment@SummaryInfo", ParameterType.String, Nothing, Nothing, False))
            Return parameters
        End Function

        ''' <summary>
        ''' Evaluates the value of a parameter.
        ''' </summary>
        ''' <param name="parameter">The parameter to evaluate.
        ''' </param>
        ''' <param name="configuration">The configuration to evaluate the parameter with.
        ''' </param>
        Public Overrides Function GetParameterValue(ByVal parameter As IParameterInfo, ByVal configuration As IConfigurationInfo) As ParameterValue
            StructuredTraceSource.Instance.Enter()
            Dim infoField As SWConst.swSummInfoField_e
            Dim infoKey As String
            Dim returnValue As ParameterValue = ParameterValue.Empty

            ' For "Title" the key is "swSumInfoTitle"; a name with no matching member makes
            ' Enum.Parse throw an ArgumentException.
            infoKey = "swSumInfo" + parameter.Name
            ' Parse the correct entry for the key
            infoField = CType([Enum].Parse(GetType(SWConst.swSummInfoField_e), infoKey, True), SWConst.swSummInfoField_e)
            returnValue.EvaluatedValue = CType(ParentDocument, OnlineDocumentHolder).Document.SummaryInfo(CType(infoField, Integer))
            ' The expression is just the text form of the value read, so both fields carry the
            ' same text.
            returnValue.Expression = returnValue.EvaluatedValue.ToString()

            StructuredTraceSource.Instance.Leave()
            Return returnValue
        End Function

        ''' <summary>
        ''' Sets the value of a parameter.
        ''' </summary>
        ''' <param name="parameter">The parameter to set.
        ''' </param>
        ''' <param name="configuration">The configuration to set the parameter with.
        ''' </param>
        ''' <param name="newValue">The parameter value.
        ''' </param>
        Public Overrides Function SetParameterValue(ByVal parameter As IParameterInfo, ByVal configuration As IConfigurationInfo, ByVal newValue As ParameterValue) As Boolean
            StructuredTraceSource.Instance.Enter()
            Dim infoField As SWConst.swSummInfoField_e
            Dim infoKey As String
            Dim returnValue As Boolean = False

            ' Values from entity swSummInfoField_e
            infoKey = "swSumInfo" + parameter.Name
            ' The same name-to-member mapping as in GetParameterValue, so a parameter name that
            ' reads also writes.
            infoField = CType([Enum].Parse(GetType(SWConst.swSummInfoField_e), infoKey, True), SWConst.swSummInfoField_e)

            ' The Expression, not the evaluated value, is written, so callers must put the text
            ' there.
            CType(ParentDocument, OnlineDocumentHolder).Document.SummaryInfo(CType(infoField, Integer)) = newValue.Expression
            ' SetSaveFlag marks the document as changed so the edit is kept on save.
            CType(ParentDocument, OnlineDocumentHolder).Document.SetSaveFlag()
            ' There is no exception handling here, so an API failure propagates to the caller
            ' instead of returning False.
            returnValue = True

            StructuredTraceSource.Instance.Leave()
            Return returnValue
        End Function

        Public Overrides Function GetFeatures() As FeatureInfoCollection
            ' Summary info has no child features.
            Return New FeatureInfoCollection
        End Function

#End Region

    End Class
End Namespace
