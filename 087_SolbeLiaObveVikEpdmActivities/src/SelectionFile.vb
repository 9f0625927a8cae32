' Workflow activities that look up vault objects, read file variables and prepare and apply batch
' variable updates. The three Selection classes turn an integer id from a command variable into a
' file, user or folder through the vault connection. VaultVariable looks up a vault variable by
' name or id. FileVariableValue reads a variable's value from a file, writes it to the Value
' output, and can pass it to the UseValue delegate. SetBatchUpdateData adds entries to a shared
' list, which a later BatchUpdate sends to the vault in one call, so the list must be filled
' first. When no cancellation is requested, each Execute ends by calling OnCompleted, either
' directly or when the scheduled delegate finishes.
Imports System.Activities
Imports System.Activities.Expressions
Imports System.ComponentModel
Imports Microsoft.VisualBasic.Activities
Imports SolbeLia.ObveVik.Activities
Imports SolbeLia.ObveVik.Activities.Api
Imports SolbeLia.ObveVik.Activities.Designers
Imports SolbeLia.ObveVik.ActivityService.Interfaces
Imports SolbeLia.ObveVik.Profile

''' <summary>
''' Resolves a file, which needs both the file id and a FolderId variable from the same command
''' data.
''' </summary>
<SolbeLia.ObveVik.Activities.Api.ActivityGroupAttribute("Interact with EPDM")>
<CLSCompliant(False)>
Public Class SelectionFile
    Inherits SolbeLia.ObveVik.Epdm.Activities.EpdmSelectionObject(Of IEpdmFile, Integer)

    <Category("Input")>
    <RequiredArgument>
    <Description("Document version to retrieve.")>
    Public Property Version As InArgument(Of Integer) = New InArgument(Of Integer)(New VisualBasicValue(Of Integer) With {.ExpressionText = "0"})

    Public Sub New()
        MyBase.New(CommandVariableType.FileId)
    End Sub


    ''' <summary>
    ''' For example, with FileId 42, a FolderId variable whose value is "7" and Version 0, this
    ''' calls GetFile(42, 0, 7).
    ''' </summary>
    Protected Overrides Function ConvertToObject(context As NativeActivityContext, fieldValue As Integer, data As CommandData) As IEpdmFile
        Dim c = GetVaultConnection(context)

        ' Takes the first FolderId variable and parses its value as an integer, so text that is
        ' not a number makes Integer.Parse throw.
        Dim folderId = Integer.Parse(data.Variables.Where(Function(v) v.Type = CommandVariableType.FolderId).Select(Function(v) v).FirstOrDefault.Value)

        Dim fileVersion = Me.Version.Get(context)
        Dim file = c.Vault.GetFile(fieldValue, fileVersion, folderId)

        Return file
    End Function

End Class


