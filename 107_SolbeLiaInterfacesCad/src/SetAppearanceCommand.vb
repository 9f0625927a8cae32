' Defines three selection commands that change how a component or document looks: one assigns a
' material from a named database, one sets colour and lighting values, and one applies an
' appearance from a material path. All three resolve their selection through
' ComponentSelectionName, which replaces component and file segments with effective names. The
' material command reports its value as material@database. The colour and appearance commands
' build Value with the shared argument-string helper, passing SelectionName as the property list.
Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports SolbeLia.Interfaces.Common

#Region " SetMaterialCommand "

''' <summary>
''' Set material of a component.
''' </summary>
''' 
<DataContract()>
<CommandType(CommandType.Material)>
<SelectionType(SelectionType.Component)>
Public Class SetMaterialCommand

    Inherits SelectionCommand


#Region " Declarations "

    ''' <summary>
    ''' Neither property over these fields is marked as a command argument; Value and ToString read
    ''' the fields directly.
    ''' </summary>
    Private _databaseName As String
    Private _materialName As String

#End Region ' Declarations


#Region " Public interface "

    Public Sub New()
    End Sub


    Public Sub New(selectionName As String, databaseName As String, materialName As String)
        MyBase.New(selectionName)

        Me._databaseName = databaseName
        ' Both are assigned directly, and the selection name is stored by the base constructor.
        Me._materialName = materialName
    End Sub


    <DataMember()>
    Public Property DatabaseName As String
        Get
            Return _databaseName
        End Get
        Set(value As String)
            _databaseName = value
        End Set
    End Property


    <DataMember()>
    Public Property MaterialName As String
        Get
            Return _materialName
        End Get
        Set(value As String)
            _materialName = value
        End Set
    End Property


    Public Overrides ReadOnly Property Value As Object
        Get
            ' Joined as material@database; for example, material "Steel" in database "lib" gives
            ' "Steel@lib", and a Nothing part becomes empty text, so a missing database gives
            ' "Steel@".
            Return $"{_materialName}@{_databaseName}"
        End Get
    End Property


    Public Overrides Function ToString() As String
        Return $"Command {Me.Index}: Set material of {Me.SelectionName} to {_materialName}@{_databaseName}"
    End Function


    Public Overrides ReadOnly Property EffectiveSelectionName As String
        Get
            ' Resolves the component and file segments of the selection before use.
            Return ComponentSelectionName(Me.SelectionName)
        End Get
    End Property


#End Region ' Public interface

End Class

#End Region ' SetMaterialCommand


#Region " SetColorCommand "

''' <summary>
''' Set color of a component.
''' </summary>
''' 
<DataContract()>
<CommandType(CommandType.Color)>
<SelectionType(SelectionType.Unknown)>
<SelectionType(SelectionType.Document)>
<SelectionType(SelectionType.Component)>
Public Class SetColorCommand

    Inherits SelectionCommand


#Region " Declarations "

    ''' <summary>
    ''' Lighting values and transparency start at 0.
    ''' </summary>
    Private _ambient As Double
    Private _transparency As Integer
    Private _emission As Double
    Private _diffuse As Double
    Private _specular As Double
    Private _shininess As Double
    ''' <summary>
    ''' Each colour channel starts at 128 rather than 0.
    ''' </summary>
    Private _red As Integer = 128
    Private _green As Integer = 128
    Private _blue As Integer = 128

#End Region ' Declarations


#Region " Public interface "

    Public Sub New()
    End Sub


    Public Sub New(selectionName As String)
        MyBase.New(selectionName)
    End Sub


    Public Overrides ReadOnly Property Value As Object
        Get
            ' Asks the shared helper for the Value form of the argument string, passing
            ' SelectionName as the property list, the same call SetAppearanceCommand makes.
            Return GetCommandArgumentString(Command.CommandArgumentStringType.Value, New String() {"SelectionName"})
        End Get
    End Property


