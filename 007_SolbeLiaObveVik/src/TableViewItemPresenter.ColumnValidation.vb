Imports System.ComponentModel

Namespace SolbeLia.ObveVik
Partial Public MustInherit Class TableViewItemPresenter

    ''' <summary>
    ''' Column 37, with the same pattern as ColumnValidationMessage0.
    ''' </summary>
    Public ReadOnly Property ColumnValidationMessage37 As String
        Get
            If _columnValidationTask(37) IsNot Nothing Then Return Nothing
            If _columnValidationMessages(37) Is Nothing Then
                _columnValidationTask(37) = RequestUpdateValidation(37, Sub(level, message)
                                                                            _columnValidationTask(37) = Nothing
                                                                            If Not Nullable.Equals(Of ValidationLevel)(_columnValidationLevels(37), level) Then
                                                                                _columnValidationLevels(37) = level
                                                                                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ColumnValidationLevel37)))
                                                                                OnPropertyChanged("IsColValid37")
                                                                            End If
                                                                            If _columnValidationMessages(37) <> message Then
                                                                                _columnValidationMessages(37) = message
                                                                                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ColumnValidationMessage37)))
                                                                            End If
                                                                        End Sub)
            End If
            Return _columnValidationMessages(37)
        End Get
    End Property

    ''' <summary>
    ''' Column 38, with the same pattern as ColumnValidationMessage0.
    ''' </summary>
    Public ReadOnly Property ColumnValidationMessage38 As String
        Get
            If _columnValidationTask(38) IsNot Nothing Then Return Nothing
            If _columnValidationMessages(38) Is Nothing Then
                _columnValidationTask(38) = RequestUpdateValidation(38, Sub(level, message)
                                                                            _columnValidationTask(38) = Nothing
                                                                            If Not Nullable.Equals(Of ValidationLevel)(_columnValidationLevels(38), level) Then
                                                                                _columnValidationLevels(38) = level
                                                                                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ColumnValidationLevel38)))
                                                                                OnPropertyChanged("IsColValid38")
                                                                            End If
                                                                            If _columnValidationMessages(38) <> message Then
                                                                                _columnValidationMessages(38) = message
                                                                                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ColumnValidationMessage38)))
                                                                            End If
                                                                        End Sub)
            End If
            Return _columnValidationMessages(38)
        End Get
    End Property

    ''' <summary>
    ''' Column 39, with the same pattern as ColumnValidationMessage0.
    ''' </summary>
    Public ReadOnly Property ColumnValidationMessage39 As String
        Get
            If _columnValidationTask(39) IsNot Nothing Then Return Nothing
            If _columnValidationMessages(39) Is Nothing Then
                _columnValidationTask(39) = RequestUpdateValidation(39, Sub(level, message)
                                                                            _columnValidationTask(39) = Nothing
                                                                            If Not Nullable.Equals(Of ValidationLevel)(_columnValidationLevels(39), level) Then
                                                                                _columnValidationLevels(39) = level
                                                                                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ColumnValidationLevel39)))
                                                                                OnPropertyChanged("IsColValid39")
                                                                            End If
                                                                            If _columnValidationMessages(39) <> message Then
                                                                                _columnValidationMessages(39) = message
                                                                                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ColumnValidationMessage39)))
                                                                            End If
                                                                        End Sub)
            End If
            Return _columnValidationMessages(39)
        End Get
    End Property

    ''' <summary>
    ''' Column 40, with the same pattern as ColumnValidationMessage0.
    ''' </summary>
    Public ReadOnly Property ColumnValidationMessage40 As String
        Get
            If _columnValidationTask(40) IsNot Nothing Then Return Nothing
            If _columnValidationMessages(40) Is Nothing Then
                _columnValidationTask(40) = RequestUpdateValidation(40, Sub(level, message)
                                                                            _columnValidationTask(40) = Nothing
                                                                            If Not Nullable.Equals(Of ValidationLevel)(_columnValidationLevels(40), level) Then
                                                                                _columnValidationLevels(40) = level
                                                                                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ColumnValidationLevel40)))
                                                                                OnPropertyChanged("IsColValid40")
                                                                            End If
                                                                            If _columnValidationMessages(40) <> message Then
                                                                                _columnValidationMessages(40) = message
                                                                                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ColumnValidationMessage40)))
                                                                            End If
                                                                        End Sub)
            End If
            Return _columnValidationMessages(40)
        End Get
    End Property

    ''' <summary>
    ''' Column 41, with the same pattern as ColumnValidationMessage0.
    ''' </summary>
    Public ReadOnly Property ColumnValidationMessage41 As String
        Get
            If _columnValidationTask(41) IsNot Nothing Then Return Nothing
            If _columnValidationMessages(41) Is Nothing Then
                _columnValidationTask(41) = RequestUpdateValidation(41, Sub(level, message)
                                                                            _columnValidationTask(41) = Nothing
                                                                            If Not Nullable.Equals(Of ValidationLevel)(_columnValidationLevels(41), level) Then
                                                                                _columnValidationLevels(41) = level
                                                                                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ColumnValidationLevel41)))
                                                                                OnPropertyChanged("IsColValid41")
                                                                            End If
                                                                            If _columnValidationMessages(41) <> message Then
                                                                                _columnValidationMessages(41) = message
                                                                                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ColumnValidationMessage41)))
                                                                            End If
                                                                        End Sub)
            End If
            Return _columnValidationMessages(41)
        End Get
    End Property

    ''' <summary>
    ''' Column 42, with the same pattern as ColumnValidationMessage0.
    ''' </summary>
    Public ReadOnly Property ColumnValidationMessage42 As String
        Get
            If _columnValidationTask(42) IsNot Nothing Then Return Nothing
            If _columnValidationMessages(42) Is Nothing Then
                _columnValidationTask(42) = RequestUpdateValidation(42, Sub(level, message)
                                                                            _columnValidationTask(42) = Nothing
                                                                            If Not Nullable.Equals(Of ValidationLevel)(_columnValidationLevels(42), level) Then
                                                                                _columnValidationLevels(42) = level
                                                                                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ColumnValidationLevel42)))
                                                                                OnPropertyChanged("IsColValid42")
                                                                            End If
                                                                            If _columnValidationMessages(42) <> message Then
                                                                                _columnValidationMessages(42) = message
                                                                                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ColumnValidationMessage42)))
                                                                            End If
                                                                        End Sub)
            End If
            Return _columnValidationMessages(42)
        End Get
    End Property

    ''' <summary>
    ''' Column 43, with the same pattern as ColumnValidationMessage0.
    ''' </summary>
    Public ReadOnly Property ColumnValidationMessage43 As String
        Get
            If _columnValidationTask(43) IsNot Nothing Then Return Nothing
            If _columnValidationMessages(43) Is Nothing Then
                _columnValidationTask(43) = RequestUpdateValidation(43, Sub(level, message)
                                                                            _columnValidationTask(43) = Nothing
                                                                            If Not Nullable.Equals(Of ValidationLevel)(_columnValidationLevels(43), level) Then
                                                                                _columnValidationLevels(43) = level
                                                                                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ColumnValidationLevel43)))
                                                                                OnPropertyChanged("IsColValid43")
                                                                            End If
                                                                            If _columnValidationMessages(43) <> message Then
                                                                                _columnValidationMessages(43) = message
                                                                                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ColumnValidationMessage43)))
                                                                            End If
                                                                        End Sub)
            End If
            Return _columnValidationMessages(43)
        End Get
    End Property

    ''' <summary>
    ''' Column 44, with the same pattern as ColumnValidationMessage0.
    ''' </summary>
    Public ReadOnly Property ColumnValidationMessage44 As String
        Get
            If _columnValidationTask(44) IsNot Nothing Then Return Nothing
            If _columnValidationMessages(44) Is Nothing Then
                _columnValidationTask(44) = RequestUpdateValidation(44, Sub(level, message)
                                                                            _columnValidationTask(44) = Nothing
                                                                            If Not Nullable.Equals(Of ValidationLevel)(_columnValidationLevels(44), level) Then
                                                                                _columnValidationLevels(44) = level
                                                                                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ColumnValidationLevel44)))
                                                                                OnPropertyChanged("IsColValid44")
                                                                            End If
                                                                            If _columnValidationMessages(44) <> message Then
                                                                                _columnValidationMessages(44) = message
                                                                                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ColumnValidationMessage44)))
                                                                            End If
                                                                        End Sub)
            End If
            Return _columnValidationMessages(44)
        End Get
    End Property

    ''' <summary>
    ''' Column 45, with the same pattern as ColumnValidationMessage0.
    ''' </summary>
    Public ReadOnly Property ColumnValidationMessage45 As String
        Get
            If _columnValidationTask(45) IsNot Nothing Then Return Nothing
            If _columnValidationMessages(45) Is Nothing Then
                _columnValidationTask(45) = RequestUpdateValidation(45, Sub(level, message)
                                                                            _columnValidationTask(45) = Nothing
                                                                            If Not Nullable.Equals(Of ValidationLevel)(_columnValidationLevels(45), level) Then
                                                                                _columnValidationLevels(45) = level
                                                                                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ColumnValidationLevel45)))
                                                                                OnPropertyChanged("IsColValid45")
                                                                            End If
                                                                            If _columnValidationMessages(45) <> message Then
                                                                                _columnValidationMessages(45) = message
                                                                                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ColumnValidationMessage45)))
                                                                            End If
                                                                        End Sub)
            End If
            Return _columnValidationMessages(45)
        End Get
    End Property

    ''' <summary>
    ''' Column 46, with the same pattern as ColumnValidationMessage0.
    ''' </summary>
    Public ReadOnly Property ColumnValidationMessage46 As String
        Get
            If _columnValidationTask(46) IsNot Nothing Then Return Nothing
            If _columnValidationMessages(46) Is Nothing Then
                _columnValidationTask(46) = RequestUpdateValidation(46, Sub(level, message)
                                                                            _columnValidationTask(46) = Nothing
                                                                            If Not Nullable.Equals(Of ValidationLevel)(_columnValidationLevels(46), level) Then
                                                                                _columnValidationLevels(46) = level
                                                                                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ColumnValidationLevel46)))
                                                                                OnPropertyChanged("IsColValid46")
                                                                            End If
                                                                            If _columnValidationMessages(46) <> message Then
                                                                                _columnValidationMessages(46) = message
                                                                                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ColumnValidationMessage46)))
                                                                            End If
                                                                        End Sub)
            End If
            Return _columnValidationMessages(46)
        End Get
    End Property

    ''' <summary>
    ''' Column 47, with the same pattern as ColumnValidationMessage0.
    ''' </summary>
    Public ReadOnly Property ColumnValidationMessage47 As String
        Get
            If _columnValidationTask(47) IsNot Nothing Then Return Nothing
            If _columnValidationMessages(47) Is Nothing Then
                _columnValidationTask(47) = RequestUpdateValidation(47, Sub(level, message)
                                                                            _columnValidationTask(47) = Nothing
                                                                            If Not Nullable.Equals(Of ValidationLevel)(_columnValidationLevels(47), level) Then
                                                                                _columnValidationLevels(47) = level
                                                                                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ColumnValidationLevel47)))
                                                                                OnPropertyChanged("IsColValid47")
                                                                            End If
                                                                            If _columnValidationMessages(47) <> message Then
                                                                                _columnValidationMessages(47) = message
                                                                                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ColumnValidationMessage47)))
                                                                            End If
                                                                        End Sub)
            End If
            Return _columnValidationMessages(47)
        End Get
    End Property

    ''' <summary>
    ''' Column 48, with the same pattern as ColumnValidationMessage0.
    ''' </summary>
    Public ReadOnly Property ColumnValidationMessage48 As String
        Get
            If _columnValidationTask(48) IsNot Nothing Then Return Nothing
            If _columnValidationMessages(48) Is Nothing Then
                _columnValidationTask(48) = RequestUpdateValidation(48, Sub(level, message)
                                                                            _columnValidationTask(48) = Nothing
                                                                            If Not Nullable.Equals(Of ValidationLevel)(_columnValidationLevels(48), level) Then
                                                                                _columnValidationLevels(48) = level
                                                                                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ColumnValidationLevel48)))
                                                                                OnPropertyChanged("IsColValid48")
                                                                            End If
                                                                            If _columnValidationMessages(48) <> message Then
                                                                                _columnValidationMessages(48) = message
                                                                                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ColumnValidationMessage48)))
                                                                            End If
                                                                        End Sub)
            End If
            Return _columnValidationMessages(48)
        End Get
    End Property

    ''' <summary>
    ''' Column 49, with the same pattern as ColumnValidationMessage0.
    ''' </summary>
    Public ReadOnly Property ColumnValidationMessage49 As String
        Get
            If _columnValidationTask(49) IsNot Nothing Then Return Nothing
            If _columnValidationMessages(49) Is Nothing Then
                _columnValidationTask(49) = RequestUpdateValidation(49, Sub(level, message)
                                                                            _columnValidationTask(49) = Nothing
                                                                            If Not Nullable.Equals(Of ValidationLevel)(_columnValidationLevels(49), level) Then
                                                                                _columnValidationLevels(49) = level
                                                                                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ColumnValidationLevel49)))
                                                                                OnPropertyChanged("IsColValid49")
                                                                            End If
                                                                            If _columnValidationMessages(49) <> message Then
                                                                                _columnValidationMessages(49) = message
                                                                                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ColumnValidationMessage49)))
                                                                            End If
                                                                        End Sub)
            End If
            Return _columnValidationMessages(49)
        End Get
    End Property

End Class
End Namespace
