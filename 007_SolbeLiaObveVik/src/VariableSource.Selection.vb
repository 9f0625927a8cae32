Imports SolbeLia.Interfaces.Cad

Namespace SolbeLia.ObveVik

    ''' <summary>
    ''' A BOM row or an item as the selection the classification rules, the file name rules and the
    ''' steps look at: its kind comes from its classification.
    ''' </summary>
    Partial Public MustInherit Class VariableSource
        Implements ISelection

        Private Function HasClassification(flag As Interfaces.Cad.ClassificationBitmask) As Boolean
            Return (ClassificationBitmask And flag) = flag
        End Function

        Private ReadOnly Property Selection_Name As String Implements ISelection.Name
            Get
                Return ISelection_Name
            End Get
        End Property

        Private ReadOnly Property Selection_FullPath As String Implements ISelection.FullPath
            Get
                Return ISelection_FullPath
            End Get
        End Property

        Private ReadOnly Property Selection_IsRoot As Boolean Implements ISelection.IsRoot
            Get
                Return IsRoot
            End Get
        End Property

        Private Property Selection_VariableValue(variableRef As String) As String Implements ISelection.VariableValue
            Get
                Return Variable(variableRef)?.Value
            End Get
            Set(value As String)
                Variable(variableRef).Value = value
            End Set
        End Property

        Private ReadOnly Property Selection_HasVariable(variableRef As String) As Boolean Implements ISelection.HasVariable
            Get
                Return HasVariable(variableRef)
            End Get
        End Property

        Private ReadOnly Property Selection_IsPart As Boolean Implements ISelection.IsPart
            Get
                Return HasClassification(Interfaces.Cad.ClassificationBitmask.Part)
            End Get
        End Property

        Private ReadOnly Property Selection_IsAssembly As Boolean Implements ISelection.IsAssembly
            Get
                Return HasClassification(Interfaces.Cad.ClassificationBitmask.Assembly)
            End Get
        End Property

        Private ReadOnly Property Selection_IsDrawing As Boolean Implements ISelection.IsDrawing
            Get
                Return HasClassification(Interfaces.Cad.ClassificationBitmask.Drawing)
            End Get
        End Property

        Private ReadOnly Property Selection_IsCutListItem As Boolean Implements ISelection.IsCutListItem
            Get
                Return HasClassification(Interfaces.Cad.ClassificationBitmask.CutListItem)
            End Get
        End Property

        Private ReadOnly Property Selection_IsWeldmentCutListItem As Boolean Implements ISelection.IsWeldmentCutListItem
            Get
                Return HasClassification(Interfaces.Cad.ClassificationBitmask.WeldmentCutListItem)
            End Get
        End Property

        Private ReadOnly Property Selection_IsWeldmentPart As Boolean Implements ISelection.IsWeldmentPart
            Get
                Return HasClassification(Interfaces.Cad.ClassificationBitmask.WeldmentPart)
            End Get
        End Property

        Private ReadOnly Property Selection_IsSheetMetalCutListItem As Boolean Implements ISelection.IsSheetMetalCutListItem
            Get
                Return HasClassification(Interfaces.Cad.ClassificationBitmask.SheetMetalCutListItem)
            End Get
        End Property

        Private ReadOnly Property Selection_IsSheetMetalPart As Boolean Implements ISelection.IsSheetMetalPart
            Get
                Return HasClassification(Interfaces.Cad.ClassificationBitmask.SheetMetalPart)
            End Get
        End Property

        Private ReadOnly Property Selection_IsMirrorPart As Boolean Implements ISelection.IsMirrorPart
            Get
                Return HasClassification(Interfaces.Cad.ClassificationBitmask.MirroredPart)
            End Get
        End Property

        Private ReadOnly Property Selection_IsReferencingOtherPart As Boolean Implements ISelection.IsReferencingOtherPart
            Get
                Return HasClassification(Interfaces.Cad.ClassificationBitmask.ReferencingPart)
            End Get
        End Property

        Private ReadOnly Property Selection_IsExternallySavedCutListItem As Boolean Implements ISelection.IsExternallySavedCutListItem
            Get
                Return HasClassification(Interfaces.Cad.ClassificationBitmask.ExternallySavedBody)
            End Get
        End Property

        Private ReadOnly Property Selection_IsItem As Boolean Implements ISelection.IsItem
            Get
                Return HasClassification(Interfaces.Cad.ClassificationBitmask.Item)
            End Get
        End Property

        Private ReadOnly Property Selection_DocumentType As DocumentType Implements ISelection.DocumentType
            Get
                Return DocumentType
            End Get
        End Property

        Private ReadOnly Property Selection_Parent As ISelection Implements ISelection.Parent
            Get
                Return ISelection_Parent
            End Get
        End Property

        Private ReadOnly Property Selection_Classification As Interfaces.Cad.ClassificationBitmask Implements ISelection.Classification
            Get
                Return ClassificationBitmask
            End Get
        End Property

    End Class

End Namespace
