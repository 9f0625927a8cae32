Imports System.Runtime.Serialization
Imports System.ComponentModel

<DataContract()>
<KnownType("GetConcreteSubClasses")>
Partial Public MustInherit Class Command
  Implements INotifyPropertyChanged


#Region "Add Command"

  ''' <summary>
  ''' The known types of a step's data contract (saved steps, the engine's channel): every class of
  ''' this assembly that can be created and assigned to Command; types in other assemblies are not
  ''' found. GetTypes throws ReflectionTypeLoadException if any type fails to load.
  ''' </summary>
  Private Shared Iterator Function GetConcreteSubClasses() As IEnumerable(Of Type)
    For Each t As Type In GetType(Command).Assembly.GetTypes()
      If GetType(Command).IsAssignableFrom(t) AndAlso Not t.IsAbstract Then
        Yield t
      End If
    Next
  End Function

#End Region



End Class

Partial Public MustInherit Class CommandEnumerator
  Implements IEnumerator(Of Command)

  ''' <summary>
  ''' The flag is set on every call and the If body is empty, so repeated calls behave the same as
  ''' the first.
  ''' </summary>
  Protected Overridable Sub Dispose(disposing As Boolean)
    If Not Me.disposedValue Then
    End If
    Me.disposedValue = True
  End Sub

#Region "IDisposable Support"

  ' This code added by Visual Basic to correctly implement the disposable pattern.
  Public Sub Dispose() Implements IDisposable.Dispose
    ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
    Dispose(True)
    ' Tells the runtime not to run a finalizer for this instance once Dispose has run.
    GC.SuppressFinalize(Me)
  End Sub
#End Region

End Class

Public MustInherit Class PdmPathCommand
  Inherits PdmCommand


  ''' <summary>
  ''' IsRequired is not set, so a payload without PdmPath deserializes with Nothing here.
  ''' </summary>
  <DataMember()>
  <CommandArgument()>
  Public Property PdmPath As String


End Class
