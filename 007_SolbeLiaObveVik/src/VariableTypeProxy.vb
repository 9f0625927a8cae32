' Abstract base for variable type proxies: it holds a required VariableProxy, declares the
' editor-presenter factory, and offers change hooks that subclasses override. Default values flow
' through DefaultValue, which asks the variable's DefaultValueType to compute a value using this
' proxy as provider. ApplyDefaultValue and ForceDefaultValue either hand an expression over as a
' function or write the literal value. The expression-provider functions resolve configuration,
' cut-list and model file names, first from the item's BOM row when the variable belongs to an
' Item, otherwise from the proxy source's referenced configuration and document.
Imports System.ComponentModel
Imports SolbeLia.ObveVik.UsageRecorder
Imports SolbeLia.Library

Namespace SolbeLia.ObveVik

''' <summary>
''' Base class for UIs capable of modifying the value of a variable.
''' </summary>
Public MustInherit Class VariableTypeProxy
    Implements INotifyPropertyChanged, IDefaultValueProvider, IDocumentExpressionDefaultValueProvider, IDisposable

    ''' <summary>
    ''' Set once in the constructor and never replaced, so subclasses can rely on it being non-null.
    ''' </summary>
    Private _variable As VariableProxy

    Public ReadOnly Property Variable() As VariableProxy
        Get
            Return _variable
        End Get
    End Property

    Public Sub New(variable As VariableProxy)
        ' Fails fast with a message naming the concrete type, such as "Failed to create object of
        ' type ListVariableTypeProxy. Parameter of type VariableProxy is null."
        If variable Is Nothing Then
            Dim message As String = String.Format("Failed to create object of type {0}. Parameter of type {1} is null.", Me.GetType.Name, GetType(VariableProxy).Name)
            Throw New ArgumentNullException("variable", message)
        End If
        _variable = variable
    End Sub


    Public MustOverride Function CreateEditorPresenter(documentManagerMode As DocumentManagerMode) As InputPresenterBase

    ''' <summary>
    ''' Returns whether the change was handled. The base handles nothing, and ListVariableTypeProxy
    ''' calls this first and then refreshes its filters.
    ''' </summary>
    Public Overridable Function HandleCacheItemValueChanged(item As CacheItem) As Boolean
        Return False ' not handled
    End Function

    ''' <summary>
    ''' Subclasses override this to raise changes for their typed properties; the toggle, date and
    ''' list proxies all call the base first.
    ''' </summary>
    Public Overridable Sub NotifyValueChanged()
        ' default implementation does nothing
    End Sub

#Region "INotifyPropertyChanged"
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Protected Overridable Sub OnPropertyChanged(e As PropertyChangedEventArgs)
        RaiseEvent PropertyChanged(Me, e)
    End Sub
#End Region

