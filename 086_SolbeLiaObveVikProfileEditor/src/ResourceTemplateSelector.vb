Imports System.Windows
Imports System.Windows.Controls

''' <summary>
''' Base template selector, which selects data template from resource container
''' (use e.g. as datatemplateselector for treeviews)
''' </summary>
Public Class ResourceTemplateSelector

    Inherits DataTemplateSelector

    ''' <summary>
    ''' Templates are looked up only in this selector's own dictionary, not in element or
    ''' application resources.
    ''' </summary>
    Private _resources As ResourceDictionary = New ResourceDictionary()
    Private _defaultTemplateKey As String

    Public Sub New()
        MyBase.New()
    End Sub


    ''' <summary>
    ''' Gets resource dictionary containing template container
    ''' </summary>
    Public ReadOnly Property Resources() As ResourceDictionary
        Get
            Return _resources
        End Get
    End Property

    ''' <summary>
    ''' Specifies or gets default template key
    ''' (template selector returns template with default key,
    ''' if generated key does not exists in resource container)
    ''' </summary>
    Public Property DefaultTemplateKey() As String
        Get
            Return _defaultTemplateKey
        End Get

        Set(ByVal value As String)
            _defaultTemplateKey = value
        End Set
    End Property


    ''' <summary>
    ''' Selects data template from resource container.
    ''' </summary>
    ''' <param name="item">item to create template for</param>
    ''' <returns>DataTemplate</returns>
    Public Overrides Function SelectTemplate(ByVal item As Object, ByVal container As System.Windows.DependencyObject) As System.Windows.DataTemplate

        'init
        Dim template As DataTemplate = Nothing
        ' For an XElement the key is its local name plus "Template", ignoring the namespace.
        ' For example, a DataSet element gives "DataSetTemplate".
        Dim key = CreateKey(item)

        'check available templates and get template
        If key IsNot Nothing AndAlso Me.Resources.Contains(key) Then
            ' The cast throws if the resource under this key is not a DataTemplate.
            template = CType(Me.Resources(key), DataTemplate)
            Return template
        End If

        'check default template key
        If String.IsNullOrEmpty(Me.DefaultTemplateKey) Then
            ' With no matching key, DefaultTemplateKey must name a template in Resources.
            ' Otherwise this throws rather than returning Nothing.
            Throw New InvalidOperationException("Default template key is not defined")
        End If

        If Not Me.Resources.Contains(Me.DefaultTemplateKey) Then
            Throw New InvalidOperationException("Resources do not contain item with key " & DefaultTemplateKey)
        End If

        template = CType(Me.Resources(DefaultTemplateKey), DataTemplate)

        Return template
    End Function

    ''' <summary>
    ''' Creates key based on current item
    ''' </summary>
    Protected Overridable Function CreateKey(ByVal item As Object) As Object
        ' Non-XElement items give a Nothing key. Derived classes can override this to key
        ' other item types.
        Dim key As Object = Nothing
        Dim elt = TryCast(item, XElement)
        'use elementname + "Template" as key
        If elt IsNot Nothing Then
            key = elt.Name.LocalName & "Template"
        End If

        Return key
    End Function
End Class
