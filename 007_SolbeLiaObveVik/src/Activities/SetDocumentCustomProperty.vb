' Two activities built on StringBuilderActivity that do their work in OnCompleted. The setter
' writes Value into a document's custom property, and the getter reads one back into Value,
' optionally for a named configuration. The property is addressed by passing the composed name
' "<name>@CustomProperties" to the CAD document's Parameter. Both do nothing when cancellation is
' requested, when the name is empty, or when the document is not a DocumentReference with a
' non-null inner Document, and both still end by calling the base OnCompleted.
Imports System.Activities
Imports System.ComponentModel
Imports SolbeLia.ObveVik.Activities.Api
Imports SolbeLia.Interfaces.Cad

Namespace SolbeLia.ObveVik.Activities
<ActivityGroupAttribute("Variables")>
Public Class SetDocumentCustomProperty
    Inherits StringBuilderActivity

    ''' <summary>
    ''' (Required) Name of the custom property.
    ''' </summary>
    <Category("Input")>
    <Description("Name of the custom property.")>
    Public Property Name As InArgument(Of String)

    ''' <summary>
    ''' (Required) Document.
    ''' </summary>
    <Category("Input")>
    <Description("Document.")>
    Public Property Document As InArgument(Of Api.IDocument)

    ''' <summary>
    ''' The write happens at completion time, so it uses whatever Value holds once the activity's
    ''' own work has finished.
    ''' </summary>
    Protected Overrides Sub OnCompleted(ByVal context As NativeActivityContext)
        ' Do not change the property value if the CT execution has got canceled.
        Dim obveVik As ObveVikImplementation = Me.GetObveVik(context)
        If Not obveVik.IsCancellationRequested Then
            Dim _name As String = Me.Name.Get(context)
            Dim _value As String = Me.Value.Get(context)
            If Not String.IsNullOrEmpty(_name) Then
                Dim _document As Api.IDocument = Me.Document.Get(context)
                ' Only a DocumentReference exposes the underlying CAD document, so any other
                ' Api.IDocument implementation is skipped without an error.
                If _document IsNot Nothing AndAlso TypeOf _document Is DocumentReference Then
                    Dim doc As Interfaces.Cad.IDocument = CType(_document, DocumentReference).Document
                    If doc IsNot Nothing Then
                        ' compose the parameter name
                        Dim paramName As String = String.Format("{0}@CustomProperties", _name)
                        ' For example, Name "Material" is sent to the document as the parameter
                        ' "Material@CustomProperties".
                        doc.Parameter(paramName).Value = _value
                    End If
                End If
            End If
        End If

        ' This is reached on every path, including cancelled and skipped ones, so the activity
        ' always finishes completion.
        MyBase.OnCompleted(context)
    End Sub

End Class


<ActivityGroupAttribute("Variables")>
Public Class GetDocumentCustomProperty
    Inherits StringBuilderActivity

    ''' <summary>
    ''' (Required) Name of the custom property.
    ''' </summary>
    <Category("Input")>
    <Description("Name of the custom property.")>
    Public Property Name As InArgument(Of String)

    ''' <summary>
    ''' (Optional) Configuration.
    ''' </summary>
    <Category("Input")>
    <Description("Configuration.")>
    Public Property Configuration As InArgument(Of String)

    ''' <summary>
    ''' (Required) Document.
    ''' </summary>
    <Category("Input")>
    <Description("Document.")>
    Public Property Document As InArgument(Of Api.IDocument)

    ''' <summary>
    ''' The guards match the setter, but here Value is the output and is written instead of read.
    ''' </summary>
    Protected Overrides Sub OnCompleted(ByVal context As NativeActivityContext)
        ' Do not change the property value if the CT execution has got canceled.
        Dim obveVik As ObveVikImplementation = Me.GetObveVik(context)
        If Not obveVik.IsCancellationRequested Then
            Dim _name As String = Me.Name.Get(context)
            Dim _configuration As String = Me.Configuration.Get(context)
            If Not String.IsNullOrEmpty(_name) Then
                Dim _document As Api.IDocument = Me.Document.Get(context)
                If _document IsNot Nothing AndAlso TypeOf _document Is DocumentReference Then
                    Dim doc As Interfaces.Cad.IDocument = CType(_document, DocumentReference).Document
                    If doc IsNot Nothing Then
                        ' compose the parameter name
                        Dim paramName As String = String.Format("{0}@CustomProperties", _name)
                        Dim param As IParameter
                        ' A null, empty or whitespace-only configuration uses the one-argument
                        ' overload. Otherwise the configuration, for example "Default", is passed
                        ' as the second argument.
                        If String.IsNullOrWhiteSpace(_configuration) Then
                            param = doc.Parameter(paramName)
                        Else
                            param = doc.Parameter(paramName, _configuration)
                        End If
                        Dim currentValue = param.Value
                        ' Value is assigned before MyBase.OnCompleted runs.
                        Me.Value.Set(context, currentValue)
                    End If
                End If
            End If
        End If

        ' Base completion runs whether or not a value was read.
        MyBase.OnCompleted(context)
    End Sub
End Class

End Namespace
