' Carries out individual PDM vault operations for commands: creating a folder, setting folder and
' file variables, reading a file's variables into a table, running a folder template and drawing a
' serial number. Each Execute first calls the base Execute with the cancellation token, then reads
' its inputs from Command and works through Vault, usually on the item at EffectivePdmPath. A
' blank name or a missing variable, folder or file is skipped without raising, so such a command
' simply does nothing. The template and number commands call Vault.LoginAuto themselves, and the
' template command uses Command.PdmPath rather than EffectivePdmPath.
Imports SolbeLia.ObveVik.Activities.Api
Imports SolbeLia.Interfaces.Cad
Imports System.Threading

Public Class PdmCreateFolderCommandImplementation
    Inherits PdmFolderCommandImplementation(Of PdmCreateFolderCommand)
    Public Sub New(ByVal info As PdmCreateFolderCommand)
        MyBase.New(info)
    End Sub
    Public Overrides Sub Execute(ByVal token As CancellationToken)
        ' The base step runs before the vault is touched, the same order that every implementation
        ' in this file keeps.
        MyBase.Execute(token)
        Vault.AddFolder(Me.EffectivePdmPath)
    End Sub
End Class
Public Class PdmSetFolderVariableCommandImplementation
    Inherits PdmFolderCommandImplementation(Of PdmSetFolderVariableCommand)
    Public Sub New(ByVal info As PdmSetFolderVariableCommand)
        MyBase.New(info)
    End Sub
    Public Overrides Sub Execute(ByVal token As CancellationToken)
        MyBase.Execute(token)
        If String.IsNullOrWhiteSpace(Command.VariableName) = False Then
            Dim vaultVariable = Vault.GetVariable(Command.VariableName)
            If vaultVariable IsNot Nothing Then
                Dim folder = Vault.GetFolder(Me.EffectivePdmPath)
                If folder IsNot Nothing Then
                    Dim info As New VariableValueInfo
                    ' Folder values carry no configuration, so an empty configuration name is
                    ' used.
                    info.Configuration = String.Empty
                    info.Value = Command.VariableValue
                    info.Variable = vaultVariable
                    folder.SetVariableValue(info)
                End If
            End If
        End If
    End Sub
End Class
Public Class PdmSetFileVariableCommandImplementation
    Inherits PdmFileCommandImplementation(Of PdmSetFileVariableCommand)
    Public Sub New(ByVal info As PdmSetFileVariableCommand)
        MyBase.New(info)
    End Sub
    Public Overrides Sub Execute(ByVal token As CancellationToken)
        MyBase.Execute(token)
        If String.IsNullOrWhiteSpace(Command.VariableName) = False Then
            Dim vaultVariable = Vault.GetVariable(Command.VariableName)
            If vaultVariable IsNot Nothing Then
                Dim file = Vault.GetFile(Me.EffectivePdmPath)
                If file IsNot Nothing Then
                    ' AllConfigurations chooses between writing the value to every configuration
                    ' of the file and a single call without one.
                    If Command.AllConfigurations = True Then
                        file.SetVariableValueToAllConfigurations(vaultVariable, Command.VariableValue)
                    Else
                        file.SetVariableValue(vaultVariable, Command.VariableValue)
                    End If
                End If
            End If
        End If
    End Sub
End Class
Public Class PdmSetFileVariablesCommandImplementation
    Inherits PdmFileCommandImplementation(Of PdmSetFileVariablesCommand)
    Public Sub New(ByVal info As PdmSetFileVariablesCommand)
        MyBase.New(info)
    End Sub
    Public Overrides Sub Execute(ByVal token As CancellationToken)
        MyBase.Execute(token)
        If Command.Variables IsNot Nothing _
        AndAlso Command.Variables.Count <> 0 Then
            Dim file = Vault.GetFile(Me.EffectivePdmPath)
            If file IsNot Nothing Then
                Dim values As New List(Of VariableValueInfo)
                ' Names the vault does not know are dropped, and the remaining values are still
                ' written even if that leaves the list empty.
                For Each variableName In Command.Variables.Keys
                    Dim vaultVariable = Vault.GetVariable(variableName)
                    If vaultVariable IsNot Nothing Then
                        Dim info As New VariableValueInfo
                        info.Variable = vaultVariable
                        info.Value = Command.Variables(variableName)
                        info.Configuration = String.Empty
                        values.Add(info)
                    End If
                Next
                ' Unlike the single-variable command, this one always writes to all
                ' configurations.
                file.SetVariableValuesToAllConfigurations(values)
            End If
        End If
    End Sub
