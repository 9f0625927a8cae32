' Yields, in stored order, every fixed classification section plus each other section that one of
' the given dynamic classifications maps to through GetClassificationSection.
Namespace SolbeLia.ObveVik
Partial Public Class RuntimeClassifications

    Public Iterator Function GetEnumerator(ByVal dynamicClassifications As IEnumerable(Of DynamicClassification)) As IEnumerable(Of ClassificationSectionBase)

        ' Select is lazy, so each Contains check runs the mapping again.
        Dim dynamicLookups = dynamicClassifications.Select(Of ClassificationSectionBase)(AddressOf GetClassificationSection)

        For Each lookupSection In _classifications
            If TypeOf lookupSection Is FixedClassificationSection Then
                Yield lookupSection
            ElseIf dynamicLookups.Contains(lookupSection) Then
                Yield lookupSection
            End If
        Next
    End Function

End Class
End Namespace
