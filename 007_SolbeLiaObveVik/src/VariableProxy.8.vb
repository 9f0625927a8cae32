' Variable proxies expose one variable value for an item, each deciding where that value comes
' from. ItemVariableProxy binds a proxy to an Item, subscribes to its feed, and supplies the
' caches and the ordered variable sources. The assignment proxies read a source variable from a
' given BOM row, falling back to the item. The read-only and expression variants switch to a
' stored value after their first write. The lookup variant turns an expression result or a source
' value into a database key. Each subclass calls the base Dispose before unsubscribing.
Imports System.Globalization
Imports SolbeLia.Library

Namespace SolbeLia.ObveVik
Partial Public Class ItemVariableProxy : Inherits BomrowVariableProxy
    
    Friend Sub New(item As Item, definition As VariableSection)
        ' The base proxy gets the item's own BomRow, which may be Nothing. VariableSources handles
        ' that case.
        MyBase.New(item.BomRow, definition)
        _item = item
        ' The subscription is kept so Dispose can end it. Until then, item feeds reach
        ' HandleCacheItemFeed.
        _itemSubscription = _item.Subscribe(AddressOf HandleCacheItemFeed)
    End Sub

    Public ReadOnly Property Item As Item
        Get
            Return _item
        End Get
    End Property

    Public Overrides ReadOnly Property ProxySource As IVariableSource
        Get
            Return _item
        End Get
    End Property

    Protected Overrides ReadOnly Property GlobalCaches As IEnumerable(Of Cache)
        Get
            ' Each cache property builds a new one-element array on every read.
            Return New Cache() _
            {
                 _item.Mode.Application.GlobalCache
            }
        End Get
    End Property

    Protected Overrides ReadOnly Property ItemCaches As IEnumerable(Of Cache)
        Get
            Return New Cache() _
           {
                _item.ReferencedItemCache
           }
        End Get
    End Property

    Protected Overrides ReadOnly Property ItemReferenceCaches As IEnumerable(Of Cache)
        Get
            Return New Cache() _
          {
               _item.ItemCache
          }
        End Get
    End Property

    Public Overrides ReadOnly Property VariableSources As IEnumerable(Of IVariableSource)
        Get
            ' Sources are listed row first and item last, so a row variable is found before the
            ' item's. With no BomRow, the InternalBomRow takes the row's place. If both are
            ' missing, only the item is returned.
            If _item.BomRow Is Nothing Then
                If _item.InternalBomRow Is Nothing Then
                    Return New IVariableSource() _
                    {
                         _item
                    }
                Else
                    Return New IVariableSource() _
                    {
                        _item.InternalBomRow, _item
                    }
                End If
            Else
                Return New IVariableSource() _
                   {
                       _item.BomRow, _item
                   }
            End If
        End Get
    End Property

    Protected Overrides Sub Dispose(disposing As Boolean)
        ' The base is disposed first, then the item reference and feed subscription are dropped so
        ' no further feeds arrive.
        MyBase.Dispose(disposing)
        _item = Nothing
        If _itemSubscription IsNot Nothing Then
            _itemSubscription.Dispose()
            _itemSubscription = Nothing
        End If
    End Sub
End Class