<SolbeLia.ObveVik.Activities.Api.ActivityGroupAttribute("Interact with EPDM")>
<CLSCompliant(False)>
Public Class SelectionUser
    Inherits SolbeLia.ObveVik.Epdm.Activities.EpdmSelectionObject(Of IEpdmUser, Integer)

    Public Sub New()
        MyBase.New(CommandVariableType.UserId)
    End Sub


    ''' <summary>
    ''' Treats fieldValue as a user id and returns whatever the vault's GetUser returns for it.
    ''' </summary>
    Protected Overrides Function ConvertToObject(context As NativeActivityContext, fieldValue As Integer, data As CommandData) As IEpdmUser
        Dim c = GetVaultConnection(context)
        Dim user = c.Vault.GetUser(fieldValue)
        Return user
    End Function
End Class


<SolbeLia.ObveVik.Activities.Api.ActivityGroupAttribute("Interact with EPDM")>
<CLSCompliant(False)>
Public Class SelectionFolder
    Inherits SolbeLia.ObveVik.Epdm.Activities.EpdmSelectionObject(Of IEpdmFolder, Integer)

    Public Sub New()
        MyBase.New(CommandVariableType.FolderId)

    End Sub

    ''' <summary>
    ''' Treats fieldValue as a folder id, so a FolderId command variable is resolved into a folder
    ''' object.
    ''' </summary>
    Protected Overrides Function ConvertToObject(context As NativeActivityContext, fieldValue As Integer, data As CommandData) As IEpdmFolder
        Dim c = GetVaultConnection(context)
        Dim folder = c.Vault.GetFolder(fieldValue)
        Return folder
    End Function
End Class

Public Class UseVaultObject(Of T)
    Inherits ActivityDelegate

    Public Property Value As DelegateInArgument(Of T)


End Class


''' <summary>
''' FileVariableValue schedules this delegate with an argument dictionary keyed "Value", which must
''' keep matching this property's name.
''' </summary>
Public Class UseValue(Of T)
    Inherits ActivityDelegate


    Public Property Value As DelegateInArgument(Of T)

End Class


<SolbeLia.ObveVik.Activities.Api.ActivityGroupAttribute("Interact with EPDM")>
<CLSCompliant(False)>
Public Class VaultVariable
    Inherits VaultObject(Of IEpdmVariable)


    <Category("Input")>
    <RequiredArgument>
    <Description("Name of the variable.")>
    Public Property VariableName As InArgument(Of String) = New InArgument(Of String)(New VisualBasicValue(Of String) With {.ExpressionText = ""})


    ''' <summary>
    ''' A variable name that is not empty takes priority, and the id is used only when the name is
    ''' empty or Nothing; for example, name "" and id 5 gives GetVariable(5).
    ''' </summary>
    Protected Overrides Function GetVaultObject(c As NativeActivityContext, vault As SolidWorks.PdmEnterprise.VaultConnection, id As Integer) As IEpdmVariable

        Dim name = VariableName.Get(c)
        Dim v As IEpdmVariable

        If (Not String.IsNullOrEmpty(name)) Then
            v = vault.Vault.GetVariable(name)
        Else
            v = vault.Vault.GetVariable(id)
        End If

        Return v
    End Function
End Class


''' <summary>
''' Base class for reading a typed variable value from a file; subclasses supply only the GetValue
''' conversion.
''' </summary>
<SolbeLia.ObveVik.Activities.Api.ActivityGroupAttribute("Interact with EPDM")>
<CLSCompliant(False)>
Public MustInherit Class FileVariableValue(Of VariableT)
    Inherits VaultActivity


    ''' <summary>
    ''' Receives the file and variable already cast to their concrete vault types, plus the
    ''' configuration name, which may be empty.
    ''' </summary>
    Protected MustOverride Function GetValue(f As SolidWorks.PdmEnterprise.File, v As SolidWorks.PdmEnterprise.Variable, configuration As String) As VariableT

    <Category("Input")>
    <RequiredArgument>
    <Description("File whose variable to read.")>
    Public Property File As InArgument(Of IEpdmFile) = New InArgument(Of IEpdmFile)(New VisualBasicValue(Of IEpdmFile) With {.ExpressionText = "File"})

    <Category("Input")>
    <Description("Variable name in PDM.")>
    Public Property VariableName As InArgument(Of String) = New InArgument(Of String)(New VisualBasicValue(Of String)())

    <Category("Input")>
    <Description("Vault variable to read.")>
    Public Property Variable As InArgument(Of IEpdmVariable) = New InArgument(Of IEpdmVariable)(New VisualBasicValue(Of IEpdmVariable)())

    <Category("Input")>
    <Description("Id of the parent folder in PDM.")>
    Public Property ParentFolderId As InArgument(Of Integer) = New InArgument(Of Integer)(New VisualBasicValue(Of Integer)())

    <Category("Input")>
    <Description("Configuration name.")>
    Public Property Configuration As InArgument(Of String) = New InArgument(Of String)(New VisualBasicValue(Of String)())


    <Category("Output")>
    <Description("Returns the value of the variable.")>
    Public Property Value() As OutArgument(Of VariableT)

    ''' <summary>
    ''' Optional and hidden from the designer; when it has a handler, it runs after Value is set and
    ''' receives the same value.
    ''' </summary>
    <Browsable(False)>
    Public Property UseValue As UseValue(Of VariableT)


    Protected Overrides Sub CacheMetadata(metadata As NativeActivityMetadata)
        MyBase.CacheMetadata(metadata)

        ' Both sides of the non-short-circuit And are evaluated, so each side guards itself with
        ' OrElse; setting an expression on VariableName alone is enough to pass.
        If ((Me.Variable Is Nothing OrElse Me.Variable.Expression Is Nothing) And (Me.VariableName Is Nothing OrElse Me.VariableName.Expression Is Nothing)) Then
            metadata.AddValidationError("Please define either Variable or VariableName property.")
        End If
    End Sub

    ''' <summary>
    ''' A name that is not empty wins over the Variable argument; otherwise Variable is cast to the
    ''' concrete type, and any other implementation yields Nothing.
    ''' </summary>
    Protected Function GetVariable(c As NativeActivityContext, v As SolidWorks.PdmEnterprise.VaultConnection) As SolidWorks.PdmEnterprise.Variable
        Dim name = Me.VariableName.Get(c)
        Dim v2 = TryCast(Me.Variable.Get(c), SolidWorks.PdmEnterprise.Variable)

        Dim vault = Me.GetVaultConnection(c)

        Dim thisIsIt As SolidWorks.PdmEnterprise.Variable

        If (Not String.IsNullOrEmpty(name)) Then
            thisIsIt = v.Vault.GetVariable(name)
        Else
            thisIsIt = v2
        End If

        Return thisIsIt
    End Function


    ''' <summary>
    ''' The body runs only when there is no ObveVik context or no cancellation has been
    ''' requested.
    ''' </summary>
    Protected Overrides Sub Execute(context As NativeActivityContext)
        Dim c = GetObveVik(context)
        If (c Is Nothing OrElse Not c.IsCancellationRequested) Then
            MyBase.Execute(context)

            Dim c1 = GetVaultConnection(context)
            Dim f = TryCast(File.Get(context), SolidWorks.PdmEnterprise.File)
            Dim configurationName = Me.Configuration.Get(context)

            ' When the connection or file is missing, or the file is not the concrete vault type,
            ' the activity completes without setting Value.
            If (c1 IsNot Nothing And f IsNot Nothing) Then
                Dim v = GetVariable(context, c1)
                If (v IsNot Nothing) Then
                    Dim variableValue = GetValue(f, v, configurationName)
                    Trace.WriteLine($"{MyBase.GetType().Name}: variable name = {v.Name}")
                    Trace.WriteLine($"{MyBase.GetType().Name}: variable value = {variableValue.ToString()}")

                    Me.Value.Set(context, variableValue)

                    ' Passing OnCompleted as the completion callback makes this activity finish
                    ' only after the delegate body has run.
                    If (Me.UseValue IsNot Nothing AndAlso Me.UseValue.Handler IsNot Nothing) Then
                        Dim arguments = New Dictionary(Of String, Object)
                        arguments("Value") = variableValue
                        context.ScheduleDelegate(Me.UseValue, arguments, AddressOf OnCompleted)
                    Else
                        OnCompleted(context)
                    End If
                Else
                    OnCompleted(context)
                End If
            Else
                OnCompleted(context)
            End If
        End If
    End Sub

End Class

<SolbeLia.ObveVik.Activities.Api.ActivityGroupAttribute("Interact with EPDM")>
<CLSCompliant(False)>
Public Class FileStringVariableValue
    Inherits FileVariableValue(Of String)

    ''' <summary>
    ''' A VariableNotFoundException is caught here, so a missing variable returns String.Empty; for
    ''' example, an empty configuration uses the overload without a configuration.
    ''' </summary>
    Protected Overrides Function GetValue(f As SolidWorks.PdmEnterprise.File, v As SolidWorks.PdmEnterprise.Variable, configuration As String) As String
        Dim result As String = String.Empty
        Try
            If (String.IsNullOrEmpty(configuration)) Then
                result = f.GetVariableValue(v).Value.ToString
            Else
                result = f.GetVariableValue(v, configuration).Value.ToString
            End If

        Catch ex As SolidWorks.PdmEnterprise.VariableNotFoundException

        End Try
        Return result
    End Function
End Class

''' <summary>
''' Builds one batch entry and appends it to the Datas list without contacting the vault, so
''' BatchUpdate must receive the same list afterwards.
''' </summary>
<SolbeLia.ObveVik.Activities.Api.ActivityGroupAttribute("Interact with EPDM")>
<CLSCompliant(False)>
Public Class SetBatchUpdateData
    Inherits VaultActivity


    <Category("Input")>
    <RequiredArgument>
    <Description("File to update.")>
    Public Property File As InArgument(Of IEpdmFile) = New InArgument(Of IEpdmFile)(New VisualBasicValue(Of IEpdmFile) With {.ExpressionText = "File"})

    <Category("Input")>
    <RequiredArgument>
    <Description("Configurations.")>
    Public Property Configurations As InArgument(Of IEnumerable(Of IEpdmConfiguration)) = New InArgument(Of IEnumerable(Of IEpdmConfiguration))(New List(Of IEpdmConfiguration))

    <Category("Input")>
    <RequiredArgument>
    <Description("Variable values.")>
    Public Property VariableValues As InArgument(Of IEnumerable(Of VariableValuePair)) = New InArgument(Of IEnumerable(Of VariableValuePair))(New List(Of VariableValuePair))


    <Category("Input")>
    <RequiredArgument>
    <Description("List of batch update data objects to update.")>
    Public Property Datas As InArgument(Of List(Of IEpdmBatchUpdateData)) = New InArgument(Of List(Of IEpdmBatchUpdateData))(New List(Of IEpdmBatchUpdateData))


    Protected Overrides Sub Execute(context As NativeActivityContext)
        Dim c = GetObveVik(context)


        If (c Is Nothing OrElse Not c.IsCancellationRequested) Then

            MyBase.Execute(context)

            ' When the activity is disabled, it completes without adding anything.
            If (Not IsEnabled.Get(context)) Then
                OnCompleted(context)
                Return

            End If

            Dim vars = VariableValues.Get(context)
            Dim updateFile = File.Get(context)
            Dim dataList = Me.Datas.Get(context)
            Dim configurationList = Me.Configurations.Get(context)

            ' The Or operators evaluate every check; if any input is Nothing, no entry is added
            ' and the activity still completes.
            If (updateFile Is Nothing Or vars Is Nothing Or dataList Is Nothing Or configurationList Is Nothing) Then
                OnCompleted(context)
                Return
            End If

            ' For example, two configurations and three variable value pairs give one entry
            ' holding 2 configurations and 3 values, and the list grows by one.
            Dim fileData As New SolidWorks.PdmEnterprise.BatchUpdateData
            fileData.File = updateFile

            For Each conf In configurationList
                fileData.Configurations.Add(conf)
            Next

            For Each v In vars
                fileData.VariableValues.Add(v)
            Next

            dataList.Add(fileData)

            OnCompleted(context)

        End If
    End Sub
End Class


<SolbeLia.ObveVik.Activities.Api.ActivityGroupAttribute("Interact with EPDM")>
<CLSCompliant(False)>
Public Class BatchUpdate
    Inherits VaultActivity



    ''' <summary>
    ''' Has no default value, so the workflow must bind the list that earlier SetBatchUpdateData
    ''' steps filled.
    ''' </summary>
    <Category("Input")>
    <RequiredArgument>
    <Description("Batch update datas to be used in batch update.")>
    Public Property Datas As InArgument(Of List(Of IEpdmBatchUpdateData))


    Protected Overrides Sub Execute(context As NativeActivityContext)
        Dim c = GetObveVik(context)

        If (c Is Nothing OrElse Not c.IsCancellationRequested) Then

            MyBase.Execute(context)

            If (Not IsEnabled.Get(context)) Then
                OnCompleted(context)
                Return
            End If

            ' Without a vault connection, the activity completes and the list is not submitted.
            Dim v = GetVaultConnection(context)
            If (v Is Nothing) Then
                OnCompleted(context)
                Return
            End If

            Dim data = Datas.Get(context)
            ' Sends the whole list in a single call rather than one update per file.
            v.Vault.BatchUpdateVariables(data)
            OnCompleted(context)
        End If
    End Sub
End Class


''' <summary>
''' A delegate whose body returns a variable and its string value through two out arguments.
''' </summary>
Public Class SetVariableValuePairDelegate
    Inherits ActivityDelegate

    Public Property Variable As DelegateOutArgument(Of IEpdmVariable)

    Public Property Value As DelegateOutArgument(Of String)

End Class