#Region " Appearance properties "

    ''' <summary>
    ''' All nine appearance properties carry both CommandArgument(True) and Value(True).
    ''' </summary>
    <DataMember()>
    <CommandArgument(True)>
    <Value(True)>
    Public Property Ambient As Double
        Get
            Return _ambient
        End Get
        Set(value As Double)
            _ambient = value
        End Set
    End Property


    <DataMember()>
    <CommandArgument(True)>
    <Value(True)>
    Public Property Transparency As Integer
        Get
            Return _transparency
        End Get
        Set(value As Integer)
            _transparency = value
        End Set
    End Property


    <DataMember()>
    <CommandArgument(True)>
    <Value(True)>
    Public Property Emission As Double
        Get
            Return _emission
        End Get
        Set(value As Double)
            _emission = value
        End Set
    End Property


    <DataMember()>
    <CommandArgument(True)>
    <Value(True)>
    Public Property Diffuse As Double
        Get
            Return _diffuse
        End Get
        Set(value As Double)
            _diffuse = value
        End Set
    End Property


    <DataMember()>
    <CommandArgument(True)>
    <Value(True)>
    Public Property Specular As Double
        Get
            Return _specular
        End Get
        Set(value As Double)
            _specular = value
        End Set
    End Property


    <DataMember()>
    <CommandArgument(True)>
    <Value(True)>
    Public Property Shininess As Double
        Get
            Return _shininess
        End Get
        Set(value As Double)
            _shininess = value
        End Set
    End Property


    <DataMember()>
    <CommandArgument(True)>
    <Value(True)>
    Public Property Red As Integer
        Get
            Return _red
        End Get
        Set(value As Integer)
            _red = value
        End Set
    End Property


    <DataMember()>
    <CommandArgument(True)>
    <Value(True)>
    Public Property Green As Integer
        Get
            Return _green
        End Get
        Set(value As Integer)
            _green = value
        End Set
    End Property


    <DataMember()>
    <CommandArgument(True)>
    <Value(True)>
    Public Property Blue As Integer
        Get
            Return _blue
        End Get
        Set(value As Integer)
            _blue = value
        End Set
    End Property

#End Region ' Appearance properties


    Public Overrides Function ToString() As String
        ' Shows only the selection, not the colour or lighting values.
        Return $"Command {Me.Index}: Set appearance of {Me.SelectionName}"
    End Function


    Public Overrides ReadOnly Property EffectiveSelectionName As String
        Get
            ' Uses the same component resolution as the material and appearance commands.
            Return ComponentSelectionName(Me.SelectionName)
        End Get
    End Property

#End Region ' Public interface

End Class

#End Region ' SetColorCommand


#Region " SetAppearanceCommand "

''' <summary>
''' Set appearance.
''' </summary>
''' 
<DataContract()>
<CommandType(CommandType.Appearance)>
<SelectionType(SelectionType.Unknown)>
<SelectionType(SelectionType.Document)>
<SelectionType(SelectionType.Component)>
Public Class SetAppearanceCommand

    Inherits SelectionCommand


#Region " Declarations "

    ''' <summary>
    ''' Path of the appearance or material file to apply; it is the only setting this command adds.
    ''' </summary>
    Private _materialPath As String

#End Region ' Declarations


#Region " Public interface "

    Public Sub New()
    End Sub


    Public Sub New(selectionName As String)
        MyBase.New(selectionName)
    End Sub


    Public Overrides ReadOnly Property DisplayName As String
        Get
            ' Displays as the type name, like ShowNamedViewCommand.
            Return Me.TypeName
        End Get
    End Property


    Public Overrides ReadOnly Property Value As Object
        Get
            ' Same helper call as SetColorCommand, with SelectionName passed as the property list.
            Return GetCommandArgumentString(CommandArgumentStringType.Value, New String() {"SelectionName"})
        End Get
    End Property


    Public Overrides ReadOnly Property EffectiveSelectionName As String
        Get
            ' Resolved like the other appearance commands.
            Return ComponentSelectionName(Me.SelectionName)
        End Get
    End Property


    <DataMember()>
    <CommandArgument(True)>
    <Value(True)>
    Public Property MaterialPath As String
        Get
            Return _materialPath
        End Get
        Set(value As String)
            _materialPath = value
        End Set
    End Property

#End Region ' Public interface

End Class

#End Region ' SetAppearanceCommand
