' Name-keyed list of FeatureDefinition objects belonging to either a document or a parent feature,
' filled lazily from the document collection's data adapter. DoFill reconciles the list with the
' adapter's feature infos by name, updating matches and removing leftovers, while the string
' indexer doubles as find-or-create. Add and Remove go through the base class, which runs them on
' the dispatcher that created the collection. Invalidate re-arms filling and cascades to each
' child feature.
Imports System.Collections.Generic

Public Class FeatureDefinitionCollection

    Inherits ThreadedObservableCollection(Of FeatureDefinition)

#Region "Properties"

    Private _parentFeature As FeatureDefinition
    Public ReadOnly Property ParentFeature() As FeatureDefinition
        Get
            Return _parentFeature
        End Get
    End Property

    Private _parentDocument As Document
    Public ReadOnly Property ParentDocument() As Document
        Get
            Return _parentDocument
        End Get
    End Property


    ''' <summary>
    ''' Matches with String.Equals, so case matters, and a Nothing name matches only a feature whose
    ''' Name is Nothing. A miss creates a feature under the same parent, names it and adds it, so
    ''' the indexer always returns a feature and reading it can grow the collection.
    ''' </summary>
    Default Public Overloads ReadOnly Property Item(name As String) As FeatureDefinition
        Get
            Dim s As FeatureDefinition = Nothing

            Try
                For Each e In Me
                    If e.Name Is Nothing Then
                        If name Is Nothing Then
                            s = e
                            Exit For
                        End If
                    Else
                        If e.Name.Equals(name) Then
                            s = e
                            Exit For
                        End If
                    End If
                Next

            
                If s Is Nothing Then

                    If _parentFeature Is Nothing Then
                        s = New FeatureDefinition(_parentDocument)
                    Else
                        s = New FeatureDefinition(_parentFeature)
                    End If

                    s.Name = name

                    Add(s)
                End If
                Return s
            Catch ex As Exception
                Throw
            End Try

        End Get
    End Property

#End Region

#Region "Ctors / Init"

    Friend Sub New(ByVal parentDocument As Document)
        MyBase.New()
        Me._parentDocument = parentDocument
    End Sub

    ''' <summary>
    ''' Requires a non-null parent feature; its document is taken so DoFill can reach the adapter.
    ''' </summary>
    Friend Sub New(ByVal parentFeature As FeatureDefinition)
        MyBase.New()
        Me._parentFeature = parentFeature
        Me._parentDocument = parentFeature.Document
    End Sub

#End Region


    ''' <summary>
    ''' Returns True only when an adapter exists and no error occurs; with no adapter it returns
    ''' False, so the next Fill tries again. Needs a parent document for the trace and the adapter
    ''' lookup.
    ''' </summary>
    Protected Overrides Function DoFill() As Boolean

        Trace.WriteLine(String.Format("**** Filling Feature collection of {0} ****", _parentDocument.FileName))

        Dim retVal As Boolean = False

        Dim dataAdapter As Interfaces.IDocumentDataAdapter = _parentDocument.Documents.DataAdapter

        If dataAdapter IsNot Nothing Then

            ' Example: holding Hole1 and Fillet2 while the adapter reports Hole1 and Cut3 updates
            ' Hole1, adds Cut3 and removes Fillet2.
            Try

                ' Get a refcopy of all items to check which are not in the 
                ' features list any longer
                Dim cachedFeatures As List(Of FeatureDefinition) = Me.ToList()

                ' Get the feature infos of the adapter
                Dim featureInfos As Interfaces.FeatureInfoCollection

                If _parentFeature Is Nothing Then
                    featureInfos = dataAdapter.GetFeatures(_parentDocument)
                Else
                    featureInfos = dataAdapter.GetFeatures(_parentFeature)
                End If

                For Each featureInfo As Interfaces.IFeatureInfo In featureInfos

                    ' The indexer creates missing entries, so feature is never Nothing here; new
                    ' features are added by the indexer and then get Type, NativeIdentifier and
                    ' IsSuppressed in the update branch below.
                    Dim feature As FeatureDefinition = Me(featureInfo.Name)

                    If feature Is Nothing Then
                        ' Make a new feature
                        If _parentFeature Is Nothing Then
                            feature = New FeatureDefinition(featureInfo, _parentDocument)
                        Else
                            feature = New FeatureDefinition(featureInfo, _parentFeature)
                        End If
                        feature.Document = _parentDocument
                        Add(feature)
                    Else
                        cachedFeatures.Remove(feature)

                        ' Feature already exists, update its properties
                        feature.Type = featureInfo.Type
                        feature.NativeIdentifier = featureInfo.NativeIdentifier
                        feature.IsSuppressed = featureInfo.IsSuppressed

                    End If

                Next

                ' Features still in the snapshot were not reported by the adapter this time.
                For Each cf In cachedFeatures
                    Remove(cf)
                Next

                retVal = True

            Catch ex As Exception
                ' Any adapter or reconciliation error is wrapped, keeping the original as
                ' InnerException.
                Throw New CadException("Error while retrieving features from adapter.", ex)
            End Try

        End If

        Trace.WriteLine(String.Format("**** Finished filling Feature collection of {0} ****", _parentDocument.FileName))

        Return retVal
    End Function

    ''' <summary>
    ''' The base call re-arms filling for this level; each child feature is then invalidated too.
    ''' </summary>
    Public Overrides Sub Invalidate()

        MyBase.Invalidate()


        Dim fileName As String
        If Me.ParentFeature Is Nothing Then
            fileName = Me.ParentDocument.FileName
        Else
            fileName = Me.ParentFeature.Name
        End If

        For Each feature In Me
            feature.Invalidate()
        Next

    End Sub

End Class
