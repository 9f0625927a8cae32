' Observable list of ParameterInfo for one FeatureDefinition, searchable by name or by name and
' type. Fill brings the list in line with what the document's data adapter reports. It adds
' unknown names, keeps known ones, and removes names the adapter no longer returns. A flag limits
' Fill to the first call and to calls after Invalidate. A failed Fill restores the flag so the
' next call retries.
Imports SolbeLia.EnterpriseLibrary
Imports System.Collections.ObjectModel
Imports SolbeLia.Interfaces

Public Class ParameterDefinitionCollection
    Inherits ObservableCollection(Of ParameterInfo)


#Region "Controller"

    Private _parentFeature As FeatureDefinition
    ''' <summary>
    ''' Starts True so the first Fill queries the adapter.
    ''' </summary>
    Private _shouldFillParameters As Boolean = True

    Friend Sub New(ByVal parentFeature As FeatureDefinition)
        MyBase.New()

        Me._parentFeature = parentFeature
    End Sub

#End Region

#Region "Public Properties"

    Public ReadOnly Property ParentFeature() As FeatureDefinition
        Get
            Return _parentFeature
        End Get
    End Property

    Default Public Overloads ReadOnly Property Item(ByVal ParameterName As String) As ParameterInfo
        Get
            ' Linear scan that returns the first item with this name, or Nothing when none
            ' matches.
            Dim matches = From pd As ParameterInfo In Me.Items Where pd.Name = ParameterName _
                            Select pd

            If matches.Count > 0 Then
                Return matches(0)
            End If

            Return Nothing
        End Get
    End Property

    Default Public Overloads ReadOnly Property Item(ByVal ParameterName As String, ByVal ParameterType As ParameterType) As ParameterInfo
        Get
            Dim matches = From pd As ParameterInfo In Me.Items Where pd.Name = ParameterName _
                                And pd.Type = ParameterType _
                            Select pd

            If matches.Count > 0 Then
                Return matches(0)
            End If

            Return Nothing
        End Get
    End Property

    Friend Sub Fill()
        Dim allAdded As Boolean = False
        Dim documentDataAdapter = _parentFeature.Document.Documents.DataAdapter

        ' With the flag clear or no adapter, Fill does nothing and leaves the flag as it is. A
        ' Fill after an adapter appears still runs.
        If _shouldFillParameters And Not documentDataAdapter Is Nothing Then

            Try
                Me._shouldFillParameters = False

                ' Snapshot of the current items. Each one the adapter still reports is struck out,
                ' so what remains is stale. For example, with items A and B, and the adapter
                ' returning B and C, C is added, A is removed and B keeps its object.
                Dim removalList = Me.ToList
                Dim parameterList = documentDataAdapter.GetParameters(Me._parentFeature)

                For Each ip In parameterList
                    ' Matching is by name only, so an existing item is kept even if the adapter
                    ' reports a different type for it.
                    Dim existingItem As ParameterInfo = Me.Item(ip.Name)

                    If existingItem Is Nothing Then
                        Dim pi = New ParameterInfo(ip, _parentFeature)

                        Me.Add(pi)
                    Else
                        removalList.Remove(existingItem)
                    End If
                Next

                For Each iii In removalList
                    Me.Remove(iii)
                Next

                allAdded = True
            Catch ex As Exception
                ' Any failure, including one from Add or Remove, is wrapped in a CadException.
                ' Items already added or removed stay that way.
                Throw New CadException("Error while retrieving parameters from adapter.", ex)
            Finally
                ' allAdded is set only after both loops finish, so any exception re-arms the flag
                ' for the next Fill.
                If allAdded = False Then
                    Me._shouldFillParameters = True
                End If
            End Try

        End If
    End Sub

    Friend Sub Invalidate()
        Logging.LogVerbose(String.Format("Marking parameters of {0} to be invalidated.", Me.ParentFeature.Name))

        ' Only marks the list; the adapter is queried on the next Fill.
        Me._shouldFillParameters = True
    End Sub

    ''' <summary>
    ''' A Reset carries no old items, so a clear removes the parameters one at a time and the
    ''' feature announces each deletion.
    ''' </summary>
    Protected Overrides Sub ClearItems()
        While Count > 0
            RemoveItem(Count - 1)
        End While
    End Sub

#End Region


End Class