Partial Public Class AssignmentVariableProxy
    Inherits ItemVariableProxy

    Friend Sub New(item As Item, definition As AssignVariableValueSection, bomRow As BomRow)
        ' The proxy's own definition is the target variable. The source variable is read from the
        ' bomRow argument, which can differ from the item's BomRow.
        MyBase.New(item, definition.Variable)
        _bomRow = Bomrow
        _definition = definition
        ' bomRow must not be Nothing, because it is subscribed to unconditionally. Feeds from the
        ' row and from the item both go through HandleCacheItemFeed.
        _bomRowSubscription = bomRow.Subscribe(AddressOf HandleCacheItemFeed)
        If definition.SourceVariable Is Nothing Then
            Log.TraceInformation("Source variable is empty.")
        Else
            ' The row variable is captured once, here. If the row lacks it at this moment, the
            ' field stays Nothing and no change relay takes place.
            _bomrowVariable = bomRow.Variable(definition.SourceVariable.Id)
        End If
    End Sub

    Protected ReadOnly Property AssignmentDefinition As AssignVariableValueSection
        Get
            Return _definition
        End Get
    End Property

    Protected Overrides Sub Dispose(disposing As Boolean)
        MyBase.Dispose(disposing)
        _bomRow = Nothing
        _bomrowVariable = Nothing
        _definition = Nothing
        If _bomRowSubscription IsNot Nothing Then
            _bomRowSubscription.Dispose()
            _bomRowSubscription = Nothing
        End If
    End Sub

    Protected Overrides Sub HandleCacheItemFeed(Feed As SolbeLia.Library.FeedBase)
        MyBase.HandleCacheItemFeed(Feed)
    End Sub

    Private Sub _bomrowVariable_PropertyChanged(sender As Object, e As ComponentModel.PropertyChangedEventArgs) Handles _bomrowVariable.PropertyChanged
        ' A Value change on the captured row variable is raised again as this proxy's own value
        ' change.
        If e.PropertyName = "Value" Then
            NotifyValueChanged()
        End If
    End Sub

    Public Overrides Property Value As String
        Get
            If _definition.SourceVariable Is Nothing Then
                Return String.Empty
            End If
            ' Lookup order is the row first, then the item indexer. For example, if the row has no
            ' variable with the source Id but the item does, the item's value is returned. If
            ' neither has it, the result is an empty string.
            Dim variable = _bomRow.Variable(_definition.SourceVariable.Id)
            If variable Is Nothing Then
                variable = Item(_definition.SourceVariable.Id)
            End If
            If variable Is Nothing Then
                Return String.Empty
            Else
                Return variable.Value
            End If
        End Get
        Set(value As String)
            ' Writing uses the same order as the getter: the row first, then the item. The value
            ' is dropped when neither has the source variable.
            If _definition.SourceVariable Is Nothing Then
                Return
            End If
            Dim variable = _bomRow.Variable(_definition.SourceVariable.Id)
            If variable Is Nothing Then
                variable = Item(_definition.SourceVariable.Id)
            End If
            If variable IsNot Nothing Then
                variable.Value = value
            End If
        End Set
    End Property


End Class
Partial Public Class ReadonlyAssignmentVariableProxy
    Inherits ItemVariableProxy

    Friend Sub New(item As Item, definition As AssignVariableValueSection, bomRow As BomRow)
        MyBase.New(item, definition.Variable)
        _bomRow = Bomrow
        _definition = definition
        _bomRowSubscription = bomRow.Subscribe(AddressOf HandleCacheItemFeed)
        If definition.SourceVariable Is Nothing Then
            Log.TraceInformation("Source variable is empty.")
        Else
            _bomrowVariable = bomRow.Variable(definition.SourceVariable.Id)
        End If
    End Sub

    Protected ReadOnly Property AssignmentDefinition As AssignVariableValueSection
        Get
            Return _definition
        End Get
    End Property

    Protected Overrides Sub Dispose(disposing As Boolean)
        MyBase.Dispose(disposing)
        _bomRow = Nothing
        _bomrowVariable = Nothing
        _definition = Nothing
        If _bomRowSubscription IsNot Nothing Then
            _bomRowSubscription.Dispose()
            _bomRowSubscription = Nothing
        End If
    End Sub

    Protected Overrides Sub HandleCacheItemFeed(Feed As SolbeLia.Library.FeedBase)
        MyBase.HandleCacheItemFeed(Feed)
    End Sub

    Private Sub _bomrowVariable_PropertyChanged(sender As Object, e As ComponentModel.PropertyChangedEventArgs) Handles _bomrowVariable.PropertyChanged
        If e.PropertyName = "Value" Then
            NotifyValueChanged()
        End If
    End Sub

    Public Overrides Property Value As String
        Get
            ' After the first write, the stored value wins and the source variable is ignored for
            ' good, since nothing resets the flag.
            If _hasBeenSet Then
                Return MyBase.GetValue()
            Else
                If _definition.SourceVariable Is Nothing Then
                    Return String.Empty
                End If
                Dim variable = _bomRow.Variable(_definition.SourceVariable.Id)
                If variable Is Nothing Then
                    variable = Item(_definition.SourceVariable.Id)
                End If
                If variable Is Nothing Then
                    Return String.Empty
                Else
                    Return variable.Value
                End If
            End If
        End Get
        Set(value As String)
            ' The flag is set before storing so that the getter reads the stored value from here
            ' on. The source variable is never written.
            _hasBeenSet = True
            SetValue(value)
        End Set
    End Property


End Class

