' Reads parameter values for components and drawing views from SolidWorks Document Manager
' objects. ComponentParameter is the shared base: it keeps a native component, exposes it to
' subclasses and drops it on Dispose. Each subclass overrides ReadValue and fills the Expression
' and EvaluatedValue of a ParameterValue that starts from ParameterValue.Empty. Two subclasses
' read only when the parameter's feature is a View; the third reads the suppression state of the
' component.
Imports SolidWorks.Interop.swdocumentmgr

Public Class ComponentParameter
	Inherits SolbeLia.Cad.Parameter

	''' <summary>
	''' Only readable through ReferencedComponent and set to Nothing in Dispose.
	''' </summary>
	Private _referencedComponent As ISwDMComponent7

#Region "Consturctor"
	Friend Sub New(info As Interfaces.Cad.IParameterInfo, configuration As Interfaces.Cad.IConfiguration)
		MyBase.New(info, configuration)
	End Sub
#End Region

#Region "Properties"
	<System.CLSCompliant(False)>
	Protected ReadOnly Property ReferencedComponent As ISwDMComponent7
		Get
			Return _referencedComponent
		End Get
	End Property
#End Region

#Region "IDisposable"
	Protected Overrides Sub Dispose(disposing As Boolean)
		MyBase.Dispose(disposing)
		' Cleared after the base disposal, so this parameter no longer keeps the native component.
		_referencedComponent = Nothing
	End Sub
#End Region
End Class

Public Class ReferencedConfigurationName
	Inherits ComponentParameter

#Region "Constructor"
	Friend Sub New(info As Interfaces.Cad.IParameterInfo, configuration As Interfaces.Cad.IConfiguration)
		MyBase.New(info, configuration)
	End Sub

	Protected Overrides Function ReadValue() As Interfaces.Cad.ParameterValue
		Dim v = Interfaces.Cad.ParameterValue.Empty

		' Only View features fill Expression; any other feature type returns the Empty value with
		' EvaluatedValue copied from its Expression.
		Dim featureType = Me.Info.Feature.Type
		Select Case featureType
			Case Interfaces.Cad.FeatureType.View
				Dim nativeView = CType(Info.Feature, View).NativeView
				v.Expression = nativeView.ReferencedConfiguration
		End Select

		' No evaluation takes place: the evaluated value is the same text as the expression.
		v.EvaluatedValue = v.Expression
		Return v
	End Function
#End Region
End Class

Public Class SuppressionState
	Inherits ComponentParameter

#Region "Constructor"
	Friend Sub New(info As Interfaces.Cad.IParameterInfo, configuration As Interfaces.Cad.IConfiguration)
		MyBase.New(info, configuration)
	End Sub

	Protected Overrides Function ReadValue() As Interfaces.Cad.ParameterValue
		Dim v = Interfaces.Cad.ParameterValue.Empty
		' The Boolean result is stored as the evaluated value, and its string form, "True" or
		' "False", becomes the expression.
		v.EvaluatedValue = Me.ReferencedComponent.IsSuppressed()
		v.Expression = v.EvaluatedValue.ToString()
		Return v
	End Function
#End Region

End Class

Public Class ReferencedDocumentName
	Inherits ComponentParameter

#Region "Constructor"
	Friend Sub New(info As Interfaces.Cad.IParameterInfo, configuration As Interfaces.Cad.IConfiguration)
		MyBase.New(info, configuration)
	End Sub

	Protected Overrides Function ReadValue() As Interfaces.Cad.ParameterValue
		' Stays String.Empty for any feature type other than View.
		Dim referencedDocument As String = String.Empty
		Dim featureType = Me.Info.Feature.Type
		Select Case featureType
			Case Interfaces.Cad.FeatureType.View
				referencedDocument = CType(Info.Feature, FileSystem.View).NativeView.ReferencedDocument
				' Only the first element of the GetReferencedDocuments result is searched, and it
				' is enumerated as a list of document names.
				Dim xs = CType(Info.Feature.Document, SolbeLia.SolidWorks.FileSystem.Document).GetReferencedDocuments()(0)
				For Each x In xs
					' The match ignores case under the current culture, and on a hit the view's
					' text takes the list's spelling. For example, a view giving "PART1.SLDPRT"
					' becomes "Part1.SLDPRT" when the list holds that. With no match, the view's
					' own text is kept.
					If String.Equals(referencedDocument, x, StringComparison.CurrentCultureIgnoreCase) Then
						referencedDocument = x
						Exit For
					End If
				Next
		End Select

		Dim v = Interfaces.Cad.ParameterValue.Empty
		v.Expression = referencedDocument
		v.EvaluatedValue = v.Expression
		Return v
	End Function
#End Region

End Class
