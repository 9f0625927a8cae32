Namespace SolbeLia.ObveVik

    Partial Public Class BomRow

        ''' <summary>
        ''' Gets the conversion factor that, when multiplied by the BOM row count, indicates the consumed volume of material
        ''' </summary>
        Public ReadOnly Property UnitOfMeasure As Double? Implements Activities.Api.IBomRow.UnitOfMeasure
            Get
                Dim oum As String = ReferencedConfiguration.UnitOfMeasureAttribute
                If String.IsNullOrWhiteSpace(oum) Then
                    oum = ReferencedDocument.UnitOfMeasureAttribute
                    If String.IsNullOrWhiteSpace(oum) Then
                        Return Nothing
                    End If
                End If
                Dim factor = ReferencedConfiguration.UnitOfMeasure(oum)
                If Not factor.HasValue Then
                    factor = ReferencedDocument.UnitOfMeasure(oum)
                End If
                Return factor
            End Get
        End Property

    End Class

End Namespace
