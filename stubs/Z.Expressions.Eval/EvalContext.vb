' Stands in for Z.Expressions.EvalContext of Z.Expressions.Eval (Eval Expression.NET, paid, not served):
' the members the ObveVik profile model calls. Parsing and evaluation are handed on to DynamicExpresso.
Imports System.Collections
Imports System.Collections.Generic
Imports System.Globalization
Imports System.Linq
Imports System.Reflection
Imports DynamicExpresso

Namespace Z.Expressions

    ''' <summary>
    ''' Compiles C#-like expression text into a delegate that reads its variables from a dictionary.
    ''' Registered types can be named in the text; the static methods of types registered with
    ''' RegisterStaticMethod can be called without the type name; an alias names a registered type
    ''' ("xpr" for "Expressions") or one of its methods ("IIf" for "Expressions.IIf").
    ''' </summary>
    Public Class EvalContext

        Private ReadOnly _types As New List(Of Type)
        Private ReadOnly _staticMethodTypes As New List(Of Type)
        Private ReadOnly _aliases As New Dictionary(Of String, String)

        Public Property BindingFlags As BindingFlags = BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.Static

        Public Property IsCaseSensitive As Boolean = True

        Public Sub RegisterType(ParamArray types As Type())
            _types.AddRange(types)
        End Sub

        Public Sub RegisterStaticMethod(ParamArray types As Type())
            _staticMethodTypes.AddRange(types)
        End Sub

        Public Sub RegisterAlias(aliasName As String, name As String)
            _aliases(aliasName) = name
        End Sub

        ''' <summary>
        ''' Compiles the expression with the given variables (name and type). The delegate takes the
        ''' values of the variables the expression uses, by name; a missing value or one that does not
        ''' convert to the variable's type gives the type's default. Without case sensitivity, names
        ''' that differ only in case are one variable. An empty expression gives Nothing and reads no variable.
        ''' </summary>
        Public Function Compile(code As String, parameterTypes As IDictionary(Of String, Type)) As Func(Of IDictionary, Object)
            If String.IsNullOrWhiteSpace(code) Then Return Function(values As IDictionary) Nothing
            Dim interpreter = CreateInterpreter()
            Dim nameComparer = If(IsCaseSensitive, StringComparer.Ordinal, StringComparer.OrdinalIgnoreCase)
            Dim declared = If(parameterTypes, New Dictionary(Of String, Type)).
                GroupBy(Function(p) p.Key, nameComparer).Select(Function(g) g.First()).
                Select(Function(p) New Parameter(p.Key, If(p.Value, GetType(Object)))).ToArray()
            Dim lambda = interpreter.Parse(code, declared)
            Return Function(values As IDictionary) lambda.Invoke(lambda.UsedParameters.Select(Function(p) New Parameter(p.Name, p.Type, GetValue(values, p))))
        End Function

        Private Function CreateInterpreter() As Interpreter
            Dim options = InterpreterOptions.Default Or InterpreterOptions.LambdaExpressions
            If Not IsCaseSensitive Then options = options Or InterpreterOptions.CaseInsensitive
            Dim interpreter As New Interpreter(options)

            For Each registered In _types
                interpreter.Reference(registered)
            Next
            For Each registered In _staticMethodTypes
                For Each method In registered.GetMethods(BindingFlags.Public Or BindingFlags.Static).Where(Function(m) Not m.IsGenericMethodDefinition)
                    interpreter.SetFunction(method.Name, CreateDelegate(method))
                Next
            Next
            For Each pair In _aliases
                Dim aliasedType = FindType(pair.Value)
                If aliasedType IsNot Nothing Then
                    interpreter.Reference(aliasedType, pair.Key)
                    Continue For
                End If
                Dim separator = pair.Value.LastIndexOf("."c)
                If separator < 0 Then Continue For
                Dim owner = FindType(pair.Value.Substring(0, separator))
                If owner Is Nothing Then Continue For
                Dim methodName = pair.Value.Substring(separator + 1)
                For Each method In owner.GetMethods(BindingFlags.Public Or BindingFlags.Static).
                    Where(Function(m) String.Equals(m.Name, methodName, If(IsCaseSensitive, StringComparison.Ordinal, StringComparison.OrdinalIgnoreCase)) AndAlso Not m.IsGenericMethodDefinition)
                    interpreter.SetFunction(pair.Key, CreateDelegate(method))
                Next
            Next
            Return interpreter
        End Function

        Private Function FindType(name As String) As Type
            Dim comparison = If(IsCaseSensitive, StringComparison.Ordinal, StringComparison.OrdinalIgnoreCase)
            Return _types.Concat(_staticMethodTypes).FirstOrDefault(Function(t) String.Equals(t.Name, name, comparison) OrElse String.Equals(t.FullName, name, comparison))
        End Function

        Private Shared Function CreateDelegate(method As MethodInfo) As [Delegate]
            Dim signature = method.GetParameters().Select(Function(p) p.ParameterType).Concat({method.ReturnType}).ToArray()
            Return method.CreateDelegate(System.Linq.Expressions.Expression.GetDelegateType(signature))
        End Function

        Private Function GetValue(values As IDictionary, parameter As Parameter) As Object
            Dim value As Object = Nothing
            If values IsNot Nothing Then
                If values.Contains(parameter.Name) Then
                    value = values(parameter.Name)
                ElseIf Not IsCaseSensitive Then
                    For Each key In values.Keys
                        If String.Equals(Convert.ToString(key, CultureInfo.InvariantCulture), parameter.Name, StringComparison.OrdinalIgnoreCase) Then
                            value = values(key)
                            Exit For
                        End If
                    Next
                End If
            End If
            Dim type = parameter.Type
            If value Is Nothing OrElse type.IsInstanceOfType(value) Then Return If(value, DefaultOf(type))
            Try
                Return Convert.ChangeType(value, If(Nullable.GetUnderlyingType(type), type), CultureInfo.InvariantCulture)
            Catch ex As Exception When TypeOf ex Is FormatException OrElse TypeOf ex Is InvalidCastException OrElse TypeOf ex Is OverflowException
                Return DefaultOf(type)
            End Try
        End Function

        Private Shared Function DefaultOf(type As Type) As Object
            Return If(type.IsValueType, Activator.CreateInstance(type), Nothing)
        End Function

    End Class

End Namespace
