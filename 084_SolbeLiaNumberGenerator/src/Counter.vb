' Maps the counter table for LINQ to SQL. NumberGeneratorDataContext connects to the ObveVik
' database and exposes its Counter rows as a queryable table, and Counter is the entity for one
' row. Every Counter setter raises PropertyChanging before it writes the field and PropertyChanged
' after, and only when the value really differs. That lets the context's change tracker keep the
' original values and write only modified rows when SubmitChanges runs. The column attributes also
' decide which columns are compared for optimistic concurrency on update.
Imports System.Data.Linq
Imports System.Data.Linq.Mapping

''' <summary>
''' The context maps to the database named ObveVik. CreateDatabase builds the dbo.Counter
''' table from the column attributes below.
''' </summary>
<Database(Name:="ObveVik")>
Public Class NumberGeneratorDataContext
    Inherits DataContext

    ''' <summary>
    ''' One mapping source is shared by every context built through the constructors that take no
    ''' mapping source, so each such instance reads the same attribute mapping.
    ''' </summary>
    Shared mappingSource As MappingSource = New AttributeMappingSource()

    Public Sub New()
        ' The default target is the local SQL Express instance with Windows authentication, and
        ' the catalog matches the Database attribute on the class.
        MyBase.New("Data Source=.\SQLEXPRESS;Initial Catalog=ObveVik;Integrated Security=True", mappingSource)
    End Sub

    Public Sub New(ByVal connection As String)
        MyBase.New(connection, mappingSource)
    End Sub

    Public Sub New(ByVal connection As System.Data.IDbConnection)
        MyBase.New(connection, mappingSource)
    End Sub

    Public Sub New(ByVal connection As String, ByVal mappingSource As MappingSource)
        MyBase.New(connection, mappingSource)
    End Sub

    Public Sub New(ByVal connection As System.Data.IDbConnection, ByVal mappingSource As MappingSource)
        MyBase.New(connection, mappingSource)
    End Sub

    Public ReadOnly Property Counters() As Table(Of Counter)
        Get
            ' Queries on this table, such as the lookup by Name in SqlNumberGenerator.GetCounter,
            ' are translated to SQL, and the rows they return are tracked by this context.
            Return Me.GetTable(Of Counter)()
        End Get
    End Property

End Class

<Table(Name:="dbo.Counter")>
Public Class Counter
    Implements System.ComponentModel.INotifyPropertyChanging, System.ComponentModel.INotifyPropertyChanged

#Region "Private Members"
    ''' <summary>
    ''' Stays 0 until the row is inserted. AutoSync.OnInsert then copies the identity value the
    ''' database generated back into this field.
    ''' </summary>
    Private _Id As Integer = 0
    Private _GeneratorId As String
    Private _Description As String
    Private _CounterLowerBound As Long
    Private _CounterUpperBound As Long?
    Private _CounterIncrementSpeed As Long
    Private _CurrentCounterValue As Long
    Private _ValueFormat As String
