Imports System.ComponentModel
Imports System.Windows
Imports System.Xml
Imports SolbeLia.Library
Imports SolbeLia.Library.Xml
Imports System.Xml.Linq
Imports <xmlns:data="http://www.solbelia.com/Schemas/Data.1.1.0.xsd">

''' <summary>
''' Overrides the default .NET DataSet for the application's needs
''' </summary>
''' <remarks></remarks>
Public Class DataSet
    Inherits System.Data.DataSet
    Implements Global.SolbeLia.Interfaces.Data.IDataSet

#Region "Parsing"


    ''' <summary>
    ''' Accepts only a data:DataSet element in the Data.1.1.0 namespace. Nothing raises
    ''' ArgumentNullException and any other element raises InvalidOperationException. Child
    ''' data:DataTable elements become tables in document order.
    ''' </summary>
    Public Shared Function Parse(ByVal source As XElement) As DataSet

        ' Verify supplied XElement is not EMPTY
        If source Is Nothing Then
            Throw New ArgumentNullException("source")
        End If
        ' Store incoming Name (for verification later)
        Dim oName As XName = source.Name
        ' Create DataSetElement (with xmlns attribute)
        Dim xmlData As XElement = <data:DataSet/>
        ' XName equality compares the namespace as well as the local name, so a DataSet
        ' element with no namespace or a different one is rejected.
        If oName <> xmlData.Name Then
            ' This shoud never happen!
            Throw New InvalidOperationException
        End If

        ' Create DataSet
        Dim newDataSet As New DataSet
        newDataSet.DataSetName = source.@Name

        ' A missing Id attribute yields Nothing here, which replaces the "TempId" default.
        newDataSet.Id = source.@Id
        newDataSet.Description = source.@Description

        ' Import DataTables
        For Each xDataTable As XElement In source.<data:DataTable>
            newDataSet.Tables.Add(DataTable.Parse(xDataTable))
        Next

        ' Return DataSet
        Return newDataSet

    End Function

    ''' <summary>
    ''' Writes Id, Name and Description as attributes, with one child element per exported
    ''' table.
    ''' </summary>
    Public Function ToXml() As XElement

        ' Create DataSetElement
        ' (with DataSet Attributes and NameSpace Attributes)
        Dim xmlData As XElement = <data:DataSet Id=<%= Me.Id %> Name=<%= Me.DataSetName %> Description=<%= Me.Description %>/>

        ' Export Tables (as DataTables)
        For Each dt As System.Data.DataTable In Me.Tables
            ' Even though this is a DataSet
            ' we may contain data as DataTable objects
            ' which we should not export (beacuase they cannot be imported or exported without custom
            ' import/export methods.
            If dt.GetType.Equals(GetType(DataTable)) Then
                ' Only tables whose exact runtime type is SolbeLia.Data.DataTable get here, so
                ' plain System.Data.DataTable instances and subclasses are left out of the
                ' XML.
                xmlData.Add(CType(dt, SolbeLia.Data.DataTable).ToXml)
            End If
        Next

        ' Clean up redundant NameSpace Declarations ...
        SolbeLia.Library.Xml.XmlProcessor.RemoveNamespaceDeclarations(xmlData)

        ' Return 
        Return xmlData
    End Function

#End Region ' Parsing

#Region "Properties"

    ''' <summary>
    ''' Stays "TempId" until it is assigned or Parse overwrites it.
    ''' </summary>
    Private _id As String = "TempId"
    Public Property Id As String
        Get
            Return _id
        End Get
        Set(ByVal value As String)
            _id = value
        End Set
    End Property
    Private _description As String
    Public Property Description As String
        Get
            Return _description
        End Get
        Set(ByVal value As String)
            _description = value
        End Set
    End Property

#End Region

#Region "Construct"

    Public Sub New()
        ' Subscribing here means every table added later, including those added by Parse, gets
        ' the NeedsUpdate relay attached.
        AddHandler Tables.CollectionChanged, AddressOf TablesChangedHandler
    End Sub

#End Region

#Region "Update"

    ''' <summary>
    ''' Only raises NeedsUpdate. A handler must do the actual refresh, and with no subscribers
    ''' nothing happens.
    ''' </summary>
    Public Sub Update(ByVal fillData As Boolean)
        ' Raise UpdateEvent
        OnNeedsUpdate(New DataSetEventArgs(Me, fillData))
    End Sub
    ''' <summary>
    ''' FillData defaults to True in the event data.
    ''' </summary>
    Public Sub Update()
        ' Raise UpdateEvent
        OnNeedsUpdate(New DataSetEventArgs(Me))
    End Sub

#End Region

#Region "EventHandlers"

    Private Sub TableNeedsUpdateHandler(sender As Object, e As TableEventArgs)
        ' Relay Table events to Self
        OnTableNeedsUpdate(e)
    End Sub

    Private Sub TablesChangedHandler(sender As Object, e As CollectionChangeEventArgs)
        ' Attaches or detaches the NeedsUpdate relay as necessary
        Select Case e.Action
            Case System.ComponentModel.CollectionChangeAction.Add
                ' Note: DataTable.NeedsUpdate event is raised when DataTable.Update is called
                If e.Element.GetType Is GetType(DataTable) Then
                    AddHandler CType(e.Element, DataTable).NeedsUpdate, AddressOf TableNeedsUpdateHandler
                End If
            Case System.ComponentModel.CollectionChangeAction.Remove
                If e.Element.GetType Is GetType(DataTable) Then
                    ' Detaching on removal stops a removed table from still raising
                    ' TableNeedsUpdate through this set.
                    RemoveHandler CType(e.Element, DataTable).NeedsUpdate, AddressOf TableNeedsUpdateHandler
                End If
        End Select
    End Sub

#End Region

#Region "Indexers"

    ''' <summary>
    ''' Tries the table name first and then the Id. The first Id match wins, and the result is
    ''' Nothing when neither matches.
    ''' </summary>
    Default Public ReadOnly Property TableByTableNameOrId(ByVal tableNameOrId As String) As System.Data.DataTable
        Get
            Dim thisDataTable As System.Data.DataTable = Nothing
            If Me.Tables.Contains(tableNameOrId) Then
                thisDataTable = Me.Tables(tableNameOrId)
            Else
                ' Signal whether or not the DataTable was found
                For Each dt As System.Data.DataTable In Me.Tables
                    ' String.Equals is an ordinal, case-sensitive comparison.
                    If TypeOf dt Is DataTable AndAlso String.Equals(CType(dt, DataTable).Id, tableNameOrId) Then
                        ' DataTable was found ..
                        thisDataTable = dt
                        Exit For
                    End If
                Next
            End If
            Return thisDataTable
        End Get
    End Property

#End Region

#Region "TableNeedsUpdate"

    Public Event TableNeedsUpdate As TableEventHandler
    Protected Overridable Sub OnTableNeedsUpdate(ByVal e As TableEventArgs)
        ' Sender is this DataSet. The originating table is in e.Table.
        RaiseEvent TableNeedsUpdate(Me, e)
    End Sub

#End Region
#Region "NeedsUpdate"

    Public Event NeedsUpdate As DataSetEventHandler
    Protected Overridable Sub OnNeedsUpdate(ByVal e As DataSetEventArgs)
        RaiseEvent NeedsUpdate(Me, e)
    End Sub

#End Region

End Class
