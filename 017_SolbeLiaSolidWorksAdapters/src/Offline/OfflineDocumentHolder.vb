' Reads and writes a part, assembly or drawing file through the SwDocumentMgr document API. Every
' member that touches the file follows the same pattern. If DocumentWrapper is empty, it opens the
' file for that call only and closes it in a Finally block. Otherwise it reuses the wrapper left
' open by OpenConnection and leaves it open. UpdateFeatures builds the feature list from fixed
' custom-property, material and summary entries, plus one entry per component of the active
' configuration. CommitChanges saves only while a connection holds the file.
Imports SolbeLia.Interfaces
Imports SolidWorks.Interop.sldworks
Imports SolbeLia.Library.Diagnostics
Imports System.Diagnostics

Namespace Offline
Public Class OfflineDocumentHolder
    Inherits DocumentHolder

    ''' <summary>
    ''' Holds the open document between OpenConnection and CloseConnection. PropertiesFeatureHolder
    ''' also borrows it through DocumentWrapper, so whether it is Nothing tells every caller if the
    ''' file is already open.
    ''' </summary>
    Private _documentWrapper As DocumentManagerDocumentWrapper

    Friend Sub New(ByVal dataAdapter As DocumentDataAdapter, _
                   ByVal documentName As String)
        MyBase.New(dataAdapter, documentName)
    End Sub

    Overrides ReadOnly Property ActiveConfiguration() As String
        Get
            Dim ac As String = String.Empty

            ' Records whether the wrapper belonged to an open connection, so that the Finally
            ' block closes only a wrapper opened here.
            Dim isDocumentOpenAlready As Boolean = False

            If DocumentWrapper Is Nothing Then
                DocumentWrapper = New DocumentManagerDocumentWrapper(FullPath)
            Else
                isDocumentOpenAlready = True
            End If


            Try
                ac = DirectCast(DirectCast(DocumentWrapper.Document, _
                                           SwDocumentMgr.ISwDMDocument11).ConfigurationManager, _
                                 SwDocumentMgr.ISwDMConfigurationMgr).GetActiveConfigurationName
            Catch ex As Exception
                Throw
            Finally
                If Not isDocumentOpenAlready Then
                    ' This close also runs when the read throws, so a failed read does not leave
                    ' the file open.
                    DocumentWrapper.Dispose()
                    DocumentWrapper = Nothing
                End If

            End Try

            Return ac
        End Get
    End Property

    Protected Overrides Function GetDocumentInfo() As Interfaces.IDocumentInfo
        Dim t As Interfaces.DocumentType = Interfaces.DocumentType.Unknown
        ' The type comes only from the upper-cased file extension, so 'Bracket.sldasm' becomes
        ' Assembly and any other extension stays Unknown.
        Select Case Me.FileExtension.ToUpper
            Case ".SLDPRT"
                t = Interfaces.DocumentType.Part
            Case ".SLDASM"
                t = Interfaces.DocumentType.Assembly
            Case ".SLDDRW"
                t = Interfaces.DocumentType.Drawing
        End Select

        ' Reading ActiveConfiguration opens and closes the file for this call when no wrapper is
        ' set.
        Return New Interfaces.DocumentInfo(Me.FullPath, t, Me.ActiveConfiguration)
    End Function

    Friend Property DocumentWrapper() As DocumentManagerDocumentWrapper
        Get
            Return _documentWrapper
        End Get
        Set(ByVal value As DocumentManagerDocumentWrapper)
            _documentWrapper = value
        End Set
    End Property

    Protected Overrides Sub UpdateFeatures()
        ' The base update runs first, and the entries below are then added to Me.Features.
        MyBase.UpdateFeatures()

        StructuredTraceSource.Instance.Enter()

        Dim isDocumentOpenAlready As Boolean = False

        If DocumentWrapper Is Nothing Then
            DocumentWrapper = New DocumentManagerDocumentWrapper(FullPath)
            Debug.Assert(Not DocumentWrapper.Document Is Nothing)
        Else
            isDocumentOpenAlready = True
        End If


        Try

            ' The wrapper is already set at this point, so ActiveConfiguration inside
            ' GetDocumentInfo reuses it instead of reopening the file. The resulting DocumentInfo
            ' is shared by every feature created below.
            Dim docInfo As IDocumentInfo = GetDocumentInfo()

            Dim newFeatureInfo As IFeatureInfo
            Dim newFeatureHolder As FeatureHolder

            '
            ' Add the built-in custom properties
            '
            newFeatureInfo = New FeatureInfo( _
                "CustomProperties", _
                Nothing, _
                FeatureType.CustomProperties, _
                Nothing, _
                docInfo, _
                False)

            ' These three fixed entries come from OfflineFeatureHolder.CreateFeatureHolder and are
            ' added for every document type, drawings included.
            newFeatureHolder = OfflineFeatureHolder.CreateFeatureHolder(newFeatureInfo, Me, Nothing)

            Me.Features.Add(newFeatureInfo, newFeatureHolder)

            '
            ' Add custom material data
            '
            newFeatureInfo = New FeatureInfo( _
                "ObveVikMaterialData", _
                Nothing, _
                FeatureType.Material, _
                Nothing, _
                docInfo, _
                False)

            newFeatureHolder = OfflineFeatureHolder.CreateFeatureHolder(newFeatureInfo, Me, Nothing)

            Me.Features.Add(newFeatureInfo, newFeatureHolder)

            '
            ' add summary info
            '
            newFeatureInfo = New FeatureInfo( _
                "SummaryInfo", _
                Nothing, _
                FeatureType.SummaryInfo, _
                Nothing, _
                docInfo, _
                False)

            newFeatureHolder = OfflineFeatureHolder.CreateFeatureHolder(newFeatureInfo, Me, Nothing)

            Me.Features.Add(newFeatureInfo, newFeatureHolder)

            Dim activeConfigurationName As String = DirectCast(DirectCast(DocumentWrapper.Document, _
                                                             SwDocumentMgr.ISwDMDocument11).ConfigurationManager, _
                                              SwDocumentMgr.ISwDMConfigurationMgr).GetActiveConfigurationName

            ' Components are read only when the file reports an active configuration; otherwise
            ' only the three fixed entries are added.
            If Not String.IsNullOrEmpty(activeConfigurationName) Then
                Dim config As SwDocumentMgr.SwDMConfiguration5 = _
                    DirectCast(DirectCast(DocumentWrapper.Document, _
                                          SwDocumentMgr.ISwDMDocument11).ConfigurationManager, _
                               SwDocumentMgr.ISwDMConfigurationMgr).GetConfigurationByName(activeConfigurationName)

                Dim components As Array = config.GetComponents

                ' A Nothing array means no component entries are added.
                If Not components Is Nothing Then
                    Dim components_arrayList As New ArrayList(components)

                    Trace.WriteLine(String.Format("### OFFLINE: Reading component features for '{0}'", DocumentWrapper.Document.FullName))
                    Trace.Indent()
                    For Each component As SwDocumentMgr.SwDMComponent5 In components_arrayList
                        Trace.WriteLine(String.Format("### OFFLINE: Got component name '{0}'", component.Name))

                        ' The feature name is the file-name part of the component name, and the
                        ' component's suppressed state is carried into the feature info.
                        newFeatureInfo = New FeatureInfo( _
                                        System.IO.Path.GetFileName(component.Name), _
                                        Nothing, _
                                        FeatureType.Component, _
                                        Nothing, _
                                        docInfo, _
                                        component.IsSuppressed)

                        newFeatureHolder = New ComponentFeatureHolder(newFeatureInfo, Me, Nothing, component)
                        ' When Features already holds an equal key, the later component is traced
                        ' and skipped instead of being passed to Add again, which keeps duplicate
                        ' keys out of the collection.
                        If Me.Features.ContainsKey(newFeatureInfo) Then
                            StructuredTraceSource.Instance.TraceInformation("Feature already exists: {0}", _
                                                                            newFeatureInfo.ToString)
                        Else
                            Me.Features.Add(newFeatureInfo, newFeatureHolder)
                        End If


                    Next

                    Trace.Unindent()
                End If

            End If

        Catch ex As Exception
            Throw

        Finally
            If Not isDocumentOpenAlready Then
                DocumentWrapper.Dispose()
                DocumentWrapper = Nothing
            End If

        End Try

        StructuredTraceSource.Instance.Leave()
    End Sub

    Public Overrides Function GetConfigurations() As Interfaces.ConfigurationInfoCollection
        Dim configurations As New ConfigurationInfoCollection

        ' Drawings report no configurations here, so an empty collection is returned without
        ' opening the file.
        If Me.Info.Type = DocumentType.Drawing Then
            Return configurations
        End If

        Dim isDocumentOpenAlready As Boolean = False

        If DocumentWrapper Is Nothing Then
            DocumentWrapper = New DocumentManagerDocumentWrapper(FullPath)
        Else
            isDocumentOpenAlready = True
        End If

        Try
            Dim document As SwDocumentMgr.SwDMDocument12 = DocumentWrapper.Document

            Dim configurationNames As Array = DirectCast(DirectCast(document, SwDocumentMgr.ISwDMDocument11).ConfigurationManager, _
                                        SwDocumentMgr.ISwDMConfigurationMgr).GetConfigurationNames

            ' A Nothing name array yields an empty collection.
            If Not configurationNames Is Nothing Then
                Dim configurationNames_arrayList As New ArrayList(configurationNames)

                ' Names are added in the order the configuration manager returns them.
                For Each configurationName As String In configurationNames_arrayList
                    configurations.Add(New ConfigurationInfo(configurationName))
                Next

            End If
        Catch ex As Exception
            ' The failure is traced and passed on to the caller.
            Trace.WriteLine("##################### Failed to read configuration for: " & DocumentWrapper.Document.FullName)
            Throw
        Finally
            If Not isDocumentOpenAlready Then
                DocumentWrapper.Dispose()
                DocumentWrapper = Nothing
            End If

        End Try

        Return configurations

    End Function

    ''' <summary>
    ''' Opens the file and keeps it open until CloseConnection, so the other members reuse it
    ''' instead of opening it per call. The base result is returned unchanged.
    ''' </summary>
    Public Overrides Function OpenConnection() As Boolean
        Dim rc As Boolean = MyBase.OpenConnection()

        ' Make sure we have a valid SW object
        _documentWrapper = New DocumentManagerDocumentWrapper(FullPath)
        Return rc

    End Function

    Public Overrides Function CloseConnection() As Boolean
        Dim rc As Boolean = MyBase.CloseConnection()

        ' Closing twice is harmless, because the field is cleared once the wrapper has been
        ' closed.
        If Not _documentWrapper Is Nothing Then
            _documentWrapper.Dispose()
            _documentWrapper = Nothing
        End If

        Return rc
    End Function

    Public Overrides Function CommitChanges() As Boolean
        Dim rc As Boolean = MyBase.CommitChanges()

        ' Saving happens only while a connection holds the file open; without one, CommitChanges
        ' returns just the base result.
        If Not _documentWrapper Is Nothing Then
            Dim swResult As SwDocumentMgr.SwDmDocumentSaveError = DirectCast(_documentWrapper.Document, _
                                                                             SwDocumentMgr.ISwDMDocument11).Save()
            ' Any save error other than SwDmDocumentSaveNoError is traced and makes the result
            ' False, even when the base commit succeeded.
            If swResult <> SwDocumentMgr.SwDmDocumentSaveError.SwDmDocumentSaveNoError Then
                StructuredTraceSource.Instance.TraceInformation("Failed to save document {0}, error: {1}", _
                                                                Me.FullPath, _
                                                                swResult)
                rc = False
            End If
        End If

        Return rc
    End Function

End Class

End Namespace
