Imports System.Activities
Imports System.ComponentModel
Imports SolbeLia.ObveVik.Activities.Api
Imports SolbeLia.Interfaces.Cad

Namespace SolbeLia.ObveVik.Activities
<ActivityGroupAttribute("Variables")>
Public Class SetActiveDocumentCustomProperty
    Inherits StringBuilderActivity

    ''' <summary>
    ''' (Required) Name of the custom property.
    ''' </summary>
    <Category("Input")>
    <Description("Name of the custom property.")>
    Public Property Name As InArgument(Of String)

    ''' <summary>
    ''' The property is written in OnCompleted, using Value as it stands when the activity
    ''' completes.
    ''' </summary>
    Protected Overrides Sub OnCompleted(ByVal context As NativeActivityContext)
        ' Do not change the property value if the CT execution has got canceled.
        Dim obveVik As ObveVikImplementation = Me.GetObveVik(context)
        If Not obveVik.IsCancellationRequested Then
            Dim _name As String = Me.Name.Get(context)
            Dim _value As String = Me.Value.Get(context)
            ' An empty name writes nothing, but MyBase.OnCompleted still runs.
            If Not String.IsNullOrEmpty(_name) Then
                ' compose the parameter name
                Dim paramName As String = String.Format("{0}@CustomProperties", _name)
                Dim param As IParameter = obveVik.DocumentManagerMode.ActiveDocument.Document.Parameter(paramName)
                param.Value = _value
            End If
        End If

        MyBase.OnCompleted(context)
    End Sub

End Class


End Namespace
