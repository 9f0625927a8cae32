Imports SolbeLia.Interfaces
Imports SolbeLia.SolidWorks.Services
Imports SolidWorksX = SolidWorks.Interop.sldworks

Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst

Namespace Online

    ''' <summary>
    ''' Base class for selection value resolvers.
    ''' </summary>
    Public Class SelectionValueResolver

#Region " Private Fields "
        Private _documentAdapter As DocumentDataAdapter
        Private _targetSelection As ISelection
        Private _sourceSelection As ISelectionInfo
        Private _document As DocumentHolder
        Private _selectedNativeObject As Object
#End Region

#Region " Creation And Disposal "
        ''' <summary>
        ''' Creates a new selection value resolver.
        ''' </summary>
        ''' <param name="sourceSelection">This parameter provides the selected dimension for which value to be resolved.</param>
        ''' <param name="targetSelection">Dimension value will be retrieved for this configuration if required.</param>
        ''' <param name="documentAdapter">This object is used to retrieve loaded dimension data.</param>
        Friend Sub New( _
         ByVal sourceSelection As ISelectionInfo, _
         ByVal targetSelection As ISelection, _
         ByVal documentAdapter As DocumentDataAdapter)
            _sourceSelection = sourceSelection
            _documentAdapter = documentAdapter
            _targetSelection = targetSelection
            ' Initialize runs from this constructor, before any derived constructor body, so
            ' overrides must not rely on fields set by a derived class.
            Initialize()
        End Sub
#End Region

#Region " Public Properties "

        ''' <summary>
        ''' Resolves selection value by applying default resolvers or,
        ''' if no resolver can be applied, returns empty value.
        ''' </summary>
        Public Overridable ReadOnly Property Value() As ParameterValue
            Get
                ' Nothing is cached, so every read resolves again. For dimensions, each read adds
                ' and removes the temporary property.
                Return ResolveValue()
            End Get
        End Property
#End Region

#Region " Protected Properties "
        Protected ReadOnly Property DocumentAdapter() As DocumentDataAdapter
            Get
                Return _documentAdapter
            End Get
        End Property

        Protected ReadOnly Property TargetSelection() As ISelection
            Get
                Return _targetSelection
            End Get
        End Property

        Protected ReadOnly Property SourceSelection() As ISelectionInfo
            Get
                Return _sourceSelection
            End Get
        End Property

        Protected ReadOnly Property Document() As DocumentHolder
            Get
                Return _document
            End Get
        End Property

        Protected ReadOnly Property SelectedNativeObject() As Object
            Get
                Return _selectedNativeObject
            End Get
        End Property
#End Region

#Region " Protected Methods "
        ''' <summary>
        ''' Initialize common selection properties based on the definition object.
        ''' </summary>
        Protected Overridable Sub Initialize()
            ' If no holder is found for the file, the selected object stays Nothing and every
            ' resolver returns an empty value.
            _document = DocumentAdapter.GetDocumentHolder(SourceSelection.DocumentFileName)
            If _document IsNot Nothing Then
                ' Without a persistent identifier there is nothing to look up, and the selected
                ' object stays Nothing.
                If (Not String.IsNullOrEmpty(SourceSelection.NativeIdentifier)) Then
                    Dim ppoErrors As Integer
                    Dim nid As NativeIdentifier = New NativeIdentifier(SourceSelection.NativeIdentifier)
                    ' The holder must be an OnlineDocumentHolder, or this cast throws. The
                    ' returned error code is not examined, so a failed lookup leaves the object
                    ' Nothing.
                    _selectedNativeObject = CType(Document, OnlineDocumentHolder).Document.Extension. _
                     GetObjectByPersistReference3(nid.Data, ppoErrors)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Creates and returns an empty resolved value.
        ''' The value will not be assigned to parameter and no other resolvers are applied.
        ''' </summary>
        Protected Overridable Function ResolveValue() As ParameterValue
            Return ParameterValue.Empty
        End Function
#End Region

    End Class

    ''' <summary>
    ''' Evaluates selected entity type into the parameter value
    ''' </summary>
    Public Class GeometricEntityValueResolver
        Inherits SelectionValueResolver

#Region " Creation And Disposal "
        ''' <summary>
        ''' Creates a new geometry entity value resolver.
        ''' </summary>
        ''' <param name="sourceSelection">This parameter provides the selected entity for which value to be resolved.</param>
        ''' <param name="targetSelection">Required parameter, is not used.</param>
        ''' <param name="documentAdapter">Required parameter, is not used.</param>
        Friend Sub New( _
         ByVal sourceSelection As ISelectionInfo, _
         ByVal targetSelection As ISelection, _
         ByVal documentAdapter As DocumentDataAdapter)
            MyBase.New(sourceSelection, targetSelection, documentAdapter)
        End Sub
#End Region

#Region " Value Resolver Implementation "
        ''' <summary>
        ''' Initializes resolver supporting objects.
        ''' </summary>
        Protected Overrides Sub Initialize()
            MyBase.Initialize()
        End Sub

        ''' <summary>
        ''' Resolves the selected entity into its selection type.
        ''' </summary>
        Protected Overrides Function ResolveValue() As ParameterValue
            Dim resolvedValue As ParameterValue = ParameterValue.Empty
            ' Any selection that is not an Entity, including Nothing, resolves to the empty value.
            Dim entity As SolidWorksX.Entity = TryCast(SelectedNativeObject, SolidWorksX.Entity)
            If entity IsNot Nothing Then
                ' This is the SOLIDWORKS Entity.GetType, not Object.GetType. It returns the
                ' swSelectType_e number as an integer.
                Dim selectType As Integer = entity.GetType()
                resolvedValue.EvaluatedValue = selectType.ToString()
                ' If the number is not a named swSelectType_e member, GetName returns Nothing. The
                ' numeric text is still kept in EvaluatedValue.
                resolvedValue.Expression = System.Enum.GetName( _
                   GetType(swSelectType_e), selectType)
            End If
            Return resolvedValue
        End Function
#End Region

    End Class

    ''' <summary>
    ''' Resolves parameter selection into the referenced formula.
    ''' </summary>
    Public Class ParameterSelectionValueResolver
        Inherits SelectionValueResolver

