' Supplies the material database service with the material database paths that the running
' SolidWorks application reports. SolidWorksMaterialDatabasePathService holds the SldWorks object
' and converts each entry of its database list to a string. SolidWorksMaterialDatabaseService only
' passes that provider to the MaterialDatabaseService base.
Imports SolbeLia.Cad
Imports SolbeLia.Library
Imports SolbeLia.Interfaces.Cad
Imports SolidWorks.Interop.sldworks
Imports SolbeLia.SolidWorks.Common

Namespace SolbeLia.SolidWorks.CadSession

    <CLSCompliant(False)>
    Public Class SolidWorksMaterialDatabasePathService
        Implements IMaterialDatabasePathProvider

#Region "Fields"
        Private _solidWorks As SldWorks
#End Region
#Region "Constructor(s)"
        Public Sub New(ByVal solidWorks As SldWorks)
            ' Checked here so that a missing application fails at construction rather than on the
            ' first GetDatabasePaths call.
            If (solidWorks Is Nothing) Then

                Dim e As New ArgumentNullException("solidWorks", String.Format("{0}: SolidWorks cannot be null.", Me.GetType().Name))
                Throw e

            End If
            _solidWorks = solidWorks
        End Sub
#End Region
#Region "Implements IMaterialDatabasePathProvider"
        Public Function GetDatabasePaths() As String() Implements IMaterialDatabasePathProvider.GetDatabasePaths

            Dim result As New List(Of String)
            With _solidWorks
                Dim databaseCollection As Array = DirectCast(.GetMaterialDatabases(), Array)

                ' Paths keep the order SolidWorks returns them in, and a new array is built on
                ' each call.
                For Each database As Object In databaseCollection
                    result.Add(Convert.ToString(database))
                Next database

            End With
            Return result.ToArray

        End Function

#End Region

    End Class

    <CLSCompliant(False)>
    Public Class SolidWorksMaterialDatabaseService
        Inherits MaterialDatabaseService

#Region "Constructor(s)"

        ''' <summary>
        ''' Typed to the SolidWorks provider, so this service always draws its paths from a SldWorks
        ''' instance.
        ''' </summary>
        Public Sub New(ByVal provider As SolidWorksMaterialDatabasePathService)
            MyBase.New(provider)
        End Sub

#End Region

    End Class

End Namespace
