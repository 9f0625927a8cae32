''' <summary>
''' Implements an IMultiValueConverter which converts a DataRowView to
''' a collection of indexed (or offset) object values.
''' </summary>
''' <remarks></remarks>
Public Class DataRowMultiValueConverter
    Implements System.Windows.Data.IMultiValueConverter

    Public Sub New()
        ' By default a Nothing row resets the bound values instead of leaving them unchanged.
        ClearDependentValuesOnEmptyValue = True
    End Sub

    Private _clearDependantValuesOnEmptyValue As Boolean
    Public Property ClearDependentValuesOnEmptyValue() As Boolean
        Get
            Return _clearDependantValuesOnEmptyValue
        End Get
        Set(ByVal value As Boolean)
            _clearDependantValuesOnEmptyValue = value
        End Set
    End Property

    Function Convert(values() As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IMultiValueConverter.Convert
        ' Source-to-target conversion is never done. Bindings using this converter only push
        ' values from the target back into the row view.
        Return System.Windows.Data.Binding.DoNothing
    End Function


    ''' <summary>
    ''' The returned array always has one entry per target type, so every bound source gets a
    ''' value or DoNothing.
    ''' </summary>
    Function ConvertBack(value As Object, targetTypes() As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object() Implements System.Windows.Data.IMultiValueConverter.ConvertBack
        ' Creates an array of values from target columns
        ' of a DataRowView, using the supplied 'parameter'
        ' to specify the column offset value.
        ' If a target column does not exist return 
        ' the remaining targetType values as either
        ' Nothing or DoNonthing (depending upon the 
        ' used supplied ClearDependentValuesOnEmptyValue
        ' property
        Dim SourceDataRowView As DataRowView
        Dim Count, ValueIndex, SourceIndex As Integer
        Dim aList As New ArrayList
        Dim SourceValue As Object
        Dim SourceType As Type
        Dim DestinationValue As Object
        If value Is Nothing Then
            ' /////////////////////////////////////////////////////////////
            ' RECEIVED no row view ...
            ' /////////////////////////////////////////////////////////////

            ' /////////////////////////////////////////////////////////////
            ' Return empty values ...
            ' /////////////////////////////////////////////////////////////
            For ValueIndex = 0 To targetTypes.Count - 1
                ' True sends Nothing to each source. False leaves each source untouched.
                If ClearDependentValuesOnEmptyValue Then
                    ' Add as default (reset) values
                    aList.Add(Nothing)
                Else
                    ' Add as Do nothing ...
                    aList.Add(System.Windows.Data.Binding.DoNothing)
                End If

            Next
            ' Return list of values ...
            Return aList.ToArray
        Else
            ' /////////////////////////////////////////////////////////////
            ' Get DataRowView and ColumnOffset value
            ' /////////////////////////////////////////////////////////////
            ' Process the good event data ...
            SourceDataRowView = CType(value, DataRowView)
            ' Calculate offset attribute
            Dim ColumnOffset As Integer = 0
            If Not parameter Is Nothing Then
                ' A string parameter such as "2" converts to 2. A non-numeric parameter makes
                ' ChangeType throw.
                ColumnOffset = System.Convert.ChangeType(parameter, GetType(Integer))
            End If
            ' Check COlumnOffset Values
            Count = SourceDataRowView.DataView.Table.Columns.Count
            ' The offset is clamped to the last column. For example, with 5 columns an offset
            ' of 9 becomes 4, so only the first target gets a column value.
            If ColumnOffset > (Count - 1) Then ColumnOffset = (Count - 1)
            ' /////////////////////////////////////////////////////////////
            ' Iterate source values ...
            ' Uses TargetTypes to get destination values
            ' Adds each converted or unconverted SourceValue
            ' to the destination array and returns it.
            ' /////////////////////////////////////////////////////////////
            For ValueIndex = 0 To targetTypes.Count - 1
                SourceIndex = (ValueIndex + ColumnOffset)
                ' With offset 2, 5 columns and 4 targets, the targets read columns 2, 3 and 4,
                ' and the fourth gets DoNothing.
                If SourceIndex < Count Then
                    ' Get converted SourceValue
                    SourceType = targetTypes(ValueIndex)
                    SourceValue = SourceDataRowView(SourceIndex)
                    ' Convert
                    If SourceType Is Nothing Then
                        ' Do not convert from SourceValue ..
                        ' by adding SourceValue directly ..
                        aList.Add(SourceValue)
                    Else
                        ' Convert SourceValue to DestinationValue ..
                        DestinationValue = System.Windows.Data.Binding.DoNothing
                        Try
                            ' If conversion fails, DoNothing is kept, so only that one source
                            ' is left unchanged and the remaining targets are still processed.
                            DestinationValue = System.Convert.ChangeType(SourceValue, SourceType)
                        Catch ex As Exception
                            ' Data conversion error during Binding
                            SolbeLia.Library.Diagnostics.StructuredTraceSource.Instance.TraceInformation( _
                                String.Format("Failed to convert {0} to {1}", SourceValue, SourceType))
                        End Try
                        ' Add converted DestinationValue ..
                        ' which may be DoNothing if converson fails
                        aList.Add(DestinationValue)
                    End If
                Else
                    ' There are no more VALID source values ...
                    ' Add DO NOTHING (to indicate we have reached end of naming containers available values)
                    aList.Add(Windows.Data.Binding.DoNothing)
                End If
            Next
            ' Return the list
            Return aList.ToArray
        End If
    End Function
End Class
