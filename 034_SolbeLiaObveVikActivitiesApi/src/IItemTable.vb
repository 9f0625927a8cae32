''' <summary>
''' Cancellable update with an optional completion callback, plus a per-row test for including
''' components.
''' </summary>
Public Interface IItemTable
    Sub Update(token As Threading.CancellationToken, Optional onCompleted As Action = Nothing)
    Function ShouldIncludeComponentsOf(bomRow As IBomRow) As Boolean
End Interface
