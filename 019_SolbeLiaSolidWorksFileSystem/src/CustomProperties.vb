' Lists and builds custom-property parameters by reading property names through the SolidWorks
' Document Manager, either from a cut-list item or from a document and, for parts and assemblies,
' from each of its configurations. GetParameters opens the document connection when it is closed
' and closes it in Finally only if it opened it. It passes every name through CreateParameterInfo,
' which tags it as a CustomProperty. CreateParameter later turns such infos into CustomProperty
' objects.
Imports SolbeLia.Cad
Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.Library

Public Class CustomProperties
    Inherits Feature

#Region " Construction "

    ''' <summary>
    ''' Creates a dummy parent for custom properties at the document level.
    ''' </summary>
    Friend Sub New(parent As Interfaces.Cad.IDocument)
        MyBase.New(parent)
    End Sub

    ''' <summary>
    ''' Creates a dummy parent for custom properties at the feature level.
    ''' </summary>
    Friend Sub New(parent As Interfaces.Cad.IFeature)
        MyBase.New(parent)
    End Sub

#End Region

#Region " Cad.Feature Implementation "

    ''' <summary>
    ''' Only infos of type CustomProperty yield a parameter; any other type returns Nothing, so
    ''' callers must handle a null result.
    ''' </summary>
    Public Overrides Function CreateParameter(parameterInfo As IParameterInfo, configuration As IConfiguration) As IParameter
        Select Case parameterInfo.ParameterType
            Case ParameterType.CustomProperty
                Return New CustomProperty(parameterInfo, configuration)
            Case Else
                Return Nothing
        End Select
    End Function

    Public Overrides Function CreateParameterInfo(name As String) As IParameterInfo
        Return New ParameterInfo(Me, ParameterType.CustomProperty, name)
    End Function

    Public Overrides Function GetParameters() As IDictionary(Of String, IParameterInfo)
        Dim returnParameterInfoDictionary As New ParameterInfoDictionary(Me)
        ' Records whether this call opened the connection, so a connection the caller already had
        ' open is left open afterwards.
        Dim needsClosure As Boolean = False
        Try
            If Not Me.Document.ConnectionIsOpen Then
                Me.Document.OpenConnection(True)
                needsClosure = True
            End If
            Dim nativeDocument As Global.SolidWorks.Interop.swdocumentmgr.ISwDMDocument19 = CType(Me.Document, Document).NativeDocument

            ' Skips a null name array; a name already in the dictionary is not added again, so a
            ' property defined both at document level and in a configuration appears once, from
            ' the first source read.
            Dim addNameToDictionary =
            Sub(rawNames As Array)
                If rawNames IsNot Nothing Then
                    Dim nameArray As New ArrayList(rawNames)
                    For Each Name As String In rawNames
                        If Not returnParameterInfoDictionary.ContainsKey(Name) Then
                            returnParameterInfoDictionary.Add(CreateParameterInfo(Name))
                        End If
                    Next
                End If
            End Sub

            ' A cut-list parent reads names only from its item, never from the document or its
            ' configurations.
            If ParentFeature IsNot Nothing AndAlso ParentFeature.Type = FeatureType.CutListItem Then
                Dim cutListFeature = CType(ParentFeature, CutListItem)
                addNameToDictionary.Invoke(cutListFeature.Item.GetCustomPropertyNames)
            Else
                addNameToDictionary.Invoke(nativeDocument.GetCustomPropertyNames)
                ' Drawings and other types get document-level names only; configuration names are
                ' read just for parts and assemblies.
                If Me.Document.Type = DocumentType.Part Or Me.Document.Type = DocumentType.Assembly Then
                    Dim configurationNames As Array = nativeDocument.ConfigurationManager.GetConfigurationNames()
                    For Each configurationName As String In configurationNames
                        Dim nativeConfiguration As Global.SolidWorks.Interop.swdocumentmgr.SwDMConfiguration = nativeDocument.ConfigurationManager.GetConfigurationByName(configurationName)
                        addNameToDictionary.Invoke(nativeConfiguration.GetCustomPropertyNames)
                    Next
                End If
            End If

            ' The dictionary is wrapped read-only before the connection closes, so callers cannot
            ' add entries to it.
            Return New ReadOnlyDictionary(Of String, IParameterInfo)(returnParameterInfoDictionary)
        Finally
            If needsClosure Then
                Me.Document.CloseConnection()
            End If
        End Try
    End Function

    Public Overrides ReadOnly Property AllowsNewParameters As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides ReadOnly Property Type As FeatureType
        Get
            Return FeatureType.CustomProperties
        End Get
    End Property

#End Region

End Class
