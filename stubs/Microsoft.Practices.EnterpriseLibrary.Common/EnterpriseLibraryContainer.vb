' Stands in for EnterpriseLibraryContainer of Microsoft Enterprise Library 5
' (Microsoft.Practices.EnterpriseLibrary.Common.dll), which is not served. Current hands on to
' the common service locator (CommonServiceLocator 1.0.0), which SolbeLia.EnterpriseLibrary points
' at its Unity container.
Imports Microsoft.Practices.ServiceLocation

Namespace Microsoft.Practices.EnterpriseLibrary.Common.Configuration

    Public NotInheritable Class EnterpriseLibraryContainer

        Private Sub New()
        End Sub

        Public Shared ReadOnly Property Current As IServiceLocator
            Get
                Return ServiceLocator.Current
            End Get
        End Property

    End Class

End Namespace
