' Reads and writes custom properties of the parent document offline. They are read at document
' level when no configuration name is given, and at configuration level otherwise. Both directions
' borrow the parent OfflineDocumentHolder's DocumentWrapper and open the file only when no
' connection holds it. Each picks the document or configuration methods once through delegates, so
' the lookup logic is shared. Requested names are matched case-insensitively against the names
' stored in the file, and the stored spelling is used for the actual call. GetParameters lists no
' parameters.
Imports SolbeLia.Interfaces
Imports SolidWorks.Interop.sldworks
Imports SolbeLia.Library.Diagnostics
Imports System.Diagnostics

Namespace Offline
''' <summary>
''' Holds custom property feature information.
''' </summary>
Public Class PropertiesFeatureHolder
    Inherits FeatureHolder

    ''' <summary>
    ''' This signature is shared by the document's and the configuration's GetCustomProperty, which
    ''' return the value and report the property type through the ByRef argument.
    ''' </summary>
    Private Delegate Function GetCustomPropertyDelegate(ByVal propertyName As String, _
                                                        ByRef propertyType As SwDocumentMgr.SwDmCustomInfoType) As String

    Private Delegate Sub SetCustomPropertyDelegate(ByVal propertyName As String, _
                                                   ByVal newValue As String)


    ''' <summary>
    ''' The delete and add delegates report success as a Boolean, which SetParameterValue passes
    ''' back as its result.
    ''' </summary>
    Private Delegate Function DeleteCustomPropertyDelegate(ByVal propertyName As String) As Boolean
    Private Delegate Function AddCustomPropertyDelegate(ByVal propertyName As String, _
                                                        ByVal propertyType As SwDocumentMgr.SwDmCustomInfoType, _
                                                        ByVal propertyValue As String) As Boolean


    Private _documentWasAlreadyOpen As Boolean = False

    Friend Sub New(ByVal info As IFeatureInfo, _
                   ByVal parentDocument As DocumentHolder, _
                   ByVal parentFeature As FeatureHolder)
        MyBase.New(info, parentDocument, parentFeature)
    End Sub

    Public Overrides Function GetParameterValue(ByVal parameter As IParameterInfo, _
                                                ByVal configuration As IConfigurationInfo) As ParameterValue

        Dim doc As SwDocumentMgr.SwDMDocument12

        Dim _documentWasAlreadyOpen As Boolean = False

        ' The parent must be an OfflineDocumentHolder; any other holder type makes DirectCast
        ' throw InvalidCastException.
        Dim d As OfflineDocumentHolder = DirectCast(ParentDocument, OfflineDocumentHolder)

        ' An open connection's wrapper is reused and left open; otherwise the file is opened just
        ' for this read and closed in Finally.
        If d.DocumentWrapper Is Nothing Then
            d.DocumentWrapper = New DocumentManagerDocumentWrapper(d.FullPath)
            Debug.Assert(Not d.DocumentWrapper Is Nothing)
        Else
            _documentWasAlreadyOpen = True
        End If

        Dim result As SwDocumentMgr.SwDmCustomInfoType
        Dim value As String = Nothing
        Dim resultName As String = String.Empty
        Dim documentName As String = String.Empty

        Try
            doc = d.DocumentWrapper.Document


            documentName = doc.FullName

            Dim configurationName As String = String.Empty

            If Not configuration Is Nothing Then
                configurationName = configuration.Name
            End If

            Dim caseSensitivePropertyName As String = parameter.Name

            Dim customPropertyNames As Array = Nothing
            Dim delegateCustomProperty As GetCustomPropertyDelegate

            ' A Nothing configuration or an empty configuration name both read document-level
            ' properties.
            If String.IsNullOrEmpty(configurationName) Then
                customPropertyNames = DirectCast(doc, SwDocumentMgr.ISwDMDocument11).GetCustomPropertyNames()
                delegateCustomProperty = AddressOf doc.GetCustomProperty
            Else
                Dim config As SwDocumentMgr.SwDMConfiguration5 = _
                    DirectCast(DirectCast(doc, SwDocumentMgr.ISwDMDocument11).ConfigurationManager, _
                               SwDocumentMgr.ISwDMConfigurationMgr).GetConfigurationByName(configurationName)
                customPropertyNames = config.GetCustomPropertyNames()
                delegateCustomProperty = AddressOf config.GetCustomProperty
            End If

            Dim foundProperty As Boolean = False

            If Not customPropertyNames Is Nothing Then
                ' Finds the stored spelling of the requested name, so a request for 'material'
                ' matches a stored 'Material', and 'Material' is then used for the read.
                Dim props As IEnumerable(Of String) = DirectCast(customPropertyNames, String()). _
                                                            Where(Function(s) s.Equals(caseSensitivePropertyName, StringComparison.InvariantCultureIgnoreCase)). _
                                                            Select(Function(s) s)

                ' If several stored names differ only in case, the first one returned by the file
                ' is used.
                If props.Count > 0 Then
                    caseSensitivePropertyName = props.First
                    foundProperty = True
                End If

            End If

            ' An unknown property is not an error: value stays Nothing and nothing is read.
            If foundProperty Then
                resultName = caseSensitivePropertyName
                value = delegateCustomProperty(caseSensitivePropertyName, result)
            End If


        Catch ex As Exception
            Throw
        Finally
            If Not _documentWasAlreadyOpen Then
                d.DocumentWrapper.Dispose()
                d.DocumentWrapper = Nothing
            End If
        End Try

        Dim rc As ParameterValue

        ' EvaluatedValue is set only for a non-empty value, while Expression always gets the raw
        ' value, which is Nothing when the property was not found.
        If Not String.IsNullOrEmpty(value) Then
            rc.EvaluatedValue = value
        End If

        rc.Expression = value
        ' When the property was not found, resultName stays empty in this trace.
        Trace.WriteLine(String.Format("Read OFFLINE property '{0}' = '{1}' for document '{2}'", resultName, value, documentName))

        Return rc

    End Function

    Public Overrides Function SetParameterValue(ByVal parameter As IParameterInfo, _
                                                ByVal configuration As IConfigurationInfo, _
                                                ByVal newValue As ParameterValue) As Boolean

        Dim _documentWasAlreadyOpen As Boolean = False


        Dim d As OfflineDocumentHolder = DirectCast(ParentDocument, OfflineDocumentHolder)

        ' When this call opens the file itself, it also saves the file in Finally before closing
        ' it. With an open connection, saving is left to CommitChanges.
        If d.DocumentWrapper Is Nothing Then
            d.DocumentWrapper = New DocumentManagerDocumentWrapper(d.FullPath)
            Debug.Assert(Not d.DocumentWrapper Is Nothing)
        Else
            _documentWasAlreadyOpen = True
        End If

        Dim rc As Boolean = False

        Try
            Dim doc As SwDocumentMgr.SwDMDocument12 = d.DocumentWrapper.Document

            Dim caseSensitivePropertyName As String = parameter.Name

            Dim customPropertyNames As Array = Nothing
            Dim delegateCustomProperty As SetCustomPropertyDelegate
            Dim delegateDeleteCustomProperty As DeleteCustomPropertyDelegate
            Dim delegateAddCustomProperty As AddCustomPropertyDelegate

            ' A Nothing configuration or an empty configuration name both select document level,
            ' as in GetParameterValue.
            If configuration Is Nothing OrElse String.IsNullOrEmpty(configuration.Name) Then
                ' Document-level names come through the ISwDMDocument11 interface, while the
                ' delegates bind to the SwDMDocument12 object itself.
                customPropertyNames = DirectCast(doc, SwDocumentMgr.ISwDMDocument11).GetCustomPropertyNames()
                delegateCustomProperty = AddressOf doc.SetCustomProperty
                delegateDeleteCustomProperty = AddressOf doc.DeleteCustomProperty
                delegateAddCustomProperty = AddressOf doc.AddCustomProperty
            Else
                Dim config As SwDocumentMgr.SwDMConfiguration5 = _
                    DirectCast(DirectCast(doc, SwDocumentMgr.ISwDMDocument11).ConfigurationManager, _
                               SwDocumentMgr.ISwDMConfigurationMgr).GetConfigurationByName(configuration.Name)

                delegateCustomProperty = AddressOf config.SetCustomProperty
                delegateDeleteCustomProperty = AddressOf config.DeleteCustomProperty
                delegateAddCustomProperty = AddressOf config.AddCustomProperty

                customPropertyNames = config.GetCustomPropertyNames()
            End If

            Dim foundProperty As Boolean = False

            If Not customPropertyNames Is Nothing Then
                ' This is the same case-insensitive lookup as in GetParameterValue, so a write
                ' updates the existing spelling instead of adding a second property.
                Dim props As IEnumerable(Of String) = DirectCast(customPropertyNames, String()). _
                                                            Where(Function(s) s.Equals(caseSensitivePropertyName, StringComparison.InvariantCultureIgnoreCase)). _
                                                            Select(Function(s) s)

                If props.Count > 0 Then
                    caseSensitivePropertyName = props.First
                    foundProperty = True
                End If

            End If

            ' There are four cases. An existing property with an empty expression is deleted. An
            ' existing property with a non-empty expression is set. A missing property with an
            ' empty expression is left alone and True is returned. A missing property with a
            ' non-empty expression is added as a text property.
            If foundProperty Then
                If String.IsNullOrEmpty(newValue.Expression) Then
                    rc = delegateDeleteCustomProperty(caseSensitivePropertyName)
                Else
                    ' SetCustomProperty reports no result, so success is assumed once it returns
                    ' without throwing.
                    delegateCustomProperty(caseSensitivePropertyName, newValue.Expression)
                    rc = True
                End If
            Else
                If String.IsNullOrEmpty(newValue.Expression) Then
                    rc = True
                Else
                    rc = delegateAddCustomProperty(caseSensitivePropertyName, _
                                                  SwDocumentMgr.SwDmCustomInfoType.swDmCustomInfoText, _
                                                  newValue.Expression)
                End If

            End If


        Catch ex As Exception
            Throw
        Finally
            ' The save runs even if the write above threw, and a failed save makes the result
            ' False. For example, a successful add followed by a save error returns False.
            If Not _documentWasAlreadyOpen Then
                Dim swResult As SwDocumentMgr.SwDmDocumentSaveError = _
                    d.DocumentWrapper.Document.Save

                If swResult <> SwDocumentMgr.SwDmDocumentSaveError.SwDmDocumentSaveNoError Then
                    StructuredTraceSource.Instance.TraceInformation("Failed to save document {0}, result: {1}", _
                                                                    d.DocumentWrapper.Document.FullName, _
                                                                    swResult)
                    rc = False
                End If
                d.DocumentWrapper.Dispose()
                d.DocumentWrapper = Nothing
            End If
        End Try

        Return rc

    End Function

    Public Overrides Function GetParameters() As Interfaces.ParameterInfoCollection
        ' GetParameterValue and SetParameterValue accept any parameter name and look it up in the
        ' file.
        Dim parameters As New ParameterInfoCollection

        Return parameters

    End Function


End Class
End Namespace
