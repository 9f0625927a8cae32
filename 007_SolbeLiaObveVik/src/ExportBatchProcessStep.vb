' Marks the start of one export task. It registers the task's Key so the same task cannot run
' twice in a batch, and publishes the parent document path and referenced configuration name that
' ExportDocumentBatchProcessStepBase later reads for its configuration check.
Imports System.Xml.Serialization

Namespace SolbeLia.ObveVik

    Public Class ExportBatchProcessStep
        Inherits GenericBatchProcessStep

        <XmlAttribute> Public Property ParentDocumentPath As String

        <XmlAttribute> Public Property ReferencedConfigurationName As String

        <XmlAttribute> Public Property Key As String

        Public Overrides ReadOnly Property CreatePresenter As Boolean
            Get
                Return True
            End Get
        End Property

        Public Overrides Sub DoExecute(context As BatchProcessExecutionContext, token As Threading.CancellationToken)
            MyBase.DoExecute(context, token)
            Dim keys As HashSet(Of String) = context.GetObject(Of HashSet(Of String))("EportedKeys")
            If keys Is Nothing Then
                keys = New HashSet(Of String)()
                context.SetObject(Of HashSet(Of String))("EportedKeys", keys)
            End If
            ' HashSet.Add returns False for a key already present; for example, keys A, B and then
            ' A again throws on the third step.
            If Not keys.Add(Me.Key) Then
                Throw New DuplicateTaskException()
            End If
            context.SetObject(Of String)("ParentDocumentPath", Me.ParentDocumentPath)
            context.SetObject(Of String)("ReferencedConfigurationName", Me.ReferencedConfigurationName)
        End Sub


    End Class

End Namespace
