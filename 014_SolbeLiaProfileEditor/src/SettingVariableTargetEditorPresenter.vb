' Lets the user choose which named setting a setting-type variable target refers to. The name
' starts from the target's SettingName and is kept locally. The choices are a snapshot of all
' setting names taken at construction, and the name reaches the target only in CommitChanges.
Imports System.ComponentModel
Imports SolbeLia.ObveVik
Imports SolbeLia.SolidWorks.Common

Public Class SettingVariableTargetEditorPresenter
    Inherits VariableTargetTypeEditorPresenter(Of SettingVariableTargetSection)

    Private _fieldName As String

    Private _fieldNames As IEnumerable(Of String) = SettingNames.GetAllSettingNames().ToArray()

    Friend Sub New(parent As VariableTargetPresenter)
        MyBase.New(parent)
        _fieldName = Me.TargetType.SettingName
    End Sub

    Public Property FieldName As String
        Get
            Return _fieldName
        End Get
        Set(value As String)
            ' Assigning the current name again does not call UserMadeChanges, so only a real
            ' change marks the editor as edited.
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
        Me.TargetType.SettingName = _fieldName
        MyBase.CommitChanges()
    End Sub

End Class