End Class
Public Class PdmGetFileVariablesCommandImplementation
    Inherits PdmFileCommandImplementation(Of PdmGetFileVariablesCommand)
    Public Sub New(ByVal info As PdmGetFileVariablesCommand)
        MyBase.New(info)
    End Sub
    Public Overrides Sub Execute(ByVal token As CancellationToken)
        MyBase.Execute(token)
        Dim file = Vault.GetFile(Me.EffectivePdmPath)
        If file Is Nothing Then Return
        ' Reads the file's variable values as seen from its parent folder; the result is indexed
        ' by configuration name and also lists the variables found.
        Dim data As VersionVariables = file.GetVariableValues(file.ParentFolder.Id, 0)

        Dim configurations As New List(Of String)
        '    Construct a list of configuration names in the desired display order.
        '    Ensure root configuration "@" is the first column.
        If data.ConfigurationVariables.ContainsKey("@") Then
            configurations.Add("@")
        End If

        If data.ConfigurationVariables.ContainsKey("") Then
            configurations.Add("")
        End If

        ' The remaining configurations follow in the dictionary's key order; for example, keys
        ' "Default", "@", "" give the column order "@", "", "Default".
        For Each k In data.ConfigurationVariables.Keys
            If configurations.Contains(k) = False Then
                configurations.Add(k)
            End If
        Next

        '    Now build a table of variable values by name
        Dim values As New Dictionary(Of String, List(Of String))
        ' Creates one empty value list per distinct variable name; these lists become the rows.
        For Each vv In data.Variables
            If values.ContainsKey(vv.VariableName) = False Then
                values.Add(vv.VariableName, New List(Of String))
            End If
        Next

        Dim titles As New List(Of String)
        titles.Add("Variable")
        For Each cn In configurations
            titles.Add(cn)
            ' Values are appended in configuration order, so a row lines up with the titles only
            ' when that variable has a value in every configuration.
            For Each vv In data(cn)
                values(vv.VariableName).Add(vv.Value)
            Next
        Next

        '    Build the output metadata that will represent the captured variables.
        Dim metaData As New List(Of String())
        ' The header row is "Variable" followed by the configuration names; with configurations
        ' "@" and "Default" and a variable Desc, the rows are ["Variable","@","Default"] and
        ' ["Desc", value at @, value at Default].
        metaData.Add(titles.ToArray)
        '    Now for each variable name and it's values gather a complete row of metadata
        For Each variableName In values.Keys
            Dim row As New List(Of String)
            row.Add(variableName)
            row.AddRange(values(variableName))
            metaData.Add(row.ToArray)
        Next
        ' The table is returned to the caller through Command.Rows; when the file is missing, Rows
        ' is left untouched.
        Command.Rows = metaData
    End Sub
End Class
Public Class PdmSetFolderVariablesCommandImplementation
    Inherits PdmFolderCommandImplementation(Of PdmSetFolderVariablesCommand)
    Public Sub New(ByVal info As PdmSetFolderVariablesCommand)
        MyBase.New(info)
    End Sub
    Public Overrides Sub Execute(ByVal token As CancellationToken)
        MyBase.Execute(token)
        If Command.Variables IsNot Nothing _
        AndAlso Command.Variables.Count <> 0 Then
            Dim values As New List(Of VariableValueInfo)
            For Each variableName In Command.Variables.Keys
                ' A value object is created for every key but added only when the name is not
                ' blank and the vault knows the variable.
                Dim value As New VariableValueInfo
                If String.IsNullOrWhiteSpace(variableName) = False Then
                    Dim vaultVariable = Vault.GetVariable(variableName)
                    If vaultVariable IsNot Nothing Then
                        value.Variable = vaultVariable
                        value.Value = Command.Variables(variableName)
                        value.Configuration = String.Empty
                        values.Add(value)
                    End If
                End If
            Next
            Dim path = Me.EffectivePdmPath
            ' The folder is looked up only after the list is built; if it is missing, the
            ' collected values are discarded.
            Dim folder = Me.Vault.GetFolder(path)
            If folder IsNot Nothing Then
                folder.SetVariableValues(values)
            End If
        End If
    End Sub
End Class
Public Class PdmExecuteTemplateCommandImplementation
    Inherits PdmVaultCommandImplementation(Of PdmExecuteTemplateCommand)
    Public Sub New(ByVal info As PdmExecuteTemplateCommand)
        MyBase.New(info)
    End Sub
    Public Overrides Sub Execute(ByVal token As CancellationToken)
        MyBase.Execute(token)
        If String.IsNullOrWhiteSpace(Command.TemplateName) = False Then
            ' Logs in before the vault is accessed, because this command may run without any prior
            ' login step.
            Vault.LoginAuto()
            Dim folder = Vault.GetFolder(Command.PdmPath)
            If folder IsNot Nothing Then folder.ExecuteTemplate(Command.TemplateName)
        End If
    End Sub
End Class

Public Class PdmGetNextNumberCommandImplementation
    Inherits PdmVaultCommandImplementation(Of PdmGetNextNumberCommand)
    Public Sub New(ByVal info As PdmGetNextNumberCommand)
        MyBase.New(info)
    End Sub
    Public Overrides Sub Execute(ByVal token As CancellationToken)
        MyBase.Execute(token)
        Dim generatorName = Command.NumberGeneratorName
        ' An empty array (upper bound -1), so the name list is never Nothing even before the
        ' utility fills it.
        Dim existingGenerators(-1) As String
        If String.IsNullOrWhiteSpace(generatorName) = False Then
            Vault.LoginAuto()
            Dim utility As EPDM.Interop.epdm.IEdmSerNoGen7 = Vault.CreateUtility(Of EPDM.Interop.epdm.IEdmSerNoGen7)(EPDM.Interop.epdm.EdmUtility.EdmUtil_SerNo)
            utility.GetSerialNumberNames(existingGenerators)
            ' The generator name is matched without regard to case; an unknown name leaves
            ' NewNumber unset.
            If existingGenerators.Contains(generatorName, StringComparer.InvariantCultureIgnoreCase) Then
                ' Allocates the next value from the named generator; the other arguments are
                ' passed as fixed constants.
                Dim serialNumber = utility.AllocSerNoValue(generatorName, 0, "0", 0, 0, 0, 0)
                ' The value is returned with a leading apostrophe, so a serial value of 1042
                ' becomes "'1042".
                Command.NewNumber = String.Format("'{0}", serialNumber.Value)
            End If
        End If
    End Sub
End Class
