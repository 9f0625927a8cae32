' Gives a document configuration its SolidWorks-specific behaviour through the Document Manager.
' Every member looks up the native configuration by this object's Name on the owning Document's
' NativeDocument, so nothing native is cached here. The class creates reference readers and
' iterators bound to itself and maps the BOM child-display setting to a ComponentDisplayState. It
' resolves the BOM part number, following parent configurations when needed, and collects derived
' configurations from the document's own Configurations dictionary.
Imports System.Runtime.InteropServices

Imports SolbeLia.Cad
Imports SolbeLia.Cad.ComponentExtensions
Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.Library.Extensions
Imports SolbeLia.SolidWorks.Common.SolidWorks
Imports SolbeLia.SolidWorks.Common.SolidWorks.Constants
Imports SolidWorks.Interop.swdocumentmgr


Public Class Configuration
	Inherits SolbeLia.Cad.Configuration

#Region "Constructor"
	Friend Sub New(document As Document, name As String)
		MyBase.New(document, name)
	End Sub
#End Region

	''' <summary>
	''' A new reader and a new iterator are created on each call, each given this configuration.
	''' </summary>
	Public Overrides Function CreateReferenceReader() As IDocumentReferenceReader
		Return New DocumentReferenceReader(Me)
	End Function

	Public Overrides Function CreateReferenceIterator() As IDocumentReferenceIterator
		Return New AsyncReferenceIterator(Me)
	End Function

	Public Overrides ReadOnly Property ComponentDisplayState As Interfaces.Cad.ComponentDisplayState
		Get
			Dim displayState As Interfaces.Cad.ComponentDisplayState
			' The native configuration is cast to SwDMConfiguration14, and its
			' ShowChildComponentsInBOM value is then cast to the result enum.
			Dim showChildComponents = CType(CType(CType(Me.Document, Document).NativeDocument.ConfigurationManager.GetConfigurationByName(Name), SwDMConfiguration14).ShowChildComponentsInBOM, swDmShowChildComponentsInBOMResult)
			Select Case showChildComponents
				' Zero maps to Hide and the TRUE member maps to Show; every other value maps to
				' Promote.
				Case 0
					displayState = Interfaces.Cad.ComponentDisplayState.Hide
				Case swDmShowChildComponentsInBOMResult.swDmShowChildComponentsInBOM_TRUE
					displayState = Interfaces.Cad.ComponentDisplayState.Show
				Case Else
					displayState = Interfaces.Cad.ComponentDisplayState.Promote
			End Select
			Return displayState
		End Get
	End Property

	Public Overrides ReadOnly Property PartNumber As String
		Get
			Dim doc = CType(Me.Document, Document)
			' Without a document or a native document, the configuration's own Name is returned as
			' the part number.
			If doc Is Nothing OrElse doc.NativeDocument Is Nothing Then
				Return Name
			End If

			' Drawings never have a part number here and return an empty string.
			If doc.Type = Interfaces.Cad.DocumentType.Drawing Then
				Return String.Empty
			End If

			' A name that the configuration manager cannot resolve falls back to Name.
			Dim nativeConfiguration = CType(doc.NativeDocument.ConfigurationManager.GetConfigurationByName(Name), ISwDMConfiguration14)
			If nativeConfiguration Is Nothing Then
				Return Name
			End If

			' Walks up the parent chain while the source is ParentName. The first ancestor with
			' another source decides. ConfigurationName returns the name of the configuration
			' reached. A parent lookup that yields Nothing ends the walk with Name.
			Do
				' For example, with configuration "A" set to ParentName and its parent "B" set to
				' UserSpecified, the loop moves from A to B and returns B's AlternateName.
				Select Case CType(nativeConfiguration.BOMPartNoSource, swDmBOMPartNumberSource)
					Case swDmBOMPartNumberSource.swDmBOMPartNumber_UserSpecified
						Return nativeConfiguration.AlternateName
					Case swDmBOMPartNumberSource.swDmBOMPartNumber_ConfigurationName
						Return nativeConfiguration.Name
					Case swDmBOMPartNumberSource.swDmBOMPartNumber_DocumentName
						' DocumentName returns the owning document's file name, whichever
						' configuration in the chain was reached.
						Return Me.Document.FileName
					Case swDmBOMPartNumberSource.swDmBOMPartNumber_ParentName
						nativeConfiguration = CType(doc.NativeDocument.ConfigurationManager.GetConfigurationByName(nativeConfiguration.GetParentConfigurationName()), ISwDMConfiguration14)
						If nativeConfiguration Is Nothing Then
							Return Name
						End If
					Case Else
						Return Name
				End Select
			Loop
		End Get
	End Property

	''' <summary>
	''' Fills Configurations with the configurations whose parent name equals this Name. A child is
	''' added only if the document's Configurations dictionary has a non-Nothing entry under its
	''' name. For example, children "A1" and "A2" of "A", where only "A1" is in the document's
	''' dictionary, yield just A1.
	''' </summary>
	Protected Overrides Sub ReadDerivedConfigurations()
		Dim nativeDocument = CType(Me.Document, Document).NativeDocument
		If nativeDocument IsNot Nothing Then
			' GetConfigurationNames returns an array that is cast to strings, and each name is
			' then looked up to get its native configuration for the parent test.
			Dim derivedConfigurations = CType(nativeDocument.ConfigurationManager.GetConfigurationNames(), Array).Cast(Of String)() _
				.Select(Function(configName) nativeDocument.ConfigurationManager.GetConfigurationByName(configName)) _
				.Where(Function(config) config.GetParentConfigurationName() = Name)

			For Each nativeConfiguration In derivedConfigurations
				Dim configurationName = nativeConfiguration.Name
				If Me.Document.Configurations.ContainsKey(configurationName) Then
					Dim documentConfiguration = Me.Document.Configurations(configurationName)
					If documentConfiguration IsNot Nothing Then
						' The entry is the document's own Configuration object for that name,
						' keyed by the derived configuration's name.
						Configurations(configurationName) = documentConfiguration
					End If
				End If
			Next
		End If
	End Sub
End Class
