' Stand-in for the older SOLIDWORKS Document Manager interop (SwDocumentMgr): the class factory and the objects
' it hands out. They work on the same document files, in the same form, as the SolidWorks.Interop.swdocumentmgr
' stand-in, whose document store they use.

Imports System.Runtime.InteropServices
Imports Dm = SolidWorks.Interop.swdocumentmgr

Namespace SwDocumentMgr

    <ComVisible(True), Guid("8C5A3D2E-6B1F-4F7E-9E55-2B8A4C7D1E02"), ClassInterface(ClassInterfaceType.None)>
    Public Class SwDMClassFactoryClass
        Implements SwDMClassFactory

        ''' <summary>An empty licence key is refused, as by the newer factory.</summary>
        Public Function GetApplication(LicenseKey As String) As SwDMApplication Implements ISwDMClassFactory.GetApplication
            If String.IsNullOrWhiteSpace(LicenseKey) Then Return Nothing
            Return New DmApplication(New Dm.DmApplication())
        End Function
    End Class

    Friend Class DmApplication
        Implements SwDMApplication

        Private ReadOnly _inner As Dm.DmApplication

        Friend Sub New(inner As Dm.DmApplication)
            _inner = inner
        End Sub

        Public Function GetDocument(FullPathName As String, docType As SwDmDocumentType, allowReadOnly As Boolean, ByRef result As SwDmDocumentOpenError) As SwDMDocument Implements ISwDMApplication.GetDocument
            Dim innerResult As Dm.SwDmDocumentOpenError
            Dim document = _inner.Open(FullPathName, allowReadOnly, innerResult)
            result = CType(innerResult, SwDmDocumentOpenError)
            If document Is Nothing Then Return Nothing
            Return New DmDocument(Me, document)
        End Function

        Public Function GetSearchOptionObject() As SwDMSearchOption Implements ISwDMApplication.GetSearchOptionObject
            Return New DmSearchOption()
        End Function
    End Class

    Friend Class DmSearchOption
        Implements SwDMSearchOption

        Public Property SearchFilters As Integer Implements ISwDMSearchOption.SearchFilters
    End Class

    Friend Class DmDocument
        Implements SwDMDocument, SwDMDocument12, ISwDMDocument14

        Private ReadOnly _inner As Dm.DmDocument

        Friend Sub New(application As DmApplication, inner As Dm.DmDocument)
            _inner = inner
        End Sub

        Public ReadOnly Property FullName As String Implements ISwDMDocument.FullName
            Get
                Return _inner.FullName
            End Get
        End Property

        Public ReadOnly Property ConfigurationManager As SwDMConfigurationMgr Implements ISwDMDocument.ConfigurationManager
            Get
                Return New DmConfigurationManager(_inner)
            End Get
        End Property

        Public Function GetCustomPropertyNames() As Object Implements ISwDMDocument.GetCustomPropertyNames
            Return _inner.GetCustomPropertyNames()
        End Function

        Public Function GetCustomProperty(FieldName As String, ByRef FieldType As SwDmCustomInfoType) As String Implements ISwDMDocument.GetCustomProperty
            Dim innerType As Dm.SwDmCustomInfoType
            Dim value = _inner.GetCustomProperty(FieldName, innerType)
            FieldType = CType(innerType, SwDmCustomInfoType)
            Return value
        End Function

        Public Function AddCustomProperty(FieldName As String, FieldType As SwDmCustomInfoType, FieldValue As String) As Boolean Implements ISwDMDocument.AddCustomProperty
            Return _inner.AddCustomProperty(FieldName, CType(FieldType, Dm.SwDmCustomInfoType), FieldValue)
        End Function

        Public Function DeleteCustomProperty(FieldName As String) As Boolean Implements ISwDMDocument.DeleteCustomProperty
            Return _inner.DeleteCustomProperty(FieldName)
        End Function

        Public Sub SetCustomProperty(FieldName As String, FieldValue As String) Implements ISwDMDocument.SetCustomProperty
            _inner.SetCustomProperty(FieldName, FieldValue)
        End Sub

        Public Function GetCutListItems2() As Object Implements ISwDMDocument.GetCutListItems2
            If _inner.Data.CutLists.Count = 0 Then Return Nothing
            Return _inner.Data.CutLists.Select(Function(c) CObj(New DmCutListItem(New Dm.DmCutListItem(c)))).ToArray()
        End Function

        Public Function GetAllExternalReferences4(pSrcOption As SwDMSearchOption, ByRef brokenRefVar As Object, ByRef isVirtual As Object, ByRef timeStamp As Object) As Object Implements ISwDMDocument.GetAllExternalReferences4
            Return _inner.GetAllExternalReferences4(Nothing, brokenRefVar, isVirtual, timeStamp)
        End Function

        Public Sub ReplaceReference(OldPath As String, NewPath As String) Implements ISwDMDocument.ReplaceReference
            _inner.ReplaceReference(OldPath, NewPath)
        End Sub

        Public Function Save() As SwDmDocumentSaveError Implements ISwDMDocument.Save
            Return CType(_inner.Save(), SwDmDocumentSaveError)
        End Function

        Public Sub CloseDoc() Implements ISwDMDocument.CloseDoc
            _inner.CloseDoc()
        End Sub
    End Class

    Friend Class DmConfigurationManager
        Implements SwDMConfigurationMgr

        Private ReadOnly _document As Dm.DmDocument

        Friend Sub New(document As Dm.DmDocument)
            _document = document
        End Sub

        Public Function GetConfigurationNames() As Object Implements ISwDMConfigurationMgr.GetConfigurationNames
            Return _document.ConfigurationManager.GetConfigurationNames()
        End Function

        Public Function GetActiveConfigurationName() As String Implements ISwDMConfigurationMgr.GetActiveConfigurationName
            Return _document.ConfigurationManager.GetActiveConfigurationName()
        End Function

        Public Function GetConfigurationByName(ConfigName As String) As SwDMConfiguration Implements ISwDMConfigurationMgr.GetConfigurationByName
            Dim inner = _document.ConfigurationManager.GetConfigurationByName(ConfigName)
            If inner Is Nothing Then Return Nothing
            Return New DmConfiguration(inner)
        End Function
    End Class

    Friend Class DmConfiguration
        Implements SwDMConfiguration, SwDMConfiguration5

        Private ReadOnly _inner As Dm.ISwDMConfiguration

        Friend Sub New(inner As Dm.ISwDMConfiguration)
            _inner = inner
        End Sub

        Public ReadOnly Property Name As String Implements ISwDMConfiguration.Name
            Get
                Return _inner.Name
            End Get
        End Property

        Public Function GetCustomPropertyNames() As Object Implements ISwDMConfiguration.GetCustomPropertyNames
            Return _inner.GetCustomPropertyNames()
        End Function

        Public Function GetCustomProperty(FieldName As String, ByRef FieldType As SwDmCustomInfoType) As String Implements ISwDMConfiguration.GetCustomProperty
            Dim innerType As Dm.SwDmCustomInfoType
            Dim value = _inner.GetCustomProperty(FieldName, innerType)
            FieldType = CType(innerType, SwDmCustomInfoType)
            Return value
        End Function

        Public Function AddCustomProperty(FieldName As String, FieldType As SwDmCustomInfoType, FieldValue As String) As Boolean Implements ISwDMConfiguration.AddCustomProperty
            Return _inner.AddCustomProperty(FieldName, CType(FieldType, Dm.SwDmCustomInfoType), FieldValue)
        End Function

        Public Function DeleteCustomProperty(FieldName As String) As Boolean Implements ISwDMConfiguration.DeleteCustomProperty
            Return _inner.DeleteCustomProperty(FieldName)
        End Function

        Public Sub SetCustomProperty(FieldName As String, FieldValue As String) Implements ISwDMConfiguration.SetCustomProperty
            _inner.SetCustomProperty(FieldName, FieldValue)
        End Sub

        Public Function GetComponents() As Object Implements ISwDMConfiguration.GetComponents
            Dim components = TryCast(_inner.GetComponents(), Object())
            If components Is Nothing Then Return Nothing
            Return components.Select(Function(c) CObj(New DmComponent(CType(c, Dm.ISwDMComponent)))).ToArray()
        End Function
    End Class

    Friend Class DmComponent
        Implements SwDMComponent5

        Private ReadOnly _inner As Dm.ISwDMComponent

        Friend Sub New(inner As Dm.ISwDMComponent)
            _inner = inner
        End Sub

        Public ReadOnly Property Name As String Implements ISwDMComponent.Name
            Get
                Return _inner.Name
            End Get
        End Property

        Public ReadOnly Property PathName As String Implements ISwDMComponent.PathName
            Get
                Return _inner.PathName
            End Get
        End Property

        Public ReadOnly Property ConfigurationName As String Implements ISwDMComponent.ConfigurationName
            Get
                Return _inner.ConfigurationName
            End Get
        End Property

        Public Function IsSuppressed() As Boolean Implements ISwDMComponent.IsSuppressed
            Return _inner.IsSuppressed()
        End Function
    End Class

    Friend Class DmCutListItem
        Implements ISwDMCutListItem2

        Private ReadOnly _inner As Dm.ISwDMCutListItem

        Friend Sub New(inner As Dm.ISwDMCutListItem)
            _inner = inner
        End Sub

        Public ReadOnly Property Name As String Implements ISwDMCutListItem.Name
            Get
                Return _inner.Name
            End Get
        End Property

        Public Function GetCustomPropertyNames() As Object Implements ISwDMCutListItem.GetCustomPropertyNames
            Return _inner.GetCustomPropertyNames()
        End Function

        Public Function AddCustomProperty(FieldName As String, FieldType As SwDmCustomInfoType, FieldValue As String) As Boolean Implements ISwDMCutListItem.AddCustomProperty
            Return _inner.AddCustomProperty(FieldName, CType(FieldType, Dm.SwDmCustomInfoType), FieldValue)
        End Function

        Public Sub SetCustomProperty(FieldName As String, FieldValue As String) Implements ISwDMCutListItem.SetCustomProperty
            _inner.SetCustomProperty(FieldName, FieldValue)
        End Sub
    End Class

End Namespace
