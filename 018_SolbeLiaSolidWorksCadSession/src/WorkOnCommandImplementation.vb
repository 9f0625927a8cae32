' Manages which document later commands treat as active, through the shared
' ICommandExecutionContext. WorkOn sets that name after confirming SolidWorks has the document
' open, or clears it when given no name. The Push command first fills an empty name from the
' active SolidWorks document and then calls PushContext, and the Pop command calls PopContext.
' Each throws InvalidOperationException when no execution context is available.
Imports System.IO
Imports System.Threading
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.SolidWorks.Common
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst

Namespace SolbeLia.SolidWorks.CadSession

Public Class WorkOnCommandImplementation
    Inherits ModelingCommandImplementation(Of WorkOnCommand)

    Friend Sub New(info As WorkOnCommand, context As DocumentContext)
        MyBase.New(info, context)
    End Sub

    Public Overrides Sub Execute(token As Threading.CancellationToken)
        Dim executionContext As ICommandExecutionContext = Context.ExecutionContext
        If executionContext Is Nothing Then
            Throw New InvalidOperationException("No execution context available.")
        Else
            Dim documentName = Command.DocumentName

            ' An empty or Nothing name clears the active document instead of failing.
            If String.IsNullOrEmpty(documentName) Then
                executionContext.ActiveDocumentName = Nothing
            Else
                Dim documentModel As ModelDoc2
                ' GetOpenDocument returns Nothing for a name SolidWorks does not have open, and
                ' that case is turned into FileNotFoundException.
                documentModel = CType(Context.SolidWorks.GetOpenDocument(documentName), ModelDoc2)

                If documentModel Is Nothing Then
                    Throw New FileNotFoundException($"WorkOn failed: document '{documentName}' is not open in SolidWorks session.", documentName)
                Else
                    ' The name is stored exactly as passed, not converted to the document's path.
                    executionContext.ActiveDocumentName = documentName
                End If
            End If
        End If
    End Sub
End Class

Public Class PushContextCommandImplementation
        Inherits ModelingCommandImplementation(Of PushContextCommand)

        Friend Sub New(info As PushContextCommand, context As DocumentContext)
            MyBase.New(info, context)
        End Sub

        Public Overrides Sub Execute(token As Threading.CancellationToken)
            Dim executionContext As ICommandExecutionContext = Context.ExecutionContext
            If executionContext Is Nothing Then
                Throw New InvalidOperationException("No execution context available.")
            End If

            ' If no active document name is set in the execution context,
            ' use the active SolidWorks document (used when commands from
            ' other PDM add-ins are called in a push-pop sequence and it
            ' is undesired for them to set active document name and pop
            ' from the context to get the original SolidWorks document back)
            If String.IsNullOrEmpty(executionContext.ActiveDocumentName) Then
                Dim solidWorksDocumentModel As ModelDoc2
                ' ActiveDoc is Nothing when SolidWorks has no open document; the name then stays
                ' empty and the push still happens.
                solidWorksDocumentModel = CType(Context.SolidWorks.ActiveDoc, ModelDoc2)

                If solidWorksDocumentModel IsNot Nothing Then
                    ' Only the file name with extension is kept: a path ending in "Bracket.SLDPRT"
                    ' stores "Bracket.SLDPRT".
                    executionContext.ActiveDocumentName = Path.GetFileName(solidWorksDocumentModel.GetPathName())
                End If
            End If

            executionContext.PushContext()
        End Sub
    End Class

    Public Class PopContextCommandImplementation
        Inherits ModelingCommandImplementation(Of PopContextCommand)

        Friend Sub New(info As PopContextCommand, context As DocumentContext)
            MyBase.New(info, context)
        End Sub

        Public Overrides Sub Execute(token As Threading.CancellationToken)
            Dim executionContext As ICommandExecutionContext = Context.ExecutionContext
            If executionContext Is Nothing Then
                Throw New InvalidOperationException("No execution context available.")
            Else
                ' Pop works only on the context and touches no SolidWorks document.
                executionContext.PopContext()
            End If
        End Sub
    End Class
End Namespace
