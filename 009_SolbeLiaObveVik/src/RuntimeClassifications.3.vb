' Holds the runtime list of classification sections and filters it: fixed sections always pass,
' while other sections pass only when they appear among the supplied dynamic classifications,
' keeping list order.
Imports System.Collections.ObjectModel

Namespace SolbeLia.ObveVik

    ''' <summary>
    ''' This main class holds Runtime structure of classifications.
    ''' </summary>
    ''' <remarks></remarks>
    Public Class RuntimeClassifications
        Private _classifications As ObservableCollection(Of ClassificationSectionBase)


        Protected Overridable Iterator Function ApplyFilters(dynamicClassifications As IEnumerable(Of DynamicClassification)) As IEnumerable(Of ClassificationSectionBase)

            ' Select is deferred, so each Contains call below walks the supplied sequence again
            ' and compares using the sections' equality.
            Dim dynamicClassification As IEnumerable(Of ClassificationSectionBase) = dynamicClassifications.Select(Function(d) CType(d, ClassificationSectionBase))

            For Each classificationSection In _classifications
                If TypeOf classificationSection Is FixedClassificationSection Then
                    Yield classificationSection

                ElseIf dynamicClassification.Contains(classificationSection) Then
                    Yield classificationSection
                End If

            Next

        End Function
    End Class

End Namespace
