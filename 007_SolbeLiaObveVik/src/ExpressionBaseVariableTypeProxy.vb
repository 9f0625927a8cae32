' Shares format handling for variable type proxies whose value depends on a format expression.
' ParseFormatVariables turns a format string into parts through the root section's profile
' expression service. It keeps the ids of the variable parts and maps each one to its primary
' target's parameter path, and IsFormatVariable later checks change ids against those paths. The
' helpers resolve a reference by searching the root section for a VariableSection with that id.
Imports SolbeLia.Library

Namespace SolbeLia.ObveVik
    Public MustInherit Class ExpressionBaseVariableTypeProxy
        Inherits VariableTypeProxy

        ''' <summary>
        ''' Holds Nothing until ParseFormatVariables first runs.
        ''' </summary>
        Private _formatVariables As List(Of String)
        ''' <summary>
        ''' Can be shorter than _formatVariables, because ids whose section is missing or whose path
        ''' is blank are left out.
        ''' </summary>
        Private _formatVariablePaths As List(Of String)

        Public ReadOnly Property FormatVariables As List(Of String)
            Get
                Return _formatVariables
            End Get
        End Property

        Public ReadOnly Property FormatVariablePaths As List(Of String)
            Get
                Return _formatVariablePaths
            End Get
        End Property

        Friend Sub New(variable As VariableProxy)
            MyBase.New(variable)
        End Sub

        Protected ReadOnly Property VariableSection As VariableSection
            Get
                Return Variable.Definition
            End Get
        End Property
        Protected ReadOnly Property VariableType As VariableTypeSection
            Get
                Return Variable.Definition.Type
            End Get
        End Property

        Protected Sub ParseFormatVariables(format As String)
            ' Both lists are replaced on each call, so a blank format clears the results of an
            ' earlier parse.
            _formatVariables = New List(Of String)
            _formatVariablePaths = New List(Of String)
            If String.IsNullOrWhiteSpace(format) Then Exit Sub

            Dim engine = VariableType.Variable.RootSection.CreateProfileExpressionService()
            Dim exFormat = engine.ConvertToExpression(format)
            For Each applyValue In exFormat
                If TypeOf applyValue Is VariableSectionPart Then
                    Dim sectionPart = CType(applyValue, VariableSectionPart)
                    _formatVariables.Add(sectionPart.Id)
                End If
            Next

            For Each varRef In _formatVariables
                Dim varPath = GetVariablePath(varRef)
                If Not String.IsNullOrWhiteSpace(varPath) Then
                    _formatVariablePaths.Add(varPath)
                End If
            Next
        End Sub

        Protected Function GetVariablePath(variableRef As String) As String
            Dim section = VariableSection.Root.FindChild(Of VariableSection)(variableRef)
            If section Is Nothing Then Return String.Empty
            Return section.PrimaryTarget.ParameterPath
        End Function

        Protected Function GetPrimaryTargetCustomPropertyName(variableRef As String) As String
            Dim propName As String
            Dim section = VariableSection.Root.FindChild(Of VariableSection)(variableRef)
            If section Is Nothing Then Return String.Empty
            Dim paramPath = section.PrimaryTarget.ParameterPath
            If String.IsNullOrWhiteSpace(paramPath) Then Return String.Empty
            ' Only a path with exactly one '@' yields a name: "Title@Doc" returns "Title", while
            ' "Title" or "a@b@c" return String.Empty.
            Dim paramPathArray = paramPath.Split(New Char() {"@"c})
            If paramPathArray.Count <> 2 Then
                Return String.Empty
            Else
                propName = paramPathArray.First
                Return propName
            End If
        End Function

        Protected Function GetVariableValue(variableRef As String) As String
            Dim section = VariableSection.Root.FindChild(Of VariableSection)(variableRef)
            If section Is Nothing Then Return String.Empty
            ' A missing section or proxy source gives String.Empty, but a missing or disposed
            ' source variable gives Nothing; IsNullOrWhiteSpace and IsNullOrEmpty treat both
            ' alike.
            If Variable.ProxySource Is Nothing Then Return String.Empty

            Dim sourceVariable = Variable.ProxySource.Item(section.Id)
            If sourceVariable Is Nothing OrElse sourceVariable.IsDisposed Then
                Return Nothing
            Else
                Return sourceVariable.Value
            End If

        End Function

        Protected Function IsFormatVariable(id As String) As Boolean
            ' Compares against resolved parameter paths, not section ids, so the id passed in must
            ' be in path form.
            Return FormatVariablePaths.Contains(id)
        End Function

    End Class
End Namespace
