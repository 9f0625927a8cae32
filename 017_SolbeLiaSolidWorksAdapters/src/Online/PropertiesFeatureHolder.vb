' Presents SolidWorks custom properties as string parameters of a feature, read and written
' through a CustomPropertyManager. The manager comes from the document when there is no parent
' feature, and from the parent feature otherwise. GetParameters lists the property names, and the
' get and set methods first match the requested name case-insensitively against the manager's
' names. The shared _isSettingParameterValue flag is raised while SetParameterValue runs. The
' three notify handlers check it and skip invalidation, so this holder's own writes are not
' reported back to the parent document.
Imports SolbeLia.Interfaces
Imports SolbeLia.Library.Diagnostics

Namespace Online

  Public Class PropertiesFeatureHolder

    Inherits OnlineFeatureHolder

    ''' <summary>
    ''' Shared by every instance, so while any holder is inside SetParameterValue, the notify
    ''' handlers of all holders return without invalidating.
    ''' </summary>
    Private Shared _isSettingParameterValue As Boolean = False

    Friend Sub New(ByVal key As IFeatureInfo, ByVal parentDocument As DocumentHolder, ByVal parentFeature As FeatureHolder, ByVal feature As Global.SolidWorks.Interop.sldworks.Feature)
      MyBase.New(key, parentDocument, parentFeature, feature)
    End Sub

    ''' <summary>
    ''' A properties holder has no child features, so the collection is always empty.
    ''' </summary>
    Public Overrides Function GetFeatures() As Interfaces.FeatureInfoCollection
      Dim fic As New SolbeLia.Interfaces.FeatureInfoCollection
      Return fic
    End Function 'GetFeatures

    Public Overrides Function GetParameters() As Interfaces.ParameterInfoCollection
      Dim ps As New ParameterInfoCollection
      Dim manager As Global.SolidWorks.Interop.sldworks.CustomPropertyManager = Nothing

      ' With no parent feature, the document-level manager for the empty configuration name is
      ' used; the configuration is not considered here.
      If ParentFeature Is Nothing Then
        manager = CType(ParentDocument, OnlineDocumentHolder).Document.Extension.CustomPropertyManager(String.Empty)
      Else
        manager = CType(ParentFeature, OnlineFeatureHolder).Feature.CustomPropertyManager
      End If
      ' GetNames returns an Object; TryCast leaves Nothing when no array comes back, and the loop
      ' then adds no parameters.
      Dim propertyNames As Array = TryCast(manager.GetNames(), Array)

      Dim list As New ArrayList
      If propertyNames IsNot Nothing Then
        list.AddRange(propertyNames)
      End If

      For Each name As String In list
        ' The key joins the property name and this feature's name, for example "Material" on
        ' feature "Props" gives "Material@Props"; the notify handlers build the same key.
        ps.Add(New ParameterInfo(name, String.Concat(name, "@", Info.Name), ParameterType.String, Nothing, Info, False)) ' unique key
      Next name

      Return ps
    End Function 'GetParameters

    ''' <summary>
    ''' The document branch reads through the manager of the given configuration with Get3. The
    ''' feature branch reads through the parent feature's manager with Get2 and does not use the
    ''' configuration.
    ''' </summary>
    Public Overrides Function GetParameterValue(ByVal parameter As IParameterInfo, ByVal configuration As Interfaces.IConfigurationInfo) As ParameterValue
      Dim value As ParameterValue = ParameterValue.Empty
      Dim manager As Global.SolidWorks.Interop.sldworks.CustomPropertyManager = Nothing
      Dim str As String = String.Empty
      Dim expression As String = String.Empty
      Dim evaluatedValue As String = Nothing
      Dim paramName As String = String.Empty
      Dim filename As String = String.Empty

      ' A Nothing configuration keeps the empty name, which selects the manager not tied to a
      ' configuration.
      If configuration IsNot Nothing Then str = configuration.Name
      If Info.ParentFeature Is Nothing Then
        manager = CType(ParentDocument, OnlineDocumentHolder).Document.Extension.CustomPropertyManager(str)
        filename = CType(ParentDocument, OnlineDocumentHolder).Document.GetPathName()
        Dim paramName0 = parameter.Name
        Dim propertyNames As Array = manager.GetNames()
        If propertyNames IsNot Nothing Then
          ' The match uses invariant culture and ignores case, so a request for "material" reads
          ' the stored "Material"; with no match the requested name is passed on unchanged.
          Dim propertiesList As IEnumerable(Of String) = (From s As String _
                                                           In CType(propertyNames, String()) _
                                                          Where s.Equals(paramName0, StringComparison.InvariantCultureIgnoreCase) _
                                                          Select s)
          If propertiesList.Count > 0 Then
            paramName0 = propertiesList.First()
          End If
        End If
        paramName = paramName0
        If Not manager Is Nothing Then
          manager.Get3(paramName0, False, expression, evaluatedValue)
        End If
      Else
        ' The parent feature is looked up again through the document from Info.ParentFeature
        ' rather than taken from ParentFeature.
        Dim lf As FeatureHolder = ParentDocument.GetFeatureByFeatureInfo(Info.ParentFeature)
        filename = CType(ParentDocument, OnlineDocumentHolder).Document.GetPathName()
        manager = CType(lf, OnlineFeatureHolder).Feature.CustomPropertyManager
        Dim paramName1 = parameter.Name
        Dim propertyNames1 As Array = manager.GetNames()
        If propertyNames1 IsNot Nothing Then
          Dim propertiesList As IEnumerable(Of String) = (From s As String _
                                                           In CType(propertyNames1, String()) _
                                                          Where s.Equals(paramName1, StringComparison.InvariantCultureIgnoreCase) _
                                                          Select s)
          If propertiesList.Count > 0 Then
            paramName1 = propertiesList.First()
          End If
        End If
        paramName = paramName1
        If Not manager Is Nothing Then
          manager.Get2(paramName1, expression, evaluatedValue)
        End If
      End If
      ' The expression always comes back non-null. The evaluated value is copied only when it is
      ' non-empty; otherwise ParameterValue.Empty's value stays.
      If expression Is Nothing Then
        expression = String.Empty
      End If

      If Not String.IsNullOrEmpty(evaluatedValue) Then
        value.EvaluatedValue = evaluatedValue
      End If
      value.Expression = expression
      Trace.WriteLine(String.Format("Read ONLINE property '{0}' = '{1}' for document '{2}'", paramName, evaluatedValue, filename))
      Return value
    End Function 'GetParameterValue 

    ''' <summary>
    ''' Outcomes: an existing property with an empty expression is deleted, and an existing one with
    ''' text is Set. A missing property with an empty expression returns True without any call, and
    ''' a missing one with text is added as a text property.
    ''' </summary>
    Public Overrides Function SetParameterValue(ByVal parameter As Interfaces.IParameterInfo, ByVal configuration As Interfaces.IConfigurationInfo, ByVal newValue As Interfaces.Cad.ParameterValue) As Boolean

      ' Without Info the document or feature manager cannot be chosen, so nothing is written.
      If Info Is Nothing Then Return False

      Dim result As Boolean = False
      ' Finally lowers both flags even when a SolidWorks call throws, so later notifications are
      ' not suppressed forever.
      Try
        _isSettingParameterValue = True
        IsBusy = True

        Dim manager As Global.SolidWorks.Interop.sldworks.CustomPropertyManager = Nothing
        Dim str As String = String.Empty

        If configuration IsNot Nothing Then str = configuration.Name

        'indicates if the variable is configuration specific or global, see p. 13-3 Custom Properties advanced custom properties API   
        If Not Info Is Nothing AndAlso Info.ParentFeature Is Nothing Then
          ' As in the read path, a Nothing configuration gives the empty name here.
          manager = CType(ParentDocument, OnlineDocumentHolder).Document.Extension.CustomPropertyManager(str)
        Else
          Dim lf As FeatureHolder = ParentDocument.GetFeatureByFeatureInfo(Info.ParentFeature)
          manager = CType(lf, OnlineFeatureHolder).Feature.CustomPropertyManager
        End If

        Dim bFound As Boolean = False

        Dim _name = parameter.Name
        Dim propertyNames As Array = manager.GetNames()
        If propertyNames IsNot Nothing Then
          ' This lookup uses current culture, whereas the read path uses invariant culture; the
          ' first match is taken and its stored spelling is used for Delete or Set.
          Dim propertiesList As IEnumerable(Of String) = (From name As Object In New ArrayList(propertyNames) _
                                                         Where CStr(name).Equals(parameter.Name, StringComparison.CurrentCultureIgnoreCase) _
                                                         Select CStr(name))
          If propertiesList.Count > 0 Then
            _name = propertiesList.ElementAtOrDefault(0)
            bFound = True
          End If
        End If
        If bFound Then
          ' An empty or null expression means removal of the property, not storing an empty
          ' string.
          If String.IsNullOrEmpty(newValue.Expression) Then
            'delete the custom property
            If manager.Delete(_name) Then
              StructuredTraceSource.Instance.TraceInformation(String.Format("Custom property {0} deleted successfully", _name))
              result = True
            Else
              StructuredTraceSource.Instance.TraceInformation(String.Format("Failed to delete custom property {0}", _name))
            End If
          Else
            ' The returned status is traced. The result is True only when Set reports success.
            Dim res As Global.SolidWorks.Interop.swconst.swSetValueReturnStatus_e = CType(manager.Set(_name, newValue.Expression), Global.SolidWorks.Interop.swconst.swSetValueReturnStatus_e)
            StructuredTraceSource.Instance.TraceInformation(String.Format("Modifying custom property {0} returned {1}", _name, res))
            result = (res = Global.SolidWorks.Interop.swconst.swSetValueReturnStatus_e.swSetValue_Successful)
          End If
        Else
          ' property was not found, might need to be added 
          If String.IsNullOrEmpty(newValue.Expression) Then
            result = True
          Else
            ' New properties are always created with the text type, and only a return value of 1
            ' counts as success.
            Dim res As Integer = manager.Add2(_name, Global.SolidWorks.Interop.swconst.swCustomInfoType_e.swCustomInfoText, newValue.Expression)
            If res = 1 Then
              StructuredTraceSource.Instance.TraceInformation(String.Format("Custom property {0} added successfully", _name))
              result = True
            Else
              StructuredTraceSource.Instance.TraceInformation(String.Format("Failed to add custom property {0}, trying to delete and add again...", _name))
            End If
          End If
        End If

      Finally
        _isSettingParameterValue = False
        IsBusy = False
      End Try

      Return result

    End Function

    ''' <summary>
    ''' Returns 0 in both branches. Outside our own writes, it invalidates the added property for
    ''' this feature; an empty configuration name gives a Nothing configuration, meaning the change
    ''' is not configuration-specific.
    ''' </summary>
    Private Function AddCustomPropertyNotifyEventHandler(ByVal propName As String, ByVal Configuration As String, ByVal Value As String, ByVal valueType As Integer) As Integer
      StructuredTraceSource.Instance.Enter()
      Dim returnValue As Integer
      If _isSettingParameterValue Then
        returnValue = 0
      Else

        Dim featureInfo As IFeatureInfo = Info
        Dim pi As New ParameterInfo(propName, propName + "@" + featureInfo.Name, ParameterType.String, Nothing, featureInfo, False)
        Dim ci As IConfigurationInfo = Nothing
        If Not Configuration.Equals(String.Empty) Then
          ci = New ConfigurationInfo(Configuration)
        End If
        ParentDocument.Invalidate(featureInfo, pi, ci)
      End If
      StructuredTraceSource.Instance.Leave()
      Return returnValue
    End Function

    ''' <summary>
    ''' Works the same way as the add handler: old and new values and the value type are not used,
    ''' only the name and configuration reach Invalidate.
    ''' </summary>
    Private Function ChangeCustomPropertyNotifyEventHandler(ByVal propName As String, ByVal Configuration As String, ByVal oldValue As String, ByVal NewValue As String, ByVal valueType As Integer) As Integer
      StructuredTraceSource.Instance.Enter()
      Dim returnValue As Integer
      If _isSettingParameterValue Then
        returnValue = 0
      Else

        Dim featureInfo As IFeatureInfo = Info
        Dim pi As New ParameterInfo(propName, propName + "@" + featureInfo.Name, ParameterType.String, Nothing, featureInfo, False)
        Dim ci As IConfigurationInfo = Nothing
        If Not Configuration.Equals(String.Empty) Then
          ci = New ConfigurationInfo(Configuration)
        End If
        ParentDocument.Invalidate(featureInfo, pi, ci)
      End If
      StructuredTraceSource.Instance.Leave()
      Return returnValue
    End Function

    ''' <summary>
    ''' Same pattern for deletion: the deleted value is ignored and the parameter is invalidated so
    ''' it is read again or dropped.
    ''' </summary>
    Private Function DeleteCustomPropertyNotifyEventHandler(ByVal propName As String, ByVal Configuration As String, ByVal Value As String, ByVal valueType As Integer) As Integer
      StructuredTraceSource.Instance.Enter()
      Dim returnValue As Integer
      If _isSettingParameterValue Then
        returnValue = 0
      Else

        Dim featureInfo As IFeatureInfo = Info
        Dim pi As New ParameterInfo(propName, propName + "@" + featureInfo.Name, ParameterType.String, Nothing, featureInfo, False)
        Dim ci As IConfigurationInfo = Nothing
        If Not Configuration.Equals(String.Empty) Then
          ci = New ConfigurationInfo(Configuration)
        End If
        ParentDocument.Invalidate(featureInfo, pi, ci)
      End If
      StructuredTraceSource.Instance.Leave()
      Return returnValue
    End Function

  End Class 'PropertiesFeatureHolder

End Namespace
