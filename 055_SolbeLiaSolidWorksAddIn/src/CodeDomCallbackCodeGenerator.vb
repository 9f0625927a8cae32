' Generates sample source for a partial class named SwAddin, with one public method per callback
' name taken from the base class's two name lists. Each invoke method calls this.InvokeCommand
' with its own name as a string literal. Each enable method returns
' CommandManager.GetCommandState(name) as an Int32. The CodeDom tree is rendered in whatever
' language name the constructor received, and the result is returned as a string.
Option Explicit On

Imports System.CodeDom
Imports System.CodeDom.Compiler
Imports System.Collections.Generic
Imports System.IO
Imports System.Linq
Imports System
Imports System.Text.RegularExpressions


Friend Class CodeDomCallbackCodeGenerator
    Inherits CallbackCodeGenerator

    Private _language As String

    Friend Sub New(invokeMethodNames As IEnumerable(Of String), enableMethodNames As IEnumerable(Of String), language As String)
        MyBase.New(invokeMethodNames, enableMethodNames)
        ' The language name is only used later, when GenerateSampleCode creates the CodeDom
        ' provider.
        Me._language = language
    End Sub

    Friend Overrides Function GenerateSampleCode() As String
        Dim builder As StringWriter = New StringWriter()
        Dim compileUnit As CodeCompileUnit = New CodeCompileUnit()
        ' Declare the namespace.
        Dim cwNamespace As CodeNamespace = New CodeNamespace("SolidWorksAddin")
        ' Add the comment to the namespace.
        cwNamespace.Comments.Add(New CodeCommentStatement("Comment out the namespace declaration."))
        ' Add the namespace to the compile unit.
        compileUnit.Namespaces.Add(cwNamespace)
        ' Import this code's current namespace.
        cwNamespace.Imports.Add(New CodeNamespaceImport(Me.[GetType]().Namespace))
        ' Declare a new type called SwAddin.
        Dim addinTypeDeclaration As CodeTypeDeclaration = New CodeTypeDeclaration()
        addinTypeDeclaration.IsClass = True
        addinTypeDeclaration.Name = "SwAddin"
        ' Add the declaration to the namespace.
        cwNamespace.Types.Add(addinTypeDeclaration)
        ' Set the class to partial.
        addinTypeDeclaration.IsPartial = True
        ' Add the comment to the type.
        addinTypeDeclaration.Comments.Add(New CodeCommentStatement("Change class name to match the derived add-in name."))

        For Each invokeMethodName As String In Me._invokeMethodNames
            Dim invokeMethod As CodeMemberMethod = New CodeMemberMethod()
            invokeMethod.Name = invokeMethodName
            invokeMethod.Attributes = MemberAttributes.[Public]
            ' Add the call to the base method.
            Dim method As CodeMethodReferenceExpression = New CodeMethodReferenceExpression(New CodeThisReferenceExpression(), "InvokeCommand")
            Dim methodCall As CodeMethodInvokeExpression = New CodeMethodInvokeExpression(method)
            ' The method's own name becomes the command key, wrapped in quotes as a raw snippet.
            ' For example, "OnOpen" emits InvokeCommand("OnOpen"). Quotes inside a name are not
            ' escaped.
            methodCall.Parameters.Add(New CodeSnippetExpression(String.Format("""{0}""", invokeMethodName)))
            invokeMethod.Statements.Add(methodCall)

            ' The region start and end are attached to the first and last generated methods. With
            ' a single name, one method carries both, and with no names no region is emitted.
            If invokeMethodName Is Me._invokeMethodNames.First() Then
                Dim startRegion As CodeRegionDirective = New CodeRegionDirective(CodeRegionMode.Start, "Command Callback Methods")
                invokeMethod.StartDirectives.Add(startRegion)
            End If

            If invokeMethodName Is Me._invokeMethodNames.Last() Then
                Dim endRegion As CodeRegionDirective = New CodeRegionDirective(CodeRegionMode.[End], String.Empty)
                invokeMethod.EndDirectives.Add(endRegion)
            End If

            addinTypeDeclaration.Members.Add(invokeMethod)
        Next

        For Each enableMethodName As String In Me._enableMethodNames
            Dim enableMethod As CodeMemberMethod = New CodeMemberMethod()
            enableMethod.Name = enableMethodName
            enableMethod.Attributes = MemberAttributes.[Public]
            enableMethod.ReturnType = New CodeTypeReference(GetType(System.Int32))
            ' Add the call to the base method.
            Dim method As CodeMethodReferenceExpression = New CodeMethodReferenceExpression(New CodeSnippetExpression("CommandManager"), "GetCommandState")
            Dim methodCall As CodeMethodInvokeExpression = New CodeMethodInvokeExpression(method)
            methodCall.Parameters.Add(New CodeSnippetExpression(String.Format("""{0}""", enableMethodName)))
            Dim statement As CodeMethodReturnStatement = New CodeMethodReturnStatement(methodCall)
            enableMethod.Statements.Add(statement)

            ' Enable methods get their own region, wrapped the same way as the invoke methods
            ' above.
            If enableMethodName Is Me._enableMethodNames.First() Then
                Dim startRegion As CodeRegionDirective = New CodeRegionDirective(CodeRegionMode.Start, "Command Enable Methods")
                enableMethod.StartDirectives.Add(startRegion)
            End If

            If enableMethodName Is Me._enableMethodNames.Last() Then
                Dim endRegion As CodeRegionDirective = New CodeRegionDirective(CodeRegionMode.[End], String.Empty)
                enableMethod.EndDirectives.Add(endRegion)
            End If

            addinTypeDeclaration.Members.Add(enableMethod)
        Next

        ' CreateProvider throws if no provider is registered for the language name, for example
        ' "CSharp" or "VisualBasic".
        Dim provider As CodeDomProvider = CodeDomProvider.CreateProvider(_language)
        Dim options As CodeGeneratorOptions = New CodeGeneratorOptions()
        ' Default generator options are used, and the code is written into the StringWriter whose
        ' text is returned.
        provider.GenerateCodeFromCompileUnit(compileUnit, builder, options)
        Return builder.ToString()
    End Function

End Class
