' Materials-database section for older profiles; it reads like its base, then rejects a Nothing
' element with NullReferenceException.
Imports System.Xml.Linq
Namespace SolbeLia.ObveVik

    Friend Class LegacySolidWorksMaterialDatabaseSection
        Inherits SolidWorksMaterialDatabaseSection

        Public Sub New(e As XElement)
            MyBase.New(e)
            If e Is Nothing Then
                Throw New NullReferenceException("e")
            End If
        End Sub

    End Class

End Namespace
