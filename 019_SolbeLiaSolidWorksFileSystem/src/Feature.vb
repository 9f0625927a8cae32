''' <summary>
''' Subclasses the base CAD feature, adding only Friend constructors that pass a parent document or
''' a parent feature to the base constructor.
''' </summary>
Public Class Feature
    Inherits SolbeLia.Cad.Feature

#Region "Constructors"

    Friend Sub New(parentDocument As SolbeLia.Interfaces.Cad.IDocument)
        MyBase.New(parentDocument)
    End Sub
    Friend Sub New(parentFeature As SolbeLia.Interfaces.Cad.IFeature)
        MyBase.New(parentFeature)
    End Sub


#End Region

#Region "Public Methods"

#End Region

End Class
