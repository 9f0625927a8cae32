Imports SwApp = SolidWorks.Interop.sldworks

Namespace Online

    Partial Public Class AttributeFeatureHolder

        ''' <summary>
        ''' The attribute feature's name: AttributeFeatureName, numbered when a feature of the
        ''' document already has that name.
        ''' </summary>
        Private Shared Function GetValidAttributeFeatureName(ByVal document As SwApp.ModelDoc2) As String
            Dim names As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
            Dim feature As SwApp.Feature = TryCast(document.FirstFeature(), SwApp.Feature)
            While feature IsNot Nothing
                names.Add(feature.Name)
                feature = TryCast(feature.GetNextFeature(), SwApp.Feature)
            End While
            Dim name As String = DocumentDataAdapter.AttributeFeatureName
            Dim index As Integer = 1
            While names.Contains(name)
                name = DocumentDataAdapter.AttributeFeatureName & index
                index += 1
            End While
            Return name
        End Function

    End Class

End Namespace
