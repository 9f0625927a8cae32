Namespace SolbeLia.ObveVik

  Public Class TemporaryVariable
    Inherits CacheItem

    ''' <summary>
    '''   The id of the variable.
    ''' </summary>
    Private _id As String

    ''' <summary>
    '''   The value of the variable.
    ''' </summary>
    Private _value As String


    ' Is there a value change currently in progress.
    Private _isSettingValue As Boolean = False


    ''' <summary>
    '''   Initialise the variable.
    ''' </summary>
    Public Sub New(id As String, cache As Cache)
      MyBase.New(cache)
      Me._id = id
    End Sub

    Protected Sub New(id As String, cache As Cache, clonedItem As CacheItem)
      MyBase.New(cache, clonedItem)
      Me._id = id
    End Sub

    ''' <summary>
    '''   The cache unique id of the value.
    ''' </summary>
    Public Overrides ReadOnly Property Id As String
      Get
        Return Me._id
      End Get
    End Property

    Public Overrides Function Clone(cache As Cache) As CacheItem
      Return New TemporaryVariable(Me._id, cache, Me)
    End Function

    ''' <summary>
    '''   The native name of the cache item.
    ''' </summary>
    Public Overrides ReadOnly Property Name As String
      Get
        Return Me._id
      End Get
    End Property

    ''' <summary>
    '''   The value of the item.
    ''' </summary>
    Public Overrides Property Value As String
      Get
        Return Me._value
      End Get
      Set(value As String)
        ' This flag is shared with Expression. Any set that arrives while a change notification is
        ' running is dropped, so listeners cannot re-enter either setter.
        If Me._isSettingValue Then Return
        ' VB's string <> treats Nothing and empty as equal, so switching between them raises no
        ' notification.
        If Me._value <> value Then
          'Set the value.
          Me._isSettingValue = True
          Try
            ' The value is stored before notifying so that handlers read the new value.
            Me._value = value
            'Notify the cache item (and hence its parent) of a 'change' in the item.
            Me.NotifyCacheItemChanged(Me)
            Me.Cache.NotifyVariableValueChanged(Me)
          Finally
            ' The flag is cleared in Finally so that a throwing handler does not leave the
            ' variable unable to change.
            Me._isSettingValue = False
          End Try
        End If
      End Set
    End Property

    Private _expression As String

    Public Overrides Property Expression As String
      Get
        Return Me._expression
      End Get
      Set(value As String)
        If Me._isSettingValue Then Return
        If Me._expression <> value Then
          'Set the value.
          Me._isSettingValue = True
          Try
            If Me._expression <> value Then
              Me._expression = value
              'Notify the cache item (and hence its parent) of a 'change' in the item.
              Me.NotifyCacheItemChanged(Me)
              ' An expression change is reported to the cache as a variable value change too.
              Me.Cache.NotifyVariableValueChanged(Me)
            End If
          Finally
            Me._isSettingValue = False
          End Try
        End If
      End Set
    End Property

  End Class

End Namespace
