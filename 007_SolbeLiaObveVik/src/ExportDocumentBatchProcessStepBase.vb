' Provides the shared base for export and print steps. It reads the document and a skip flag from
' the batch execution context and resolves the output definition named by DefinitionRef from the
' profile. For drawings whose definition asks for matching-configuration sheets only, it checks
' each sheet's configuration against the one published by ExportBatchProcessStep. A mismatch
' either skips the step or is settled by comparing a chosen variable's value in the parent
' document's BOM rows for both configurations. The multi-sheet branch leaves the accepted sheet
' names under "IncludeSheets".
Imports SolbeLia.Interfaces.Cad
Imports System.Threading
Imports System.Xml.Serialization

Namespace SolbeLia.ObveVik

    Public MustInherit Class ExportDocumentBatchProcessStepBase
        Inherits BatchProcessStep

        Protected Sub New()
        End Sub

        <XmlAttribute> Public Property PresenterId As String
        <XmlAttribute> Public Property DefinitionRef As String

        Public Overrides ReadOnly Property CreatePresenter As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Derives from TaskSkippedException, so handlers of TaskSkippedException also catch a
        ''' configuration mismatch.
        ''' </summary>
        Public Class ConfigurationMismatchException
            Inherits TaskSkippedException
            Public Sub New(message As String)
                MyBase.New(message)
            End Sub
        End Class

        ''' <summary>
        ''' Stored in the context rather than on the step, so steps sharing this context see the
        ''' same document.
        ''' </summary>
        Public Property Document(context As BatchProcessExecutionContext) As IDocument
            Get
                Return context.GetObject(Of IDocument)("Document")
            End Get
            Set(value As IDocument)
                context.SetObject(Of IDocument)("Document", value)
            End Set
        End Property

        ''' <summary>
        ''' Kept in the context so a step can set it during execution and Verify can read it
        ''' afterwards.
        ''' </summary>
        Public Property IgnoreMissingOutput(context As BatchProcessExecutionContext) As Boolean
            Get
                Return context.GetObject(Of Boolean)("IgnoreMissingOutput")
            End Get
            Set(value As Boolean)
                context.SetObject(Of Boolean)("IgnoreMissingOutput", value)
            End Set
        End Property

        Public Overridable ReadOnly Property Definition(context As BatchProcessExecutionContext) As PrintModeOutputSection
            Get
                If String.IsNullOrEmpty(Me.DefinitionRef) Then
                    Throw New InvalidOperationException("No definition reference in export process step.")
                End If
                ' Looks up the section by reference under the profile root of the current mode's
                ' application; callers narrow it to their own section type.
                Return Me.Mode(context).Application.Profile.Root.FindChild(Of PrintModeOutputSection)(Me.DefinitionRef)
            End Get
        End Property

        ''' <summary>
        ''' Throws when the context holds no document. Non-drawing documents skip every check.
        ''' </summary>
        Public Overrides Sub DoExecute(context As BatchProcessExecutionContext, token As Threading.CancellationToken)
            MyBase.DoExecute(context, token)
            Dim doc = Me.Document(context)
            If doc Is Nothing Then
                Throw New InvalidOperationException("No document in batch execution context.")
            End If
            If doc.Type = DocumentType.Drawing Then
                Dim oDef As PrintModeOutputSection = Me.Definition(context)
                ' Only drawings with this option set are filtered; every other document passes
                ' unchanged.
                If oDef.ExportMatchingConfigurationSheetOnly Then
                    ' Published by ExportBatchProcessStep for the current task.
                    Dim expectedConfigurationName As String = context.GetObject(Of String)("ReferencedConfigurationName")
                    If doc Is Nothing Then
                        Throw New InvalidOperationException("No document in batch execution context.")
                    End If
                    If oDef.ExportSheets Then
                        ' Single-sheet mode: only the sheet named by the store step is checked.
                        Dim activeSheetName() As String = {context.GetObject(Of String)("ActiveSheetName")}
                        Dim referencedConfigurationName As String = doc.GetFeaturesByType(FeatureType.DrawingSheet).Where((Function(s) s.Name = activeSheetName(0))).Cast(Of IDrawingSheet).FirstOrDefault().ReferencedConfiguration
                        ' VB string comparison treats Nothing and an empty string as equal here.
                        If expectedConfigurationName <> referencedConfigurationName Then
                            Dim matchSection As VariableSection = oDef.MatchConfigurationsUsingVariable
                            ' Without a match variable, any differing configuration name skips the
                            ' step.
                            If matchSection Is Nothing Then
                                Throw New ConfigurationMismatchException($"Referenced configuration mismatch: expected {expectedConfigurationName}, found {referencedConfigurationName}")
                            End If
                            Dim parentDocumentPath As String = context.GetObject(Of String)("ParentDocumentPath")
                            Dim parentContext As BatchMode = Me.Mode(context)
                            Dim expectedValue As String = Nothing
                            Dim actualValue As String = Nothing
                            Using parentDocument = Me.DocumentContext(context).GetDocument(parentDocumentPath)
                                ' The parent document is read so that BOM rows can be built for
                                ' both configurations.
                                parentDocument.Read(CancellationToken.None)
                                Using reference As New DocumentReference(Function() parentContext, parentDocument, expectedConfigurationName)
                                    Using row As New BomRow(parentContext, reference, Nothing)
                                        ' The variable is looked up by the section Id; a missing
                                        ' variable leaves the value as Nothing.
                                        Dim v = row.Variable(matchSection.Id)
                                        If v IsNot Nothing Then
                                            expectedValue = v.Value
                                        End If
                                    End Using
                                End Using
                                Using expectedReference As New DocumentReference(Function() parentContext, parentDocument, referencedConfigurationName)
                                    Using row = New BomRow(parentContext, expectedReference, Nothing)
                                        Dim v = row.Variable(matchSection.Id)
                                        If v IsNot Nothing Then
                                            actualValue = v.Value
                                        End If
                                    End Using
                                End Using
                                ' Example: the expected configuration is Long and the sheet
                                ' references Short. If both rows report the same value for the
                                ' variable, the export continues; differing values skip it, and
                                ' two missing variables count as equal.
                                If expectedValue <> actualValue Then
                                    Throw New ConfigurationMismatchException($"Referenced configuration mismatch: variable values did not match: expected {expectedValue}, found {actualValue}")
                                End If
                            End Using
                        End If
                    Else
                        ' Multi-sheet mode: collects the names of sheets whose configuration
                        ' matches, either directly or through the variable.
                        Dim sheets As New List(Of String)
                        For Each sheet In doc.GetFeaturesByType(FeatureType.DrawingSheet).Cast(Of IDrawingSheet)
                            Dim referencedConfigurationName As String = sheet.ReferencedConfiguration
                            If expectedConfigurationName = referencedConfigurationName Then
                                sheets.Add(sheet.Name)
                            Else
                                Dim matchSection As VariableSection = oDef.MatchConfigurationsUsingVariable
                                If matchSection Is Nothing Then
                                    ' One differing sheet without a match variable skips the whole
                                    ' step, not just that sheet.
                                    Throw New ConfigurationMismatchException($"Referenced configuration mismatch: expected {expectedConfigurationName}, found {referencedConfigurationName}")
                                End If
                                Dim parentDocumentPath As String = context.GetObject(Of String)("ParentDocumentPath")
                                Dim parentContext As BatchMode = Me.Mode(context)
                                Dim expectedValue As String = Nothing
                                Dim actualValue As String = Nothing
                                ' The parent document is opened and read again for each sheet
                                ' whose configuration differs.
                                Using parentDocument = Me.DocumentContext(context).GetDocument(parentDocumentPath)
                                    parentDocument.Read(CancellationToken.None)
                                    Using reference As New DocumentReference(Function() parentContext, parentDocument, expectedConfigurationName)
                                        Using row As New BomRow(parentContext, reference, Nothing)
                                            Dim v = row.Variable(matchSection.Id)
                                            If v IsNot Nothing Then
                                                expectedValue = v.Value
                                            End If
                                        End Using
                                    End Using
                                    Using expectedReference As New DocumentReference(Function() parentContext, parentDocument, referencedConfigurationName)
                                        Using row = New BomRow(parentContext, expectedReference, Nothing)
                                            Dim v = row.Variable(matchSection.Id)
                                            If v IsNot Nothing Then
                                                actualValue = v.Value
                                            End If
                                        End Using
                                    End Using
                                    ' Unlike the single-sheet branch, a value mismatch here only
                                    ' leaves this sheet out.
                                    If expectedValue = actualValue Then
                                        sheets.Add(sheet.Name)
                                    End If
                                End Using
                            End If
                        Next
                        ' Stored even when no sheet matched; an empty list replaces any earlier
                        ' list under this key.
                        context.SetObject(Of List(Of String))("IncludeSheets", sheets)
                    End If
                End If
            End If
        End Sub

    End Class

End Namespace
