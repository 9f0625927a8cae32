' Holds features by name with case-insensitive ordinal keys, so Boss1 and BOSS1 address one entry,
' and disposes every stored feature when the dictionary itself is disposed.
Imports System.Runtime.Serialization

<Serializable()>
Public Class FeatureDictionary : Inherits Dictionary(Of String, IFeature) : Implements IDisposable
    Private disposedValue As Boolean ' To detect redundant calls

    Public Sub New()
        MyBase.New(StringComparer.OrdinalIgnoreCase)
    End Sub

    ''' <summary>
    ''' Deserialization constructor that the inherited serialization support needs in order to
    ''' rebuild an instance.
    ''' </summary>
    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)
    End Sub

    Public Overrides Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.GetObjectData(info, context)
    End Sub

    Protected Overridable Overloads Sub Dispose(disposing As Boolean)
        If Not disposedValue Then
            If disposing Then
                Dim keyValuePairsToDispose() As KeyValuePair(Of String, IFeature) = Me.ToArray()
                For Each valueToDispose As IFeature In Me.Values
                    valueToDispose.Dispose()
                Next
                ' Clearing after disposal leaves no disposed feature reachable by key;
                ' disposedValue makes a second Dispose call do nothing.
                Me.Clear()
            End If
        End If
        disposedValue = True
    End Sub

    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

End Class
