' Observable collection of classification validation editors that raises change notifications as
' items are added or removed.
Imports System.Collections.ObjectModel


Public Class VariableValidationPresenterCollection
  Inherits ObservableCollection (Of ClassificationVariableValidationEditorPresenter)

End Class
