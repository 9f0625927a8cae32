' Exposes the state of a SQL-backed number generator to WPF bindings through dependency
' properties: the XML element that describes the generator, the generator built from it, its
' counters table, the selected counter name, an example output and a flag for whether the database
' exists. Setting SourceElement builds a new generator through the factory, and changing
' CounterName rebuilds it on the same connection string under the new name. Five routed commands
' create or delete the database, open the connection, submit pending LINQ to SQL changes and fetch
' an example number. Every can-execute check needs a generator with a non-empty connection string.
' Setting Counters, CounterName and NumberGenerator re-enters OnPropertyChanged, so the order of
' these assignments decides what gets rebuilt.
Imports SolbeLia.NumberGenerator
Imports System.Windows
Imports SolbeLia.Wpf
Imports System.Data.Linq
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Xml
Imports System

Public Class NumberGeneratorController
    Inherits CommandSink

    ''' <summary>
    ''' Each property is registered against this class, so OnPropertyChanged sees every change to
    ''' it; CounterName and GeneratorOutput default to an empty string and DatabaseExists to False.
    ''' </summary>
    Public Shared ReadOnly SourceElementProperty As DependencyProperty = DependencyProperty.Register("SourceElement", GetType(System.Xml.Linq.XElement), GetType(NumberGeneratorController), New FrameworkPropertyMetadata(Nothing))
    Public Shared ReadOnly NumberGeneratorProperty As DependencyProperty = DependencyProperty.Register("NumberGenerator", GetType(SqlNumberGenerator), GetType(NumberGeneratorController), New FrameworkPropertyMetadata(Nothing))
    Public Shared ReadOnly CountersProperty As DependencyProperty = DependencyProperty.Register("Counters", GetType(Table(Of Counter)), GetType(NumberGeneratorController), New FrameworkPropertyMetadata(Nothing))
    Public Shared ReadOnly CounterNameProperty As DependencyProperty = DependencyProperty.Register("CounterName", GetType(String), GetType(NumberGeneratorController), New FrameworkPropertyMetadata(String.Empty))
    Public Shared ReadOnly GeneratorOutputProperty As DependencyProperty = DependencyProperty.Register("GeneratorOutput", GetType(String), GetType(NumberGeneratorController), New FrameworkPropertyMetadata(String.Empty))
    Public Shared ReadOnly DatabaseExistsProperty As DependencyProperty = DependencyProperty.Register("DatabaseExists", GetType(Boolean), GetType(NumberGeneratorController), New FrameworkPropertyMetadata(False))

    ''' <summary>
    ''' Pairs each of the five routed commands with its execute method and with a can-execute method
    ''' that decides when the command is enabled.
    ''' </summary>
    Public Sub New()

        RegisterCommand(NumberGeneratorControllerCommands.CreateDatabase, AddressOf CreateDatabase, AddressOf CanCreateDatabase)
        RegisterCommand(NumberGeneratorControllerCommands.DeleteDatabase, AddressOf DeleteDatabase, AddressOf CanDeleteDatabase)
        RegisterCommand(NumberGeneratorControllerCommands.SubmitChanges, AddressOf SubmitChanges, AddressOf CanSubmitChanges)
        RegisterCommand(NumberGeneratorControllerCommands.TestGenerator, AddressOf TestGenerator, AddressOf CanTestGenerator)
        RegisterCommand(NumberGeneratorControllerCommands.OpenConnection, AddressOf OpenConnection, AddressOf CanOpenConnection)

    End Sub

    Public Property SourceElement() As System.Xml.Linq.XElement
        <DebuggerStepThrough()> Get
            Return CType(GetValue(SourceElementProperty), XElement)
        End Get
        <DebuggerStepThrough()> Set(ByVal value As XElement)
            SetValue(SourceElementProperty, value)
        End Set
    End Property

    Public Property NumberGenerator() As SqlNumberGenerator
        <DebuggerStepThrough()> Get
            Return CType(GetValue(NumberGeneratorProperty), SqlNumberGenerator)
        End Get
        <DebuggerStepThrough()> Set(ByVal value As SqlNumberGenerator)
            SetValue(NumberGeneratorProperty, value)
        End Set
    End Property

    Public Property Counters() As Table(Of Counter)
        <DebuggerStepThrough()> Get
            Return CType(GetValue(CountersProperty), Table(Of Counter))
        End Get
        <DebuggerStepThrough()> Set(ByVal value As Table(Of Counter))
            SetValue(CountersProperty, value)
        End Set
    End Property

    Public Property CounterName() As String
        <DebuggerStepThrough()> Get
            Return CType(GetValue(CounterNameProperty), String)
        End Get
        <DebuggerStepThrough()> Set(ByVal value As String)
            SetValue(CounterNameProperty, value)
        End Set
    End Property

    Public Property GeneratorOutput() As String
        <DebuggerStepThrough()> Get
            Return CType(GetValue(GeneratorOutputProperty), String)
        End Get
        <DebuggerStepThrough()> Set(ByVal value As String)
            SetValue(GeneratorOutputProperty, value)
        End Set
    End Property

    Public Property DatabaseExists() As Boolean
        <DebuggerStepThrough()> Get
            Return CType(GetValue(DatabaseExistsProperty), Boolean)
        End Get
        <DebuggerStepThrough()> Set(ByVal value As Boolean)
            SetValue(DatabaseExistsProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Enabled only when a generator has both a connection string and a counter name; a generator
    ''' with a connection string but an empty name stays disabled.
    ''' </summary>
    Private Function CanTestGenerator(ByVal parameter As Object) As Boolean

        If NumberGenerator Is Nothing Then Return False

        If String.IsNullOrEmpty(NumberGenerator.ConnectionString) Then Return False

        If String.IsNullOrEmpty(NumberGenerator.CounterName) Then Return False

        Return True

    End Function

    Private Sub TestGenerator(ByVal parameter As Object)

        ' The connection is opened on first use, so testing works before the user opens it
        ' explicitly; a failure here is shown in a message box and leaves GeneratorOutput as it
        ' was.
        Try

            If NumberGenerator.DataContext Is Nothing Then
                OpenConnection(parameter)
            End If

            GeneratorOutput = NumberGenerator.GetExampleNumber()

        Catch ex As Exception
            MsgBox(String.Format("An error occured when getting example number: {0}", ex.Message))
        End Try

    End Sub

    Private Sub SubmitChanges(ByVal parameter As Object)

        ' The assertion runs only in debug builds; CanSubmitChanges is what keeps this command
        ' from running without a data context.
        Debug.Assert(NumberGenerator.DataContext IsNot Nothing)

        NumberGenerator.DataContext.SubmitChanges()

    End Sub

    Private Function CanSubmitChanges(ByVal parameter As Object) As Boolean

        If NumberGenerator Is Nothing Then Return False

        If String.IsNullOrEmpty(NumberGenerator.ConnectionString) Then Return False

        If NumberGenerator.DataContext Is Nothing Then Return False

        With NumberGenerator.DataContext.GetChangeSet()

            ' The command is enabled only while the change set has pending work: one edited and
            ' one added counter give 0 + 1 + 1 = 2, so submit is allowed, while a fresh context
            ' gives 0.
            Return .Deletes.Count + .Updates.Count + .Inserts.Count > 0

        End With

    End Function

    Private Sub CreateDatabase(ByVal parameter As Object)

        With NumberGenerator

            Try

                'make sure the database that we need exists
                .CreateDatabase()

                'open a connection
                .OpenConnection()

                ' The sample counter starts at 0 and steps by 1; read as a .NET composite format,
                ' 'Sample {0:00000}' pads the value to five digits, so 42 would read 'Sample
                ' 00042'.
                Dim counter = New Counter With {.Name = "Sample", _
                                                .Description = "Sample counter", _
                                                .CurrentValue = 0, _
                                                .Increment = 1, _
                                                .LowerBound = 0, _
                                                .ValueFormat = "Sample {0:00000}"}

                'add a sample counter
                .DataContext.Counters.InsertOnSubmit(counter)

                'submit the changes
                .DataContext.SubmitChanges()

                ' Setting Counters re-enters OnPropertyChanged, which copies the generator's
                ' current name into CounterName if the table has rows; the later assignment of
                ' 'Sample' then differs when that name was another one, so the generator is
                ' rebuilt for 'Sample' and reconnected.
                SetValue(CountersProperty, .DataContext.Counters)
                SetValue(DatabaseExistsProperty, True)
                SetValue(GeneratorOutputProperty, String.Empty)

                'make sure that current counter name is the one we just added
                CounterName = counter.Name

            Catch ex As Exception
                ' A failure at any step only shows a message, and properties set earlier in the
                ' block keep their new values.
                MsgBox("Failed to create database: " & ex.Message)
            End Try

        End With

    End Sub

    ''' <summary>
    ''' Create is enabled only while DatabaseExists is False and Delete only while it is True, so
    ''' with a usable generator exactly one of the two is enabled.
    ''' </summary>
    Private Function CanCreateDatabase(ByVal parameter As Object) As Boolean

        If NumberGenerator Is Nothing Then Return False

        If String.IsNullOrEmpty(NumberGenerator.ConnectionString) Then Return False

        Return Not DatabaseExists

    End Function

    Private Sub DeleteDatabase(ByVal parameter As Object)

        Dim result As MsgBoxResult

        ' DefaultButton2 makes No the default, so pressing Enter does not delete; a YesNo box
        ' returns only Yes or No.
        result = MsgBox("Do you really want to delete database?", MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2)

        If result = MsgBoxResult.No Then Return

        Try

            NumberGenerator.DeleteDatabase()
            ' Resetting DatabaseExists after deletion disables Delete and enables Create.
            SetValue(CountersProperty, Nothing)
            SetValue(DatabaseExistsProperty, False)
            SetValue(GeneratorOutputProperty, String.Empty)

        Catch ex As Exception

            MsgBox("Failed to delete database: " & ex.Message)

        End Try

    End Sub

    Private Function CanDeleteDatabase(ByVal parameter As Object) As Boolean

        If NumberGenerator Is Nothing Then Return False

        If String.IsNullOrEmpty(NumberGenerator.ConnectionString) Then Return False

        Return DatabaseExists

    End Function

    Private Sub OpenConnection(ByVal parameter As Object)

        Try

            ' An existing data context is closed before the existence check, so the check and the
            ' later open both start from a closed generator.
            If NumberGenerator.DataContext IsNot Nothing Then
                NumberGenerator.CloseConnection()
            End If

            If NumberGenerator.DatabaseExists Then

                ' Publishing the table re-enters OnPropertyChanged, which selects the generator's
                ' own counter name when the table has rows.
                SetValue(CountersProperty, NumberGenerator.DataContext.Counters)
                SetValue(DatabaseExistsProperty, True)
                SetValue(GeneratorOutputProperty, String.Empty)

            Else

                ' Creation is offered only while a data context is still present; without one, the
                ' controller is reset to the no-database state.
                If NumberGenerator.DataContext IsNot Nothing Then
                    If MsgBox("The specified database was not found." & vbCrLf & " Create the database?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                        CreateDatabase(Nothing)
                    End If
                Else
                    SetValue(CountersProperty, Nothing)
                    SetValue(DatabaseExistsProperty, False)
                    SetValue(GeneratorOutputProperty, String.Empty)
                End If

            End If

        Catch ex As Exception
            ' A failure in the check resets the bound state but does not stop the next block,
            ' which still tries to open the connection.
            SetValue(CountersProperty, Nothing)
            SetValue(DatabaseExistsProperty, False)
            SetValue(GeneratorOutputProperty, String.Empty)
            MsgBox(String.Format("An error occured when connecting to database: {0}", ex.Message))
        End Try

        Try

            ' This open runs on every path, including after a declined creation prompt or a failed
            ' check; if it fails, the bound state is reset again and a second message is shown.
            NumberGenerator.OpenConnection()

        Catch ex As Exception
            SetValue(CountersProperty, Nothing)
            SetValue(DatabaseExistsProperty, False)
            SetValue(GeneratorOutputProperty, String.Empty)
            MsgBox(String.Format("An error occured when connecting to database: {0}", ex.Message))
        End Try

    End Sub

    Private Function CanOpenConnection(ByVal parameter As Object) As Boolean

        If NumberGenerator Is Nothing Then Return False

        If String.IsNullOrEmpty(NumberGenerator.ConnectionString) Then Return False

        Return True
    End Function

    Private Sub NumberGeneratorPropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs)
    End Sub

    Protected Overrides Sub OnPropertyChanged(ByVal e As System.Windows.DependencyPropertyChangedEventArgs)

        MyBase.OnPropertyChanged(e)

        If e.Property Is SourceElementProperty Then
            ' Rebuilding on each SourceElement change keeps the generator in step with the edited
            ' XML.
            UpdateNumberGenerator()
        End If

        If e.Property Is NumberGeneratorProperty Then

            ' The handler moves from the old generator to the new one, so only the current
            ' generator is subscribed; the output is cleared because it came from the previous
            ' generator.
            If e.NewValue IsNot Nothing Then

                With DirectCast(e.NewValue, SqlNumberGenerator)
                    AddHandler .PropertyChanged, AddressOf NumberGeneratorPropertyChanged
                End With

                GeneratorOutput = String.Empty

            End If

            If e.OldValue IsNot Nothing Then
                With DirectCast(e.OldValue, SqlNumberGenerator)
                    RemoveHandler .PropertyChanged, AddressOf NumberGeneratorPropertyChanged
                End With
            End If

        End If

        If e.Property Is CounterNameProperty Then

            Trace.WriteLine(String.Format("CounterName={0}", e.NewValue))

            ' A rebuild needs both a generator and a loaded counters table, so before Counters is
            ' set a name change is only traced. For example, if the generator uses 'Sample', the
            ' new name is 'Orders' and Counters is set, then the connection is closed, an 'Orders'
            ' generator is built and OpenConnection reloads Counters.
            If Not (NumberGenerator Is Nothing) And Not (Counters Is Nothing) Then
                If NumberGenerator.CounterName <> CType(e.NewValue, String) Then
                    ' The generator takes its counter name when it is made, so another name
                    ' means another generator on the same database, connected afresh.
                    NumberGenerator.CloseConnection()
                    ' The connection string is read from the old generator before SetValue
                    ' replaces it; the replacement re-enters this method for the handler swap and
                    ' the output reset.
                    SetValue(NumberGeneratorProperty, New SqlNumberGenerator(NumberGenerator.ConnectionString, CType(e.NewValue, String)))
                    OpenConnection(Nothing)
                End If
            End If

        End If

        If e.Property Is CountersProperty Then

            If e.NewValue IsNot Nothing Then

                ' Copying the generator's own name here makes the CounterName branch find the
                ' names equal and skip the rebuild, which keeps these two branches from looping.
                If Counters.Count > 0 Then
                    CounterName = NumberGenerator.CounterName
                End If

            End If

        End If

    End Sub

    Private Sub UpdateNumberGenerator()

        ' Only an element whose local name is SqlNumberGenerator, in any namespace, yields a
        ' generator; Nothing or any other element clears the generator after closing its
        ' connection.
        If SourceElement Is Nothing OrElse Not SourceElement.Name.LocalName.Equals("SqlNumberGenerator") Then
            If NumberGenerator IsNot Nothing Then NumberGenerator.CloseConnection()
            SetValue(NumberGeneratorProperty, Nothing)
        Else
            ' This calls the controller's own CloseConnection, which also resets Counters,
            ' DatabaseExists and GeneratorOutput before the new generator replaces the old one.
            If NumberGenerator IsNot Nothing Then CloseConnection()
            ' CType throws if the factory returns anything other than a SqlNumberGenerator, and
            ' that exception is not caught here.
            Dim tmp = CType(NumberGeneratorFactory.CreateGenerator(SourceElement, String.Empty), SqlNumberGenerator)
            SetValue(NumberGeneratorProperty, tmp)
        End If

    End Sub

    ''' <summary>
    ''' Lets callers outside the command system run the same logic as the OpenConnection command.
    ''' </summary>
    Public Sub OpenConnection()
        OpenConnection(Nothing)
    End Sub

    Public Sub CloseConnection()

        Try
            NumberGenerator.CloseConnection()
        Catch ex As Exception
            MsgBox(String.Format("An error occured when connecting to database: {0}", ex.Message))
        Finally
            ' Because this runs in Finally, the bound state is reset even when closing throws,
            ' including when there is no generator.
            SetValue(CountersProperty, Nothing)
            SetValue(DatabaseExistsProperty, False)
            SetValue(GeneratorOutputProperty, String.Empty)
        End Try

    End Sub

End Class
