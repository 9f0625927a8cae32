' Builds the list of children a WPF tree view shows for a ComponentCollection, based on the type
' of the owning component's document and where that component sits in the hierarchy. Any value
' that is not a collection with an owner yields an empty list, and the binding only runs one way.
Imports System.Windows.Data
Imports SolbeLia.Cad
Imports SolbeLia.Cad.Proxies
Imports SolbeLia.Interfaces

Public Class ComponentToTreeViewItemsSourceConverter
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        Dim result As New ArrayList
        Dim col As ComponentCollection = TryCast(value, ComponentCollection)
        If col IsNot Nothing Then
            Dim cmp As Cad.Component = col.Owner
            If cmp IsNot Nothing Then
                If cmp.ReferencedDocument.Type = DocumentType.Assembly Then
                    'If this is a root level assembly, only return the subcomponents
                    If cmp.ParentComponent Is Nothing Then
                        result.AddRange(col)
                    End If
                Else
                    ' Referencing documents are added for a root component without a referenced
                    ' feature, or for any component whose parent is not a root assembly, so
                    ' components directly under a root assembly skip them.
                    If (cmp.ParentComponent Is Nothing And cmp.ReferencedFeature Is Nothing) OrElse (cmp.ParentComponent IsNot Nothing AndAlso Not (cmp.ParentComponent.ReferencedDocument.Type = DocumentType.Assembly And cmp.ParentComponent.ParentComponent Is Nothing)) Then
                        For Each doc In cmp.ReferencedDocument.ReferencingDocuments
                            result.Add(New Cad.Component(doc, Nothing, Nothing, cmp))
                        Next
                    End If
                    result.AddRange(col)
                End If
            End If
        End If
        Return result
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        Return System.Windows.Data.Binding.DoNothing
    End Function
End Class
