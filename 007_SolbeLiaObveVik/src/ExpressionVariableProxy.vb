' Supplies a variable proxy whose value comes from a compiled assignment expression that is
' evaluated against the owning item. The constructor compiles the expression once. Each read
' invokes that delegate until a value has been written; after the first write, reads return the
' stored value instead. A non-null initial value takes priority over both paths, and a disposed
' proxy yields Nothing.
Imports System.Globalization

Imports SolbeLia.Library
Imports SolbeLia.Library.Diagnostics

Namespace SolbeLia.ObveVik

    Public Class ExpressionVariableProxy
        Inherits AssignmentVariableProxy

        Friend Sub New(item As Item, definition As AssignVariableValueSection, bomRow As BomRow, initialValue As String)
            MyBase.New(item, definition, bomRow, initialValue)
            ' Compilation runs after the base constructor so that AssignmentDefinition is already
            ' available. The resulting delegate is reused by every read that evaluates the
            ' expression.
            Me.CompileExpression()
        End Sub

        Private Sub CompileExpression()
            Me._delegate = Me.AssignmentDefinition.Compile(False)
        End Sub

        ''' <summary>
        ''' Becomes True on the first write and is never reset. From then on, reads return the
        ''' stored value and no longer evaluate the expression.
        ''' </summary>
        Private _hasBeenSet As Boolean = False

        Public Overrides Property Value As String
            Get
                If Me.IsDisposed Then
                    Return Nothing
                Else
                    ' An initial value takes precedence over both the stored value and the
                    ' expression, even after a write.
                    If Not Me.InitialValue Is Nothing Then
                        Return Me.InitialValue
                    Else
                        Using New TimeMeasure("Read expression variable " & Me.Name)
                            ' Once a value has been written, re-running the expression could
                            ' overwrite state set during this session, so the stored value is
                            ' returned as is.
                            If Me._hasBeenSet Then
                                'The local inner value has already been set during this session. 
                                'To preserve meaningful state, do not invoke delegate expression
                                Trace.WriteLine(String.Format("Expression variable '{0}' value has already been set...", Me.Definition.Name))
                                Dim storedValue = Me.GetValue()
                                Trace.WriteLine(String.Format("Expression value = '{0}'", storedValue))
                                Return storedValue
                            Else
                                Trace.WriteLine(String.Format("Getting expression variable '{0}' value...", Me.Definition.Name))
                                Dim rawValue As Object
                                Using New TimeMeasure("Invoking delegate")
                                    rawValue = Me._delegate.Invoke(Me.Item)
                                End Using

                                ' A null expression result is reported as an empty string rather
                                ' than Nothing.
                                If rawValue Is Nothing Then
                                    Trace.WriteLine("Value was nothing.")
                                    Return String.Empty
                                Else
                                    ' Invariant culture keeps the text independent of the current
                                    ' locale. For example, a Double 1.5 becomes "1.5", not "1,5".
                                    Dim result = Convert.ToString(rawValue, CultureInfo.InvariantCulture)
                                    Trace.WriteLine(String.Format("Get expression variable value '{0}'", result))
                                    Return result
                                End If
                            End If
                        End Using
                    End If
                End If
            End Get
            Set(value As String)
                Using New TraceCategory
                    Trace.WriteLine(String.Format("Setting expression variable value '{0}'", value))
                    ' The flag is raised before the value is stored, so every later read takes the
                    ' stored-value branch.
                    If Not Me._hasBeenSet Then
                        Trace.WriteLine("Expression variable value is set for the first time.")
                        Me._hasBeenSet = True
                    End If
                    MyBase.SetValue(value)
                End Using
            End Set
        End Property


    End Class

End Namespace
