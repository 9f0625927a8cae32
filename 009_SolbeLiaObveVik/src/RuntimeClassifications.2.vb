' Narrows the held classifications to those in effect: fixed classifications always pass, and any
' other passes only if some dynamic classification maps to it through fm.
Namespace SolbeLia.ObveVik
Partial Public Class RuntimeClassifications

    Public Iterator Function GetEffectiveClassifications(dynamicClassifications As IEnumerable(Of DynamicClassification)) As IEnumerable(Of ClassificationSectionBase)
        ' Select is lazy, so Contains reruns fm over every dynamic classification for each
        ' non-fixed classification checked.
        Dim resolvedClassifications = dynamicClassifications.Select(New Func(Of DynamicClassification, ClassificationSectionBase)(AddressOf fm))
        For Each classification In _classifications
            If TypeOf classification Is FixedClassificationSection Then
                Yield classification
            ElseIf resolvedClassifications.Contains(classification) Then
                Yield classification
            End If
        Next
    End Function

End Class
End Namespace
