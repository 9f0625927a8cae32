Imports System.Xml.Linq
Imports SolbeLia.Library.Xml
Imports <xmlns:data="http://www.solbelia.com/Schemas/Data.1.1.0.xsd">

''' <summary>
''' Represents the values to be used as filters on a <see cref="DataView"/>.
''' </summary>
Public Class DataFilter

    Private _columnName As String = String.Empty
    ''' <summary>
    ''' Gets or sets the name of the column to filter by.
    ''' </summary>
    Public Property ColumnName() As String
        Get
            Return _columnName
        End Get
        Set(value As String)
            ' Changing ColumnName raises no event, so a view's RowFilter keeps the old name
            ' until the next value or collection change.
            _columnName = value
        End Set
    End Property
    Private _value As String = String.Empty
    ''' <summary>
    ''' Gets or sets the value to filter on.
    ''' </summary>
    ''' <remarks>
    ''' Must be a string value when XmlSerializing.
    ''' Filtering working on single expression conversions only to string - case where value may be some form of expression may need some handlings.
    ''' </remarks>
    Public Property Value() As String
        Get
            Return _value
        End Get
        Set(value As String)
            ' ValueChanged is raised on every set, even when the value is unchanged, and each
            ' set rebuilds the owning view's RowFilter.
            _value = value
            OnValueChanged(EventArgs.Empty)
        End Set
    End Property

    ''' <summary>
    ''' Event raised when the value of the <see cref="Value"/> property is changed.
    ''' </summary>
    Public Event ValueChanged As EventHandler

    ''' <summary>
    ''' Raises the <see cref="ValueChanged"/> event for providers.
    ''' </summary>
    ''' <param name="e">The <see cref="EventArgs"/> that contains the event data.</param>
    Protected Overridable Sub OnValueChanged(e As EventArgs)
        RaiseEvent ValueChanged(Me, e)
    End Sub

    ''' <summary>
    ''' Converts to a string suitable for use as a <see cref="System.Data.DataView.RowFilter"/>.
    ''' </summary>
    ''' <returns>String with DataColumn filters.</returns>
    Public Overrides Function ToString() As String
        ' Single quotes are doubled for the RowFilter syntax, so O'Brien gives
        ' Name='O''Brien'. A Nothing value becomes ''. The column name is inserted as it
        ' stands.
        Return String.Format("{0}='{1}'", _columnName, If(Value, String.Empty).Replace("'", "''"))
    End Function

    ''' <summary>
    ''' Parses a RowFilter from a given XElement.
    ''' </summary>
    ''' <param name="source">The XElement containing the RowFilter in xaml.</param>
    ''' <returns>DataFilter object parsed from the given XElement.</returns>
    Public Shared Function Parse(source As XElement) As DataFilter
        If source Is Nothing Then
            Throw New ArgumentNullException("source")
        End If
        Dim sourceName = source.Name
        Dim result = <data:DataFilter/>
        ' Only a DataFilter element in the schema namespace is accepted; any other element
        ' throws.
        If sourceName <> result.Name Then
            Throw New InvalidOperationException()
        End If
        Dim filter As New DataFilter
        ' Missing attributes give Nothing. Setting Value here raises ValueChanged before any
        ' handler is attached.
        filter.ColumnName = source.@ColumnRef
        filter.Value = source.@Value
        Return filter
    End Function
    ''' <summary>
    ''' Returns a XElement for this filter containing the column name and the value to filter on.
    ''' </summary>
    ''' <returns>XElement.</returns>
    Public Function ToXml() As XElement

        'Build the xml for this filter.
        Return <data:DataFilter ColumnRef=<%= _columnName %> Value=<%= _value %>/>
    End Function

End Class
