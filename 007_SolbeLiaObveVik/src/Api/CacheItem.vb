Imports SolbeLia.UserInterface.API
Imports SolbeLia.Library.Strings

Namespace SolbeLia.ObveVik.Api

    ''' <summary>
    ''' Base for one cached value. It is read lazily from the model, edits are tracked against the
    ''' value first read, and Commit writes them back.
    ''' </summary>
    Public MustInherit Class CacheItem

        Private _cache As Cache
        Private _value As String = Nothing
        Private _isChangingValueByMyself As Boolean = False ' A flag that prevents recursion with the cache item over notifying the cache of property changes; set by the parent cache when changing the value.
        Private _hasBeenRead As Boolean = False ' A flag that is used to determine if the value read from Creo has been established
        Private _originalValue As String = String.Empty

#Region "Required Methods"

        Public MustOverride ReadOnly Property Id As String
        Public MustOverride Function Clone(ByVal cache As Cache) As CacheItem

        Protected Sub New(cache As Cache)
            _cache = cache
        End Sub

        Public ReadOnly Property Cache As Cache
            Get
                Return _cache
            End Get
        End Property

        Public Overridable Property Value As String
            Get
                ' It the item has not yet cached the value yet, then read the 
                ' value and cache it, but do not set HasChanges flag.
                If Not _hasBeenRead Then
                    _value = ReadValue()
                    _hasBeenRead = True
                    _originalValue = _value
                    _isChangingValueByMyself = True
                    Try
                        _cache.NotifyVariableValueChanged(Me)
                    Finally
                        _isChangingValueByMyself = False
                    End Try
                End If
                Return _value
            End Get
            Set(value As String)
                ' Assignments that arrive while this item is already notifying are ignored. That
                ' stops a change cycle through NotifyCacheItemChanged at the item that started it.
                If _isChangingValueByMyself Then Return
                _isChangingValueByMyself = True
                Try
                    ' An unread item first loads its value from the model, so the assignment is
                    ' compared and tracked against the model value.
                    If Not _hasBeenRead Then
                        _value = ReadValue()
                        _hasBeenRead = True
                        _originalValue = _value
                    End If
                    If _value <> value Then
                        _value = value
                        _hasBeenRead = True
                        _cache.NotifyVariableValueChanged(Me)
                    End If
                Finally
                    _isChangingValueByMyself = False
                End Try
            End Set
        End Property

        Public Property OriginalValue As String
            Get
                Return _originalValue
            End Get
            Protected Set(ByVal value As String)
                _originalValue = value
            End Set
        End Property

        Public Overridable ReadOnly Property HasChanges As Boolean
            Get
                ' Uses the same VB comparison, so Nothing and "" count as unchanged.
                Return _originalValue <> _value
            End Get
        End Property

#End Region

        Public Overridable Sub Initialize()
        End Sub

        ''''' Reads from Creo
        Protected Overridable Function ReadValue() As String
            Return String.Empty
        End Function

        ''''' Writes to Creo
        Protected Overridable Sub WriteValue(ByVal value As String)

        End Sub

        ''''' Resets the value to the original value at the time of instantiation
        Public Sub RevertChanges()
            ' Clearing both fields makes HasChanges False, which drops the item from the
            ' uncommitted set. The next read then reloads from the model.
            _value = Nothing
            _originalValue = Nothing
            _value = Nothing
            _originalValue = Nothing
            _hasBeenRead = False
            _cache.NotifyVariableValueChanged(Me)
        End Sub

        Public Sub Commit()
            ' Value is read before writing, so an unread item writes what ReadValue returns.
            ' Afterwards the original equals the value, and the next read reloads from the model.
            WriteValue(Value)
            OriginalValue = Value
            _hasBeenRead = False
            _cache.NotifyVariableValueChanged(Me)
        End Sub

        ''''' Allows a child item to recieve notifications of changes within the cache
        Protected Friend Overridable Sub NotifyCacheItemChanged(ByVal item As CacheItem)
        End Sub

        ''''' Returns the item friendly name for debugging and logging purposes.
        Public Overrides Function ToString() As String
            Return $"{Me.GetType().Name} ({Id}) = {_value}"
        End Function

    End Class

End Namespace
