''' <summary>
''' The selection kinds SelectedItemWrapper.SelectionType tells apart, on the values of
''' Interfaces.SelectionType that SelectedItemProxy.SelectionType carries. SelectedConfiguration and
''' DimensionType are flags that may ride along with a kind.
''' </summary>
Friend Enum SelectionTypes
  Part = Interfaces.SelectionType.Part
  Assembly = Interfaces.SelectionType.Assembly
  DocumentHandle = Interfaces.SelectionType.Drawing
  CutListItem = Interfaces.SelectionType.CutListItem
  DimensionType = Interfaces.SelectionType.Parameter
  SelectedConfiguration = Interfaces.Cad.SelectionType.Configuration
End Enum
