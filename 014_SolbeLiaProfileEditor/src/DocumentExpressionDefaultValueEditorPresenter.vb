' Edits a document-expression default value through two buffered fields, the expression text and
' its target, and offers suggested property names that depend on the target. Both setters mark the
' editor dirty and notify only on a real change. CommitChanges copies both fields into the wrapped
' value after the base commit; RevertChanges copies them back and raises change notifications for
' both.
Imports SolbeLia.ObveVik


Public Class DocumentExpressionDefaultValueEditorPresenter
  Inherits DefaultValueTypeEditorPresenter (Of ObveVik.DocumentExpressionDefaultValue)

  Public Sub New(type As DocumentExpressionDefaultValuePresenter, parent As EditorPresenter)
    MyBase.New(type, parent)
  End Sub


  Private _value As String
  Public Property Value As String
    Get
      Return _value
    End Get
    Set(v As String)
      ' VB string comparison treats Nothing and "" as equal, so setting "" over a Nothing value
      ' raises no change and leaves the editor clean.
      If (_value <> v) Then
        _value = v
        UserMadeChanges()
        OnPropertyChanged("Value")
      End If
    End Set
  End Property

  ''' <summary>
  ''' Recomputed on every read: BendExpressionEditor gets the long list and every other target gets
  ''' the five-entry list. Each call returns a new array, so callers may change it freely.
  ''' </summary>
  Public ReadOnly Property MagicValues As String ()
    Get
      Select Case Target
        Case DocumentExpressionTarget.BendExpressionEditor
          Return New String () {
              "ANGLE DIRECTION",
              "ANGLE ROTATION",
              "ANGLE1",
              "ANGLE2",
              "SW-Bend Allowance",
              "SW-Bend Radius",
              "SW-Bends",
              "SW-Bend Allowance",
              "SW-Bounding Box Area",
              "SW-Bounding Box Area-Blank",
              "SW-Bounding Box Length",
              "SW-Bounding Box Width",
              "SW-Cost-TotalCost",
              "SW-Cut Outs",
              "SW-Cutting Length-Inner",
              "SW-Cutting Length-Outer",
              "LENGTH",
              "SW-Mass",
              "SW-Material",
              "QUANTITY",
              "SW-Sheet Metal Gauge",
              "SW-Sheet Metal Thickness",
              "SW-Surface Treatment",
              "TOTAL LENGTH"
          }
        Case Else
          Return New String () {
              "SW-Material",
              "SW-Mass",
              "SW-Density",
              "SW-Volume",
              "SW-SurfaceArea"
          }
      End Select
    End Get
  End Property

  Private _target As DocumentExpressionTarget
  Public Property Target As DocumentExpressionTarget
    Get
      Return _target
    End Get

    Set (value As DocumentExpressionTarget)
      If (_target <> value) Then
        _target = value
        UserMadeChanges()
        OnPropertyChanged("Target")
        ' MagicValues is derived from Target, so its change is announced here as well for bound
        ' suggestion lists to refresh.
        OnPropertyChanged("MagicValues")
      End If
    End Set
  End Property


  Friend Overrides Sub CommitChanges()
    MyBase.CommitChanges()
    With DefaultValueTypePresenter.DefaultValueType
      .Value = _value
      .Target = _target
    End With
  End Sub

  Friend Overrides Sub RevertChanges()
    MyBase.RevertChanges()
    With DefaultValueTypePresenter.DefaultValueType
      _value = .Value
      _target = .Target
      OnPropertyChanged("Value")
      OnPropertyChanged("Target")
    End With
  End Sub
End Class
