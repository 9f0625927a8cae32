''' <summary>
''' Defines a fixed set of database connection kinds as shared singleton instances, each a subclass
''' whose ToString gives its stored string form. Parse maps a string back to the matching singleton
''' and falls back to None, so results can be compared by reference. Each instance resolves a
''' localized header at construction through the translation provider taken from the Enterprise
''' Library container. That container must therefore be usable when the shared fields first
''' initialize. AllConnectionTypes builds the display list lazily, with None first.
''' </summary>
Public MustInherit Class DatabaseConnectionType
    Private _header As String
    Public Shared ReadOnly None As New NoneConnectionType()
    Public Shared ReadOnly OleDb As New OleDBConnectionType()
    Public Shared ReadOnly [ODBC] As New ODBCConnectionType()
    Public Shared ReadOnly SqlServer As New SqlServerConnectionType()
    Public Shared ReadOnly Oracle As New OracleConnectionType()

    Shared _allConnectionTypes As DatabaseConnectionType() = Nothing

    Protected Sub New()
        ' The key is built from the runtime subclass name. For OracleConnectionType it ends in
        ' "ConnectionTypes.OracleConnectionType.Header".
        Dim key As String = "Modes.ProfileEditorMode.ProfileSections.RootSection.ListsSection.DatabaseConnectionSection.ConnectionTypes." & Me.GetType().Name & ".Header"
        _header = Translate(key)
    End Sub

    Private Shared Function Translate(path As String) As String
        Dim translateEngine = Microsoft.Practices.EnterpriseLibrary.Common.Configuration.EnterpriseLibraryContainer.Current.GetInstance(Of SolbeLia.Interfaces.Application.ITranslationProvider)()
        Return translateEngine.Translate(path)
    End Function

    Public ReadOnly Property Header As String
        Get
            Return _header
        End Get
    End Property

    Public Shared Function Parse(ByVal value As String) As DatabaseConnectionType
        ' Each case compares against an instance's ToString. Empty input and unknown values both
        ' reach Case Else and return None.
        Select Case value
            Case ODBC.ToString
                Return ODBC
            Case OleDb.ToString
                Return OleDb
            Case SqlServer.ToString
                Return SqlServer
            Case Oracle.ToString
                Return Oracle
            Case Else
                Return None
        End Select
    End Function

    Public Shared ReadOnly Property AllConnectionTypes As IEnumerable(Of DatabaseConnectionType)
        Get
            ' The array is created on first access and the same instance is returned afterwards.
            If _allConnectionTypes Is Nothing Then
                _allConnectionTypes = {None, OleDb, [ODBC], SqlServer, Oracle}
            End If
            Return _allConnectionTypes
        End Get
    End Property
End Class
Public Class NoneConnectionType : Inherits DatabaseConnectionType

    Friend Sub New()
    End Sub

    ''' <summary>
    ''' The empty string is how None is stored, and Parse turns it back into None through its
    ''' fallback.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return String.Empty
    End Function
End Class
Public Class OleDBConnectionType : Inherits DatabaseConnectionType

    Friend Sub New()
    End Sub

    Public Overrides Function ToString() As String
        Return "OleDb"
    End Function
End Class
Public Class ODBCConnectionType : Inherits DatabaseConnectionType

    Friend Sub New()
    End Sub

    Public Overrides Function ToString() As String
        Return "ODBC"
    End Function
End Class
Public Class SqlServerConnectionType : Inherits DatabaseConnectionType

    Friend Sub New()
    End Sub

    Public Overrides Function ToString() As String
        Return "SqlServer"
    End Function
End Class
Public Class OracleConnectionType : Inherits DatabaseConnectionType

    Friend Sub New()
    End Sub

    Public Overrides Function ToString() As String
        Return "Oracle"
    End Function
End Class
