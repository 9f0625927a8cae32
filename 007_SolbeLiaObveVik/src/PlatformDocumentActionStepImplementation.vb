' A base type for Platform document action steps. Create picks the concrete step from the section
' type. Two protected helpers let derived steps build credentials and an API client from the
' step's Platform connection section.
Imports SolbeLia.Platform.Connection

Namespace SolbeLia.ObveVik
	Public MustInherit Class PlatformDocumentActionStepImplementation
		Inherits ConnectionDocumentActioStepImplementation
		
#Region "ctor"
		
        Protected Sub New(section As ConnectionDocumentActionStepSection)
            MyBase.New(section)
        End Sub
		
#End Region
		
        ''' <summary>
        ''' This uses the same dispatch as the Pdm factory. Only the two fetch sections are
        ''' accepted, and anything else throws NotSupportedException.
        ''' </summary>
        Public Shared Function Create(section As ConnectionDocumentActionStepSection) As ConnectionDocumentActioStepImplementation
            Select Case True
                Case TypeOf (section) Is FetchDrawingActionStepSection
                    Return New PlatformFetchDrawingActionStepImplementation(section)
                Case TypeOf (section) Is FetchAllRelatedDocumentsActionStepSection
                    Return New PlatformFetchAllRelatedDocumentsActionStepImplementation(section)
                Case Else
                    Throw New NotSupportedException
            End Select
        End Function

#Region "properties"

        ''' <summary>
        ''' Passport authentication produces PassportCredentials, and every other method falls back
        ''' to AgentCredentials. Both are built from the same security context, user name and
        ''' decrypted password. The connection section must be a Platform connection section, or the
        ''' cast throws.
        ''' </summary>
        Protected Function CreateCredentials() As SolbeLia.Platform.Connection.PlatformCredentials
            Dim section = CType(Me.Section.Connection, PlatformConnectionSection)
            Dim credentials As SolbeLia.Platform.Connection.PlatformCredentials
            If section.AuthenticationMethod = PlatformAuthenticationMethod.Passport Then
                credentials = New SolbeLia.Platform.Connection.PassportCredentials _
                    (section.SecurityContext,
                    section.Username,
                    section.DecryptedPassord)
            Else
                credentials = New SolbeLia.Platform.Connection.AgentCredentials _
                    (section.SecurityContext,
                    section.Username,
                    section.DecryptedPassord)
            End If
            Return credentials
        End Function

        ''' <summary>
        ''' A new API object is built on each call from the tenant, region and server of the
        ''' connection section.
        ''' </summary>
        Protected Function CreateApi() As SolbeLia.Platform.Connection.PlatformApi
            Dim section = CType(Me.Section.Connection, PlatformConnectionSection)
            Return New SolbeLia.Platform.Connection.PlatformApi _
                (section.TenantId,
                section.Region,
                section.Server)
        End Function

#End Region

		
#Region "overrides"

#End Region
		
	End Class
End Namespace
