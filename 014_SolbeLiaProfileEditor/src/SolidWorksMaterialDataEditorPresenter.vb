' Lets the user choose which material property a SolidWorks material-data variable target uses,
' from a fixed list of nine field names. The choice starts from the target's PropertyName and is
' held locally. UserMadeChanges is reported only when the value actually changes. CommitChanges
' copies the choice back to the target before the base commit runs.
Imports System.ComponentModel
Imports SolbeLia.ObveVik
Imports SolbeLia.SolidWorks.Common

Public Class SolidWorksMaterialDataEditorPresenter
    Inherits VariableTargetTypeEditorPresenter(Of SolidWorksMaterialDataVariableTargetSection)

    Private _fieldName As String

    Private _fieldNames As List(Of String)

    Friend Sub New(parent As VariableTargetPresenter)
        MyBase.New(parent)
        _fieldNames = New List(Of String)()
        _fieldNames.Add("Material")
        _fieldNames.Add("Color")
        _fieldNames.Add("Mass")
        _fieldNames.Add("MassInDocumentUnit")
        _fieldNames.Add("SurfaceArea")
        _fieldNames.Add("SurfaceAreaInDocumentUnit")
        _fieldNames.Add("Volume")
        _fieldNames.Add("VolumeInDocumentUnit")
        _fieldNames.Add("OverrideMass")
        ' The stored name is not checked against the list, so a target holding any other name
        ' keeps it until the user picks one.
        _fieldName = Me.TargetType.PropertyName
    End Sub

    Public Property FieldName As String
        Get
            Return _fieldName
        End Get
        Set(value As String)
            If _fieldName <> value Then
                _fieldName = value
                UserMadeChanges()
            End If
        End Set
    End Property

    Public ReadOnly Property FieldNames As IEnumerable(Of String)
        Get
            Return _fieldNames
        End Get
    End Property

    Friend Overrides Sub CommitChanges()
        Me.TargetType.PropertyName = _fieldName
        MyBase.CommitChanges()
    End Sub

End Class
