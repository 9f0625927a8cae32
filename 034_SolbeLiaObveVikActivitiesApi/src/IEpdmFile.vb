' File object with an inherited integer Id. It lists its configurations and gives its local path,
' model configuration, kind flags, version numbers, local revision and current state. It can be
' updated, optionally to a given version, and reads variables by configuration.
Imports System.Collections.Generic
Public Interface IEpdmFile
    Inherits IEpdmObject

    ReadOnly Property Configurations As IEnumerable(Of IEpdmConfiguration)
    ReadOnly Property LocalPath As String
    ReadOnly Property ModelConfiguration As String
    ReadOnly Property IsPart As Boolean
    ReadOnly Property IsAssembly As Boolean
    ReadOnly Property IsDrawing As Boolean
    ReadOnly Property IsLatestVersion As Boolean
    ReadOnly Property LocalVersion As Integer
    ReadOnly Property LatestVersion As Integer
    ReadOnly Property Version As Integer
    ReadOnly Property LocalRevision As String
    ReadOnly Property CurrentState As IEpdmState

    Sub Update()
    ''' <summary>
    ''' Overload that takes a target version number; the parameterless Update above takes none.
    ''' </summary>
    Sub Update(newVersion As Integer)
    ''' <summary>
    ''' Reads one named variable for the given configuration name and returns it as an
    ''' Api.VariableValue.
    ''' </summary>
    Function GetVariableValue(variableName As String, configuration As String) As Api.VariableValue
End Interface
