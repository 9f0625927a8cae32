' A grid column that shows, and can write, one value per item row, taken either from a fixed item
' property or from a variable. The constructor copies settings from the column definition and
' builds a single getter delegate once; GetValue then calls that delegate for each cell. Variable
' values go through CreateVariableCaster, which turns strings into Double or Integer according to
' the variable's data type. The sort command cycles this column's direction, asks the grid to
' re-sort, and then clears the direction on every other column. Changing ValueSource raises
' ValueSourceChanged followed by PropertyChanged.
Imports System.ComponentModel
Imports System.Globalization
Imports System.IO
Imports SolbeLia.ObveVik.Activities.Api
Imports SolbeLia.Library

Namespace SolbeLia.ObveVik

    Public Class VariableColumnPresenter
        Inherits ValueColumnPresenter


        Private ReadOnly _columnId As String

        ''' <summary>
        ''' Chooses where the variable getter looks for a value: the row itself, its first parent,
        ''' or up the parent chain. It is read only inside the closure built by CreateGetter.
        ''' </summary>
        Private ReadOnly _readValueFrom As ReadValueFrom

        ''' <summary>
        ''' Only used when the column has no variable. It picks the getter branch, and SetValue acts
        ''' on it only for RowNumber.
        ''' </summary>
        Private ReadOnly _itemProperty As ItemProperty?

        ''' <summary>
        ''' Nothing means unsorted. The sort command cycles Nothing, then Ascending, then
        ''' Descending, then back to Nothing.
        ''' </summary>
        Private _sortDirection As ListSortDirection?

        ''' <summary>
        ''' WithEvents lets the Handles clauses below attach the Executed handlers to these command
        ''' instances.
        ''' </summary>
        Private WithEvents _toggleValueSource As SimpleCommand
        Private WithEvents _cycleSortDirectionCommand As SimpleCommand

        ''' <summary>
        ''' Built once in the constructor. It captures _variableId and _readValueFrom, which are
        ''' both ReadOnly, so it never needs rebuilding.
        ''' </summary>
        Private _getter As Func(Of ItemItemPresenter, Object)

        ''' <summary>
        ''' Starts as Default. The constructor pins it to CatalogDefault when the variable's primary
        ''' target has no parameter path.
        ''' </summary>
        Private _variableSource As VariableValueSource = VariableValueSource.Default

        Public Sub New(grid As TableViewGridPresenter, columnDefinition As VariableColumnSection)
            MyBase.New(grid)
            Me._columnId = columnDefinition.Id
            _columnDefinition = columnDefinition
            _itemProperty = columnDefinition.ItemProperty
            Me._readValueFrom = Me._columnDefinition.ReadValueFrom
            ' A column with no variable gets an empty id, which makes CreateGetter fall back to
            ' the item property.
            If Me._columnDefinition.Variable Is Nothing Then
                Me._variableId = String.Empty
            Else
                Me._variableId = Me._columnDefinition.Variable.Id
            End If

            Me._toggleValueSource = New SimpleCommand(Me.ServiceContainer, Nothing) With {
                    .CanExecute = True
                }

            Me._cycleSortDirectionCommand = New SimpleCommand(Me.ServiceContainer, Nothing) With {
                    .CanExecute = True
                }

            ' With no parameter path to toggle between, the toggle command is disabled and the
            ' source stays fixed at CatalogDefault. This line dereferences PrimaryTarget without a
            ' null check.
            If Me._columnDefinition.Variable IsNot Nothing AndAlso String.IsNullOrEmpty(columnDefinition.Variable.PrimaryTarget.ParameterPath) Then
                Me._toggleValueSource.IsEnabled = False
                _variableSource = VariableValueSource.CatalogDefault
            End If

            Me._getter = Me.CreateGetter()
        End Sub

        Public ReadOnly Property SortDirection As ListSortDirection?
            Get
                Return Me._sortDirection
            End Get
        End Property

        Public ReadOnly Property ToggleValueSource As SimpleCommand
            Get
                Return Me._toggleValueSource
            End Get
        End Property

        Public ReadOnly Property CycleSortDirectionCommand As SimpleCommand
            Get
                Return Me._cycleSortDirectionCommand
            End Get
        End Property


        Public Property ValueSource As VariableValueSource
            Get
                Return Me._variableSource

            End Get
            Set(value As VariableValueSource)
                ' Assigning the current value is a no-op, so listeners only hear about real
                ' changes.
                If Me._variableSource <> value Then
                    Me._variableSource = value
                    Me.OnValueSourceChanged(EventArgs.Empty)
                End If
            End Set
        End Property

        Public Event ValueSourceChanged As EventHandler

        ''' <summary>
        ''' The custom event fires before PropertyChanged, so ValueSourceChanged handlers see the
        ''' new value first.
        ''' </summary>
        Protected Overridable Sub OnValueSourceChanged(e As EventArgs)
            RaiseEvent ValueSourceChanged(Me, e)
            Me.OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ValueSource)))
        End Sub

        Private ReadOnly _columnDefinition As VariableColumnSection

        Public ReadOnly Property ColumnDefinition As VariableColumnSection
            Get
                Return Me._columnDefinition
            End Get
        End Property


        Public Overrides ReadOnly Property Id As String
            Get
                Return Me._columnId
            End Get
        End Property

        ''' <summary>
        ''' Resolution order is the explicit Header, then the variable's name, then the enum name of
        ''' the item property, then an empty string. For example, with no header, no variable and
        ''' ItemProperty FileName, the result is "FileName".
        ''' </summary>
        Public Overrides ReadOnly Property Name As String
            Get
                Dim header As String

                If String.IsNullOrEmpty(Me._columnDefinition.Header) Then
                    If Me._columnDefinition.Variable Is Nothing Then
                        If Me._columnDefinition.ItemProperty.HasValue Then
                            header = System.Enum.GetName(GetType(ItemProperty), Me._columnDefinition.ItemProperty.Value)
                        Else
                            header = String.Empty
                        End If
                    Else
                        header = Me._columnDefinition.Variable.Name
                    End If
                Else
                    header = Me._columnDefinition.Header
                End If

                Return header
            End Get
        End Property

        ''' <summary>
        ''' A column is read-only if its definition says so or it has no variable, so item-property
        ''' columns count as read-only. Otherwise it defers to the variable's own flag.
        ''' </summary>
        Public Overridable ReadOnly Property IsReadOnly As Boolean
            Get
                If Me._columnDefinition.IsReadOnly Then
                    Return True
                ElseIf Me._columnDefinition.Variable Is Nothing Then
                    Return True
                Else
                    Return ColumnDefinition.Variable.IsReadOnly
                End If
            End Get
        End Property

        Private ReadOnly _variableId As String
        Public ReadOnly Property VariableId As String
            Get
                Return _variableId
            End Get
        End Property

        ''' <summary>
        ''' Dereferences Variable without a check, so it is only usable on columns whose VariableId
        ''' is non-empty.
        ''' </summary>
        Public ReadOnly Property VariableTargetPath As String
            Get
                Return ColumnDefinition.Variable.PrimaryTarget.ParameterPath
            End Get
        End Property

        ''' <summary>
        ''' Runs when the toggle command executes and advances ValueSource to the next enum value.
        ''' </summary>
        Private Sub _toggleValueSource_Executed(sender As Object, e As EventArgs) Handles _toggleValueSource.Executed

            ' This matches the disabled state set in the constructor, and toggling does nothing
            ' when there is no variable or no parameter path.
            If Me._columnDefinition.Variable Is Nothing OrElse String.IsNullOrEmpty(Me._columnDefinition.Variable.PrimaryTarget.ParameterPath) Then
                Return
            End If


            ' Enum.GetValues returns the members in order of their underlying values. When the
            ' index runs past the end it wraps to 1, not 0, so the member at index 0 is skipped
            ' once the cycle has left it. For example, with three members and the current one at
            ' index 2, nextIndex becomes 3, which equals Count, so it resets to 1.
            Dim allValues As New ArrayList(System.Enum.GetValues(GetType(VariableValueSource)))
            Dim nextIndex As Integer = allValues.IndexOf(ValueSource) + 1
            If nextIndex = allValues.Count Then
                nextIndex = 1
            End If
            ValueSource = CType(allValues.Item(nextIndex), VariableValueSource)
        End Sub

        Private Sub _cycleSortDirection_Executed(sender As Object, e As EventArgs) Handles _cycleSortDirectionCommand.Executed


            ' Commits a pending cell edit first, so the collection view is not re-sorted while a
            ' row is still being edited.
            If Grid.CollectionView.IsEditingItem Then
                Grid.CollectionView.CommitEdit()
            End If


            If Me._sortDirection.HasValue Then
                If Me._sortDirection.Value = ListSortDirection.Descending Then
                    _sortDirection = Nothing
                Else
                    Me._sortDirection = ListSortDirection.Descending
                End If
            Else
                Me._sortDirection = ListSortDirection.Ascending
            End If

            ' Notifies this column's sort indicator before the grid re-sorts using this column.
            Me.OnPropertyChanged(New PropertyChangedEventArgs(NameOf(SortDirection)))
            Grid.ApplySort(Me)

            ' Other columns are cleared after ApplySort, so this only resets their indicators. The
            ' For Each casts every entry in Grid.Columns to VariableColumnPresenter, so an entry
            ' of any other type would throw InvalidCastException.
            For Each presenter As VariableColumnPresenter In Grid.Columns.Values.Except({Me})
                presenter._sortDirection = Nothing
                presenter.OnPropertyChanged(New PropertyChangedEventArgs(NameOf(SortDirection)))
            Next


        End Sub


        ''' <summary>
        ''' The culture's decimal separator is read once, when the caster is created, so a caster
        ''' built earlier keeps the separator that was current at that moment.
        ''' </summary>
        Friend Shared Function CreateVariableCaster() As Func(Of VariableProxy, Object)

            Dim decimalSeparator As String = CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
            Dim altSeparator As Char = "."c

            ' Identity function when the culture already uses "." as its separator. Otherwise
            ' every "." is replaced by the culture's separator, so "1.5" becomes "1,5" in a
            ' comma-decimal culture, and CDbl then reads it as 1.5.
            Dim replaceWithDecimalSeparator As Func(Of String, String) = Function(s As String) s

            If altSeparator <> decimalSeparator Then
                replaceWithDecimalSeparator =
                    Function(s As String)
                        If s Is Nothing Then
                            Return s
                        Else
                            Return s.Replace(altSeparator, decimalSeparator)
                        End If
                    End Function
            End If


            Return Function(vp As VariableProxy)
                       ' A disposed proxy yields Nothing, which differs from the empty string the
                       ' getter returns when no proxy exists.
                       If vp.IsDisposed Then
                           Return Nothing
                       Else
                           Dim value As String = vp.Value
                           Select Case vp.Definition.DataType
                               Case VariableDataType.String
                                   Return value
                               Case VariableDataType.Real
                                   value = replaceWithDecimalSeparator(value)
                                   ' Strings that are not numeric are returned unchanged, so a
                                   ' Real column can mix numbers and text, which affects sorting.
                                   If Expressions.IsNumeric(value) Then
                                       Return CDbl(value)
                                   Else
                                       Return value
                                   End If
                               Case VariableDataType.Integer
                                   value = replaceWithDecimalSeparator(value)
                                   If Expressions.IsNumeric(value) Then
                                       ' CInt on a string rounds half to even, so "2.5" gives 2
                                       ' and "3.5" gives 4. A numeric string outside the Integer
                                       ' range throws OverflowException.
                                       Return CInt(value)
                                   Else
                                       Return value
                                   End If
                               Case Else
                                   Return value
                           End Select
                       End If
                   End Function

        End Function

        ''' <summary>
        ''' Picks one closure per column at construction time, so there is no per-cell branching on
        ''' the column's configuration.
        ''' </summary>
        Private Function CreateGetter() As Func(Of ItemItemPresenter, Object)

            Dim columnVariableId As String = Me.VariableId
            Dim caster As Func(Of VariableProxy, Object) = CreateVariableCaster()

            Dim getter As Func(Of ItemItemPresenter, Object)

            If String.IsNullOrEmpty(columnVariableId) Then

                If Me._columnDefinition.ItemProperty.HasValue Then

                    Select Case Me._columnDefinition.ItemProperty.Value
                        Case ItemProperty.ItemId
                            getter = Function(ip) ip.Item.Id
                        Case ItemProperty.RowNumber
                            getter = Function(ip) ip.RowNumber
                        Case ItemProperty.FileName
                            getter = Function(ip) ip.Item.InternalBomRow.FileName
                        Case ItemProperty.FileLocation
                            ' Shows only the folder part of the item's full path, not the file
                            ' name.
                            getter = Function(ip) Path.GetDirectoryName(ip.Item.InternalBomRow.FullPath)
                        Case ItemProperty.ConfigurationName
                            getter = Function(ip) ip.Item.InternalBomRow.ConfigurationName
                        Case ItemProperty.FeatureName
                            getter = Function(ip) ip.Item.InternalBomRow.FeatureName
                        Case ItemProperty.FullName
                            getter = Function(ip) ip.Item.InternalBomRow.FullPath
                        Case ItemProperty.DisplayName
                            getter = Function(ip) ip.Item.DefinitionName
                        Case ItemProperty.Level
                            getter = Function(ip) ip.Level
                        Case ItemProperty.Position
                            getter = Function(ip) ip.Item.Position
                        Case ItemProperty.ItemPosition
                            ' Gives the row's 1-based position among its siblings. For example, a
                            ' row at IndexOf 2 under its parent gives 3, and a row with no parent
                            ' gives 1.
                            getter = Function(ip)
                                         Dim row As BomRow = ip.Item.InternalBomRow
                                         If row.Parent Is Nothing Then
                                             Return 1
                                         End If

                                         Return row.Parent.IndexOf(row) + 1
                                     End Function
                        Case ItemProperty.FriendlyPositionRootLevelEmpty
                            getter = Function(ip) ip.EmptyRootLevelFormattedPosition
                        Case ItemProperty.FriendlyPosition
                            getter = Function(ip) ip.FormattedPosition
                        Case ItemProperty.Count
                            getter = Function(ip) ip.Item.Count
                        Case ItemProperty.QuantityPerParent
                            getter = Function(ip) ip.Item.Quantity
                        Case ItemProperty.QuantityPerItem
                            getter = Function(ip) ip.Item.QuantityPerItem
                        Case ItemProperty.TotalCount
                            getter = Function(ip) ip.Item.TotalCount
                        Case ItemProperty.TotalQuantity
                            getter = Function(ip) ip.Item.TotalQuantity
                        Case ItemProperty.Preview
                            getter = Function(ip) ip.GetPreviewBitmapBytes()
                        ' Any property not listed here shows as an empty string.
                        Case Else
                            getter = Function(ip) String.Empty
                    End Select

                Else
                    getter = Function(ip) String.Empty

                End If


            Else
                ' Behaviour by mode: SourceItem reads only the row's own variable, even if empty.
                ' SourceItemHierarchyWithValue uses the row's value if non-empty, else walks up to
                ' the first ancestor with a non-empty value. ParentItem reads only the first
                ' parent, even if empty. Any other mode skips the row itself and walks ancestors
                ' for the first non-empty value.
                getter = Function(ip)

                             Do
                                 ' Logs on every loop iteration, so each cell read can write
                                 ' several trace lines.
                                 Trace.TraceInformation("Reading variable value")

                                 If Me._readValueFrom = ReadValueFrom.SourceItem Then

                                     Dim vp As VariableProxy = ip.Variable(Me._variableId)
                                     If vp Is Nothing Then
                                         Return String.Empty
                                     Else
                                         Return caster(vp)
                                     End If
                                 End If

                                 If Me._readValueFrom = ReadValueFrom.SourceItemHierarchyWithValue Then
                                     Dim vp0 As VariableProxy = ip.Variable(Me._variableId)
                                     If vp0 IsNot Nothing AndAlso Not String.IsNullOrEmpty(vp0.Value) Then
                                         Return caster(vp0)
                                     End If
                                 End If

                                 Dim eParent As IEnumerator(Of TableViewItemPresenter) = Me.Grid.FindParents(ip).GetEnumerator

                                 ' The second element yielded by FindParents is taken as the next
                                 ' item to inspect. If there are fewer than two elements, the walk
                                 ' ends with an empty string.
                                 If Not eParent.MoveNext OrElse Not eParent.MoveNext Then
                                     Exit Do
                                 End If

                                 'parent before this
                                 ip = TryCast(eParent.Current, ItemItemPresenter)
                                 ' A parent that is not an item row ends the walk.
                                 If ip Is Nothing Then
                                     Exit Do
                                 End If

                                 If Me._readValueFrom = ReadValueFrom.ParentItem Then
                                     Dim vp1 As VariableProxy = ip.Variable(Me._variableId)
                                     If vp1 Is Nothing Then
                                         Return String.Empty
                                     End If
                                     Return caster(vp1)
                                 End If

                                 ' In hierarchy modes an ancestor counts only if its value is
                                 ' non-empty. Otherwise the loop repeats from that ancestor.
                                 Dim vp2 As VariableProxy = ip.Variable(Me._variableId)
                                 If vp2 IsNot Nothing AndAlso Not String.IsNullOrEmpty(vp2.Value) Then
                                     Return caster(vp2)
                                 End If

                             Loop While ip IsNot Nothing

                             ' Reached when no ancestor supplies a non-empty value.
                             Return String.Empty

                         End Function
            End If

            Return getter
        End Function

        ''' <summary>
        ''' Rows that are not item rows get Nothing instead of calling the getter.
        ''' </summary>
        Friend Overrides Function GetValue(tableItem As TableViewItemPresenter) As Object

            Dim ip As ItemItemPresenter = TryCast(tableItem, ItemItemPresenter)
            If ip Is Nothing Then
                Return Nothing
            Else
                Return Me._getter(ip)
            End If

        End Function

        ''' <summary>
        ''' Writes the value back to a row. Non-item rows are ignored.
        ''' </summary>
        Friend Overrides Sub SetValue(tableItem As TableViewItemPresenter, value As Object)
            Dim ip As ItemItemPresenter = TryCast(tableItem, ItemItemPresenter)
            If ip Is Nothing Then
                Return
            End If
            Dim columnVariableId As String = Me.VariableId
            If String.IsNullOrEmpty(columnVariableId) Then

                ' Select Case on the nullable property: when it is Nothing, no case matches, so
                ' the Case Else path returns.
                Select Case Me._itemProperty
                    Case ItemProperty.RowNumber
                        tableItem.RowNumber = CInt(value)
                    Case Else
                        Return
                End Select

            End If

            ' Writes through ip.Item, while the getter reads through ip.Variable.
            Dim vp As VariableProxy = ip.Item(columnVariableId)
            If vp IsNot Nothing Then
                ' CStr formats with the current culture, so in a comma-decimal culture the Double
                ' 1.5 is stored as "1,5"; the "." to separator swap is not reversed here.
                vp.Value = CStr(value)
            End If

        End Sub

    End Class

End Namespace
