' Defines a named, typed query parameter and a collection that finds parameters by Id. Id and
' Query have Friend setters, so only code in this assembly ties a parameter to its query. ToXml
' writes the parameter as a data:Parameter element.
Imports System.Collections.ObjectModel
Imports System.Xml.Linq
Imports <xmlns:data="http://www.solbelia.com/Schemas/Data.1.1.0.xsd">

Public Class Parameter

    Public Sub New()

    End Sub

    Private _id As String
    Public Property Id As String
        Get
            Return _id
        End Get
        Friend Set(value As String)
            _id = value
        End Set
    End Property

    Private _name As String
    Public Property Name As String
        Get
            Return _name
        End Get
        Set(value As String)
            _name = value
        End Set
    End Property

    Private _description As String
    Public Property Description As String
        Get
            Return _description
        End Get
        Set(value As String)
            _description = value
        End Set
    End Property

    Private _query As Query
    Public Property Query As Query
        Get
            Return _query
        End Get
        Friend Set(value As Query)
            _query = value
        End Set
    End Property

    Private _value As Object
    Public Property Value As Object
        Get
            Return _value
        End Get
        Set(value As Object)
            ' The check compares references, so a value equal to the current one but held in a
            ' different box is still stored.
            If Not _value Is value Then
                _value = value
            End If
        End Set
    End Property

    Private _dataType As DbType
    Public Property DataType As DbType
        Get
            Return _dataType
        End Get
        Set(value As DbType)
            _dataType = value
        End Set
    End Property


    Private Sub UpdateTable()
        ' Refills only when the query updates automatically. The table is found by Id equal to
        ' Query.TableRef in the query's data source DataSet, and only the first match is filled.
        If Me.Query IsNot Nothing Then
            If Me.Query.UpdateAutomatically Then
                Dim results = From t As DataTable In Me.Query.DataSource.DataSet.Tables Where t.Id = Me.Query.TableRef
                If results.Count > 0 Then
                    Me.Query.FillTable(results.First(), True)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Gets the Xml Element for this parameter.
    ''' </summary>
    Public Function ToXml() As XElement
        ' DataType is written by enum name, e.g. DbType.Int32 gives "Int32". A Nothing Value
        ' leaves that attribute out of the XML literal.
        Dim parameterElement = <data:Parameter Id=<%= Me.Id %> Name=<%= Me.Name %> Description=<%= Me.Description %> DataType=<%= Me.DataType.ToString() %> Value=<%= Me.Value %>/>

        Return parameterElement
    End Function

End Class

Public Class ParameterCollection : Inherits ObservableCollection(Of Parameter)

    Public Sub New()

    End Sub

    Default Public Overloads ReadOnly Property Item(index As String) As Parameter
        Get
            ' Matching is ordinal and case-sensitive. A parameter with no Id never matches, the
            ' first match wins among duplicates, and an unknown Id returns Nothing.
            Dim ps = From p As Parameter In Me.Items Where p.Id IsNot Nothing AndAlso p.Id.Equals(index) Select p
            If ps.Count > 0 Then
                Return ps(0)
            End If
            Return Nothing
        End Get
    End Property

End Class