#End Region

    ''' <summary>
    ''' UpdateCheck.Never keeps the key out of the concurrency check. Every other column uses the
    ''' default check, so a concurrent change to any of them makes SubmitChanges raise
    ''' ChangeConflictException, which SqlNumberGenerator retries on.
    ''' </summary>
    <Column(Storage:="_Id", AutoSync:=AutoSync.OnInsert, DbType:="Int NOT NULL IDENTITY", IsPrimaryKey:=True, IsDbGenerated:=True, UpdateCheck:=UpdateCheck.Never)>
    Public ReadOnly Property Id() As Integer
        Get
            Return Me._Id
        End Get
    End Property

    ''' <summary>
    ''' No Name is given, so the column is called Name after the property even though the storage
    ''' field is _GeneratorId. The UNIQUE and NOT NULL text only takes effect when CreateDatabase
    ''' emits the schema.
    ''' </summary>
    <Column(Storage:="_GeneratorId", DbType:="NVarChar(50) UNIQUE NOT NULL", CanBeNull:=False)>
    Public Property Name() As String
        Get
            Return Me._GeneratorId
        End Get
        Set(ByVal value As String)
            ' A setter given an equal value raises no events, so the row is not marked changed.
            ' The shared String.Equals accepts Nothing on either side.
            If (String.Equals(Me._GeneratorId, value) = False) Then
                Me.SendPropertyChanging()
                Me._GeneratorId = value
                Me.SendPropertyChanged("Name")
            End If
        End Set
    End Property

    <Column(Storage:="_Description", DbType:="NVarChar(250)")>
    Public Property Description() As String
        Get
            Return Me._Description
        End Get
        Set(ByVal value As String)
            If (Not (String.Equals(Me._Description, value))) Then
                Me.SendPropertyChanging()
                Me._Description = value
                Me.SendPropertyChanged("Description")
            End If
        End Set
    End Property

    <Column(Storage:="_CounterLowerBound", DbType:="BigInt NOT NULL")>
    Public Property LowerBound() As Long
        Get
            Return Me._CounterLowerBound
        End Get
        Set(ByVal value As Long)
            If ((Me._CounterLowerBound _
                        = value) _
                        = False) Then
                Me.SendPropertyChanging()
                Me._CounterLowerBound = value
                Me.SendPropertyChanged("LowerBound")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Nothing means the counter has no upper limit, and IncrementValue checks the bound only when
    ''' HasValue is true.
    ''' </summary>
    <Column(Storage:="_CounterUpperBound", DbType:="BigInt")>
    Public Property UpperBound() As Long?
        Get
            Return Me._CounterUpperBound
        End Get
        Set(ByVal value As Long?)
            ' Nullable Equals treats Nothing and Nothing as equal, so setting Nothing twice
            ' notifies only once.
            If (Me._CounterUpperBound.Equals(value) = False) Then
                Me.SendPropertyChanging()
                Me._CounterUpperBound = value
                Me.SendPropertyChanged("UpperBound")
            End If
        End Set
    End Property

    <Column(Storage:="_CounterIncrementSpeed", DbType:="BigInt NOT NULL")>
    Public Property Increment() As Long
        Get
            Return Me._CounterIncrementSpeed
        End Get
        Set(ByVal value As Long)
            If ((Me._CounterIncrementSpeed _
                        = value) _
                        = False) Then
                Me.SendPropertyChanging()
                Me._CounterIncrementSpeed = value
                Me.SendPropertyChanged("Increment")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Holds the last number handed out. IncrementValue overwrites it on every call.
    ''' </summary>
    <Column(Storage:="_CurrentCounterValue", DbType:="BigInt")>
    Public Property CurrentValue() As Long
        Get
            Return Me._CurrentCounterValue
        End Get
        Set(ByVal value As Long)
            If ((Me._CurrentCounterValue _
                        = value) _
                        = False) Then
                Me.SendPropertyChanging()
                Me._CurrentCounterValue = value
                Me.SendPropertyChanged("CurrentValue")
            End If
        End Set
    End Property

    <Column(Storage:="_ValueFormat", DbType:="NVarChar(250)")>
    Public Property ValueFormat() As String
        Get
            Return Me._ValueFormat
        End Get
        Set(ByVal value As String)
            If (Not (String.Equals(Me._ValueFormat, value))) Then
                Me.SendPropertyChanging()
                Me._ValueFormat = value
                Me.SendPropertyChanged("ValueFormat")
            End If
        End Set
    End Property


#Region "INotifyPropertyChanging"
    Public Event PropertyChanging As System.ComponentModel.PropertyChangingEventHandler Implements System.ComponentModel.INotifyPropertyChanging.PropertyChanging

    ''' <summary>
    ''' One args object with an empty property name serves every changing notification, so no
    ''' allocation is made per change.
    ''' </summary>
    Shared emptyChangingEventArgs As _
                New System.ComponentModel.PropertyChangingEventArgs(String.Empty)

    ''' <summary>
    ''' Raised before the field changes, so the LINQ to SQL change tracker can take its copy of the
    ''' original values while they still hold.
    ''' </summary>
    Protected Overridable Sub SendPropertyChanging()
        If ((Not (Me.PropertyChangingEvent) Is Nothing)) Then
            RaiseEvent PropertyChanging(Me, emptyChangingEventArgs)
        End If
    End Sub
#End Region

#Region "INotifyPropertyChanged"
    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Raised after the write, and carries the property name that changed.
    ''' </summary>
    Protected Overridable Sub SendPropertyChanged(ByVal propertyName As String)
        If ((Not (Me.PropertyChangedEvent) Is Nothing)) Then
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End If
    End Sub
#End Region
End Class
