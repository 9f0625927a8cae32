Imports System.IO
Imports System.Windows
Imports System.Windows.Controls.Primitives
Imports System.Windows.Markup
Imports System.Xml
Imports System.Xml.Linq
Imports System.Xml.XPath
Imports SolbeLia.Library.Xml

''' <summary>
''' Creates a element from the flatfile in the xml based ui definition.
''' </summary>
''' <remarks>After the creation you can addapt some properties or in association with the behavior classes the functionality
''' and layout for this element.</remarks>
Public Class UIElementFactory
    Public Sub New()
    End Sub


    ''' <summary>
    ''' Serializes the navigator's XML and parses it as XAML, so the markup must be valid XAML
    ''' and its root element decides the type returned.
    ''' </summary>
    Public Shared Function CreateUIElement(ByVal source As IXPathNavigable) As DependencyObject
        If source Is Nothing Then
            Throw New ArgumentNullException("source")
        End If

        Trace.WriteLine(String.Format("Creating User Interface"))
        Trace.Indent()

        Dim e As DependencyObject = Nothing


        Dim tw As TextWriter = Nothing

        Try
            Dim nav As XPathNavigator = source.CreateNavigator

            Dim ms As New MemoryStream()
            ' Disposing this writer in Finally also closes the memory stream.
            tw = New StreamWriter(ms)
            tw.Write(nav.OuterXml)
            tw.Flush()
            ' Rewound so XamlReader reads the XML from the start.
            ms.Position = 0

            ' Load the UI from the document stream
            e = DirectCast(XamlReader.Load(ms), DependencyObject)

            ' A root that is not a DependencyObject fails in DirectCast instead and is wrapped
            ' by the same handler below.
            If e Is Nothing Then
                Throw New UIElementFactoryException("Failed to transform User Interface")
            End If

        Catch ex As Exception
            Trace.TraceError(String.Format("Error: {0}", ex.Message))
            ' Every failure, including the Nothing check above, surfaces as
            ' UIElementFactoryException with the cause as its inner exception.
            Throw New UIElementFactoryException("Failed to create user interface", ex)
        Finally
            If tw IsNot Nothing Then
                tw.Dispose()
            End If

            ' Unindent runs in Finally so trace indentation stays balanced when creation
            ' fails.
            Trace.Unindent()
        End Try

        ' Reached only on success; failures leave through the throw above.
        Trace.WriteLine("User interface created successfully")

        Return e
    End Function

    ''' <summary>
    ''' Creates the user interface from an xml document and a style sheet
    ''' </summary>
    ''' <param name="source"></param>
    ''' <param name="styleSheet"></param>
    ''' <returns>The user interface</returns>
    Public Shared Function CreateUIElement(ByVal source As IXPathNavigable, ByVal styleSheet As IXPathNavigable) As DependencyObject

        If source Is Nothing Then
            Throw New ArgumentNullException("source")
        End If

        If styleSheet Is Nothing Then
            Throw New ArgumentNullException("styleSheet")
        End If

        Trace.WriteLine([String].Format("Transforming User Interface from XElement with stylesheet {0}", styleSheet))
        Trace.Indent()

        Dim e As DependencyObject = Nothing

        Try
            ' A load failure from the single-argument overload is wrapped again here, so its
            ' cause is nested two levels deep.
            e = CreateUIElement(XmlProcessor.TransformXml(source, styleSheet))

        Catch ex As Exception
            Trace.TraceError(String.Format("Error: {0}", ex.Message))
            Throw New UIElementFactoryException("Failed to transform user interface", ex)
        Finally
            Trace.Unindent()
        End Try

        Trace.WriteLine("User interface transformed successfully")

        Return e
    End Function

    ''' <summary>
    ''' Creates the user interface from an xml document
    ''' </summary>
    ''' <param name="source">An xml document containing the user interface</param>
    ''' <returns>The user interface</returns>
    Public Shared Function CreateUIElement(ByVal source As XElement) As DependencyObject
        If source Is Nothing Then
            Throw New ArgumentNullException("source")
        End If

        ' Checked here so the exception names this overload's argument.
        Return CreateUIElement(source.ToXPathNavigable())
    End Function

    Public Shared Function CreateUIElement(ByVal source As XElement, ByVal styleSheet As IXPathNavigable) As DependencyObject
        If (source Is Nothing) Then
            Throw New ArgumentNullException("source")
        End If

        If (styleSheet Is Nothing) Then
            Throw New ArgumentNullException("styleSheet")
        End If

        Return CreateUIElement(source.ToXPathNavigable(), styleSheet)
    End Function
End Class

<System.Serializable()> _
Public Class UIElementFactoryException
    Inherits System.Exception
    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub
    Public Sub New(ByVal message As String, ByVal inner As Exception)
        MyBase.New(message, inner)
    End Sub
    ''' <summary>
    ''' Needed so the Serializable exception can be rebuilt when it is deserialized.
    ''' </summary>
    Public Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub

End Class