Public Class ExpressionVariableProxy : Inherits AssignmentVariableProxy
    Friend Sub New(item As Item, definition As AssignVariableValueSection, bomRow As BomRow)
        MyBase.New(item, definition, bomrow)
        ' The expression is compiled once, after the base constructor has set up the definition
        ' and subscriptions.
        CompileExpression()
    End Sub

    Private Sub CompileExpression()
        _delegate = AssignmentDefinition.Compile()
    End Sub

    ''' <summary>
    ''' Once True, reads return the stored value instead of evaluating the expression. Nothing
    ''' resets it.
    ''' </summary>
    Private _hasBeenSet As Boolean = False

    Public Overrides Property Value As String
        Get
            Using New TraceCategory

                If _hasBeenSet Then
                    Trace.WriteLine($"Expression variable '{Definition.Name}' value has already been set...")
                    Dim currentValue = GetValue()
                    Trace.WriteLine($"Expression value = '{currentValue}'")
                    Return currentValue
                Else
                    Trace.WriteLine($"Getting expression variable '{Definition.Name}' value...")

                    ' The compiled delegate runs on every read, taking the item as input rather
                    ' than the BOM row.
                    Dim rawValue = _delegate(Item)
                    If rawValue Is Nothing Then
                        Trace.WriteLine($"Value was nothing.")
                        Return String.Empty
                    End If

                    ' Invariant culture keeps results culture-neutral. For example, a Double 1.5
                    ' becomes "1.5" and not "1,5".
                    Dim result = Convert.ToString(rawValue, CultureInfo.InvariantCulture)
                    Trace.WriteLine($"Get expression variable value '{result}'")
                    Return result
                End If
            End Using
        End Get
        Set(value As String)
            Using New TraceCategory
                Trace.WriteLine($"Setting expression variable value '{value}'")
                If Not _hasBeenSet Then
                    Trace.WriteLine("Expression variable value is set for the first time.")
                    _hasBeenSet = True
                End If
                ' The value is stored through SetValue. This replaces the parent setter, so the
                ' source variable is not written.
                SetValue(value)
            End Using
        End Set
    End Property

End Class
Public Class LookupVariableProxy : Inherits AssignmentVariableProxy
    Friend Sub New(item As Item, definition As AssignVariableValueSection, bomrow As BomRow)
        MyBase.New(item, definition, bomrow)
        CompileExpression()
    End Sub

    Private Sub CompileExpression()
        ' The expression is optional. Without one, the delegate stays Nothing and the key comes
        ' from the source variable.
        If String.IsNullOrEmpty(AssignmentDefinition.Expression) Then
            Return
        End If
        _delegate = AssignmentDefinition.Compile()
    End Sub

    Private Function LookupValue() As String
        ' A lookup needs a table, a key column and a value column. If any is missing, the result
        ' is an empty string and no query runs.
        If AssignmentDefinition.LookupTable Is Nothing Then
            Return String.Empty
        ElseIf AssignmentDefinition.KeyColumn Is Nothing Then
            Return String.Empty
        ElseIf AssignmentDefinition.ValueColumn Is Nothing Then
            Return String.Empty
        End If
        Dim searchValue As String
        If _delegate Is Nothing Then
            ' MyBase.Value is the assignment getter, which reads the source variable from the row
            ' and then the item.
            searchValue = MyBase.Value
        Else
            Dim expressionResult = _delegate(Item)
            searchValue = CType(expressionResult, String)
        End If
        ' A new connection and query are made on every read of Value. No result is cached.
        Using connection = AssignmentDefinition.RootSection.Lists.OpenConnection
            Using command = AssignmentDefinition.LookupTable.CreateSelectWhereCommand(connection, AssignmentDefinition.KeyColumn, AssignmentDefinition.ValueColumn)
                ' The first command parameter is taken as the key filter.
                Dim key = DirectCast(command.Parameters(0), IDbDataParameter)
                key.Value = searchValue
                Using dr = command.ExecuteReader
                    ' Only the first matching row is used, and ordinal 1 is read as the value. No
                    ' row and a DB null both give an empty string.
                    If dr.Read Then
                        If dr.IsDBNull(1) Then
                            Return String.Empty
                        Else
                            Return dr.GetString(1)
                        End If
                    Else
                        Return String.Empty
                    End If
                End Using
            End Using
        End Using
    End Function

    Public Overrides Property Value As String
        Get
            Return LookupValue()
        End Get
        Set(value As String)
            ' do nothing, readonly
        End Set
    End Property
End Class
End Namespace