#Region " Private Fields "
        Private Const temporaryCustomPropertyName As String = "Pc6703j27T"
#End Region

#Region " Creation And Disposal "

        ''' <summary>
        ''' Creates a new dimension value resolver.
        ''' </summary>
        ''' <param name="sourceSelection">This parameter provides the selected dimension for which value to be resolved.</param>
        ''' <param name="targetSelection">Dimension value will be retrieved for this configuration if required.</param>
        ''' <param name="documentAdapter">This object is used to retrieve loaded dimension data.</param>
        Friend Sub New( _
         ByVal sourceSelection As ISelectionInfo, _
         ByVal targetSelection As ISelection, _
         ByVal documentAdapter As DocumentDataAdapter)
            MyBase.New(sourceSelection, targetSelection, documentAdapter)
        End Sub
#End Region

#Region " Value Resolver Implementation "
        ''' <summary>
        ''' Initializes resolver supporting objects.
        ''' </summary>
        Protected Overrides Sub Initialize()
            MyBase.Initialize()
        End Sub

        ''' <summary>
        ''' Resolves dimension formula into the native dimension name.
        ''' </summary>
        Protected Overrides Function ResolveValue() As ParameterValue
            Dim resolvedValue As ParameterValue = ParameterValue.Empty
            If Document IsNot Nothing Then
                ' Only display dimensions are resolved. Any other selection returns the empty
                ' value.
                Dim dimensionDisplay As DisplayDimension = TryCast(SelectedNativeObject, DisplayDimension)
                If dimensionDisplay IsNot Nothing Then
                    Dim nativeDimension As Dimension = TryCast(dimensionDisplay.GetDimension, Dimension)
                    If nativeDimension IsNot Nothing Then
                        Dim fullName As List(Of String)
                        Dim formatString As String = GetFormatString(dimensionDisplay)
                        Dim userValue As Double = nativeDimension.GetUserValueIn(CType(Document, OnlineDocumentHolder).Document)

                        fullName = New List(Of String)(nativeDimension.FullName.Split("@"c))

                        ' Only the configuration-formulas behavior with at least one configuration
                        ' adds the configuration part. Every other case uses the plain three-part
                        ' reference.
                        If TargetSelection IsNot Nothing _
                         AndAlso TargetSelection.Behavior = ConfigurationBehavior.ConfigurationSpecific _
                         AndAlso TargetSelection.Configurations.Count() > 0 Then
                            formatString = """{0}@{1}@@{2}@{3}"""
                            ' Only the first configuration of the target selection is used.
                            Dim configurationName As String = TargetSelection.Configurations.First().Name
                            fullName.Insert(2, configurationName)
                        Else
                            formatString = """{0}@{1}@{2}"""
                        End If

                        resolvedValue.Expression = _
                         String.Format(formatString, fullName.ToArray)
                        Dim propertyManager As CustomPropertyManager = _
                         CType(Document, OnlineDocumentHolder).Document.Extension. _
                          CustomPropertyManager(String.Empty)
                        ' The expression is stored as a text property so that SOLIDWORKS evaluates
                        ' the dimension reference. The property exists only until the Delete
                        ' below.
                        propertyManager.Add2( _
                         temporaryCustomPropertyName, _
                         CInt(swCustomInfoType_e.swCustomInfoText), _
                         String.Format(formatString, fullName.ToArray))

                        Dim resolvedExpression As String = String.Empty
                        Dim evaluatedValue As String = String.Empty

                        ' False asks for a fresh evaluation instead of a cached value. The last
                        ' argument receives the evaluated text of the quoted reference.
                        propertyManager.Get3( _
                         temporaryCustomPropertyName, _
                         False, _
                         resolvedExpression, _
                         evaluatedValue)

                        propertyManager.Delete(temporaryCustomPropertyName)
                        resolvedValue.EvaluatedValue = evaluatedValue
                    End If
                End If
            End If
            Return resolvedValue
        End Function
#End Region

#Region " Private Methods "
        Private Function GetFormatString(ByVal dimensionDisplay As DisplayDimension) As String
            Return "{0:0.00}"
        End Function
#End Region

    End Class
End Namespace
