' A base type for Pdm document action steps. Create looks at the concrete section type and returns
' the matching Pdm step, and derived steps pass their section up through the protected
' constructor.
Namespace SolbeLia.ObveVik
	Public MustInherit Class PdmDocumentActionStepImplementation
		Inherits ConnectionDocumentActioStepImplementation
		
#Region "ctor"
		
        Protected Sub New(section As ConnectionDocumentActionStepSection)
            MyBase.New(section)
        End Sub
		
#End Region
		
        ''' <summary>
        ''' The cases are tested from top to bottom. Any section type other than the two fetch
        ''' sections throws NotSupportedException.
        ''' </summary>
        Public Shared Function Create(section As ConnectionDocumentActionStepSection) As ConnectionDocumentActioStepImplementation
			Select Case True
				Case TypeOf (section) Is FetchDrawingActionStepSection
					Return New PdmFetchDrawingActionStepImplementation(section)
				Case TypeOf (section) Is FetchAllRelatedDocumentsActionStepSection
					Return New PdmFetchAllRelatedDocumentsActionStepImplementation(section)
				Case Else 
					Throw New NotSupportedException
			End Select
		End Function
		
#Region "overrides"

#End Region
		
	End Class
End Namespace