#Region "Default Value Methods"

    ''' <summary>
    ''' Passes this proxy to the variable's default-value type, letting that type use whatever
    ''' provider interfaces the concrete proxy implements. With no default-value type the result is
    ''' an empty string.
    ''' </summary>
    Public Overridable ReadOnly Property DefaultValue() As String Implements IDefaultValueProvider.DefaultValue
        Get
            Dim variableDefinition As VariableSection = Me.Variable.Definition
            If Me.Variable.DefaultValueType IsNot Nothing Then
                Return Me.Variable.DefaultValueType.GetDefaultValue(Me)
            End If
            Return String.Empty
        End Get
    End Property

    Public Overridable ReadOnly Property OverrideHasDefaultValue As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' True unless a subclass overrides it; the toggle proxy ties it to a non-empty FalseValue.
    ''' </summary>
    Public Overridable ReadOnly Property CanBeDeleted As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Nothing and an empty string both count as empty.
    ''' </summary>
    Protected ReadOnly Property IsValueEmpty As Boolean
        Get
            Return String.IsNullOrEmpty(Me.Variable.Value)
        End Get
    End Property


    ''' <summary>
    ''' Expression defaults are always handed over as a function, whatever the current value. Other
    ''' default types are written only when ApplyWhenEmpty is set and the value is empty, and a
    ''' filled value is then left alone.
    ''' </summary>
    Public Overridable Sub ApplyDefaultValue()
        If Me.Variable.DefaultValueType Is Nothing Then
            Return
        End If

        If TypeOf Me.Variable.DefaultValueType Is DocumentExpressionDefaultValue Then
            Me.Variable.SetExpressionDefaultValue(Function() DefaultValue)

        ElseIf Me.Variable.DefaultValueType.ApplyWhenEmpty AndAlso IsValueEmpty Then
            Me.Variable.Value = Me.DefaultValue
            Me.Variable.SetDefaultValue(Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Same split as ApplyDefaultValue but without the empty check, so a literal default overwrites
    ''' any current value.
    ''' </summary>
    Public Overridable Sub ForceDefaultValue()
        If Me.Variable.DefaultValueType Is Nothing Then
            Return
        End If
        If TypeOf Me.Variable.DefaultValueType Is DocumentExpressionDefaultValue Then
            Me.Variable.SetExpressionDefaultValue(Function() DefaultValue)
        Else
            Me.Variable.Value = Me.DefaultValue
            Me.Variable.SetDefaultValue(Nothing)
        End If
    End Sub

#End Region

#Region "IDocumentExpressionDefaultValueProvider"

    ''' <summary>
    ''' Returns "@@@" when the variable belongs to an Item whose BOM row is a cut-list item, and
    ''' "@@" in every other case.
    ''' </summary>
    Public Function GetConfigurationSeparator() As String Implements IDocumentExpressionDefaultValueProvider.GetConfigurationSeparator
        If TypeOf Variable Is ItemVariableProxy Then
            Dim itemVariable As ItemVariableProxy = DirectCast(Me.Variable, ItemVariableProxy)
            If TypeOf itemVariable.ProxySource Is Item Then
                Dim proxyItem As Item = DirectCast(itemVariable.ProxySource, Item)
                If proxyItem.BomRow.IsCutListItem Then
                    Dim name As String = proxyItem.BomRow.ActiveConfiguration.Feature.Name
                    Return "@@@"
                End If
            End If
        End If
        Return "@@"
    End Function

    ''' <summary>
    ''' A cut-list item takes the name of its active configuration's feature. Otherwise the result
    ''' is the referenced configuration's name, or an empty string when there is none.
    ''' </summary>
    Public Function GetConfigurationName() As String Implements IDocumentExpressionDefaultValueProvider.GetConfigurationName
        If TypeOf Variable Is ItemVariableProxy Then
            Dim itemVariable As ItemVariableProxy = DirectCast(Me.Variable, ItemVariableProxy)
            If TypeOf itemVariable.ProxySource Is Item Then
                Dim proxyItem As Item = DirectCast(itemVariable.ProxySource, Item)
                If proxyItem.BomRow.IsCutListItem Then
                    Dim name As String = proxyItem.BomRow.ActiveConfiguration.Feature.Name
                    Return name
                End If
            End If
        End If
        If Me.Variable.ProxySource.ReferencedConfiguration Is Nothing Then
            Return String.Empty
        End If
        Return Me.Variable.ProxySource.ReferencedConfiguration.ConfigurationName
    End Function

    Public Function GetCutListItemName() As String Implements IDocumentExpressionDefaultValueProvider.GetCutListItemName
        ' Finds the document from the BOM row when one is given, otherwise from docRef. An already
        ' loaded document is reused; otherwise it is loaded by full path, and a file missing on
        ' disk gives an empty name.
        Dim getNameFromBomRow As Func(Of BomRow, DocumentReference, String) = Function(sourceRow As BomRow, docRef As DocumentReference) As String
                                                                                  Dim document As SolbeLia.Interfaces.Cad.IDocument
                                                                                  If sourceRow Is Nothing Then
                                                                                      If docRef.Document Is Nothing Then
                                                                                          If Not IO.File.Exists(docRef.FullPath) Then
                                                                                              Return String.Empty
                                                                                          End If
                                                                                          document = docRef.DocumentReferences.GetDocument(docRef.FullPath, Nothing)
                                                                                      Else
                                                                                          document = docRef.Document
                                                                                      End If
                                                                                  Else
                                                                                      If sourceRow.ReferencedDocument Is Nothing OrElse sourceRow.ReferencedDocument.Document Is Nothing Then
                                                                                          If Not IO.File.Exists(sourceRow.FullPath) Then
                                                                                              Return String.Empty
                                                                                          End If
                                                                                          document = sourceRow.Mode.DocumentReferences.GetDocument(sourceRow.FullPath, Nothing)
                                                                                      Else
                                                                                          document = sourceRow.ReferencedDocument.Document
                                                                                      End If
                                                                                  End If

                                                                                  ' The cut-list name is the name of the first child
                                                                                  ' of the first feature of type ParentFeature, taken
                                                                                  ' in the order the dictionaries enumerate their
                                                                                  ' values.
                                                                                  Dim parentFeature As Interfaces.Cad.IFeature = (From f In document.Features.Values
                                                                                                           Where f.Type = Interfaces.Cad.FeatureType.ParentFeature).FirstOrDefault
                                                                                  If parentFeature Is Nothing Then
                                                                                      Trace.TraceError("Parent feature was nothing. Return empty cut-list name.")
                                                                                      Return String.Empty
                                                                                  End If

                                                                                  Dim firstFeature As Interfaces.Cad.IFeature = parentFeature.ChildFeatures.Values.FirstOrDefault
                                                                                  If firstFeature Is Nothing Then
                                                                                      Trace.TraceError("First child feature of parent feature was null. Return empty cut-list name.")
                                                                                      Return String.Empty
                                                                                  End If
                                                                                  Dim cutListName = firstFeature.Name
                                                                                  Trace.TraceError($"Return cut-list-name: {cutListName}")
                                                                                  Return cutListName
                                                                              End Function

        ' For an Item, the name depends on the BOM row. A non-part cut-list row returns its
        ' referenced feature name, another non-part row returns an empty string, and a part scans
        ' its own document. Any other variable uses the proxy source's referenced configuration.
        Using traceScope As New TraceCategory
            If TypeOf Variable Is ItemVariableProxy Then
                Dim itemVariable As ItemVariableProxy = DirectCast(Me.Variable, ItemVariableProxy)
                If TypeOf itemVariable.ProxySource Is Item Then
                    Dim proxyItem As Item = DirectCast(itemVariable.ProxySource, Item)
                    Dim internalBomRow As BomRow = proxyItem.InternalBomRow
                    If Not internalBomRow.IsPart Then
                        Trace.WriteLine("BomRow is not a part.")
                        If internalBomRow.IsCutListItem Then
                            Trace.WriteLine("BomRow is a cut-list-item")
                            If proxyItem.ReferencedConfiguration IsNot Nothing Then
                                Trace.WriteLine($"Returning cut list name: {proxyItem.ReferencedConfiguration.ReferencedFeatureName}")
                                Return proxyItem.ReferencedConfiguration.ReferencedFeatureName
                            Else
                                Trace.TraceError("Referenced configuration was null. Returning empty cut-list name.")
                                Return String.Empty
                            End If
                        Else
                            Trace.TraceError("BomRow was not a cut-list-item. Returning empty cut-list name.")
                            Return String.Empty
                        End If
                    Else
                        Trace.WriteLine("BomRow is a part.")
                        ' the variable is defined on a part
                        Dim firstCutListName As String = String.Empty
                        Using New TraceCategory("GetFirstCutListName")
                            ' Returning inside Using still disposes the nested trace scope before
                            ' the value leaves the method.
                            Return getNameFromBomRow.Invoke(internalBomRow, Nothing)
                        End Using
                    End If
                End If
            End If
            If Me.Variable.ProxySource.ReferencedConfiguration Is Nothing Then
                Return String.Empty
            End If
            ' When the configuration has no feature, the name falls back to scanning the
            ' referenced document for its first cut-list feature.
            If Me.Variable.ProxySource.ReferencedConfiguration.Feature Is Nothing Then
                Return getNameFromBomRow.Invoke(Nothing, Me.Variable.ProxySource.ReferencedDocument)
            End If
            Return Me.Variable.ProxySource.ReferencedConfiguration.Feature.Name
        End Using
    End Function

    ''' <summary>
    ''' Returns the referenced document's file name, or an empty string when there is no referenced
    ''' document.
    ''' </summary>
    Public Function GetModelFileName() As String Implements IDocumentExpressionDefaultValueProvider.GetModelFileName
        If Me.Variable.ProxySource.ReferencedDocument Is Nothing Then
            Return String.Empty
        End If
        Return Variable.ProxySource.ReferencedDocument.FileName
    End Function

#End Region

    ''' <summary>
    ''' The base proxy is not interested in any cache item, and a subclass overrides this to
    ''' subscribe.
    ''' </summary>
    Public Overridable Function IsInterestedInValueChanges(cacheItem As CacheItem) As Boolean
        Return False
    End Function

    Private disposedValue As Boolean

    ''' <summary>
    ''' Only marks the proxy as disposed, so repeated calls do nothing more.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            Me.disposedValue = True
        End If
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
End Class

End Namespace
