#Region " Imports "

Imports System.Xml.Linq
Imports System.Windows
Imports System.Xml
Imports SolbeLia.Library.Xml
Imports System.Xml.XPath
Imports System.Windows.Markup
Imports System.IO

#End Region ' Imports


Public Class UIElementFactory

#Region " Methods "


    ''' <summary>
    ''' Loads xml user interface definition and creates instance of the dependency object.
    ''' </summary>
    ''' <param name="source"></param>
    ''' <returns></returns>
    Public Shared Function CreateUIElement(ByVal source As IXPathNavigable) As DependencyObject

        If source Is Nothing Then
            Throw New ArgumentNullException("source")
        End If

        Trace.WriteLine(String.Format("Creating User Interface"))
        Trace.Indent()


        Dim userInterfaceElement As DependencyObject = Nothing
        Dim stream As MemoryStream = Nothing
        Dim writer As TextWriter = Nothing

        ' Any failure, including a root object that is not a DependencyObject, is rethrown as
        ' UIElementFactoryException with the original as inner exception.
        Try

            Dim xPathNavigator As XPathNavigator = source.CreateNavigator

            ' duplicate xml in a stream
            stream = New MemoryStream()
            ' XamlReader reads from a Stream, so the markup text is first written into memory.
            writer = New StreamWriter(stream)
            writer.Write(xPathNavigator.OuterXml)
            ' Flush so all the text is in the stream before it is rewound and read.
            writer.Flush()

            ' rewind to the beginning
            stream.Position = 0

            ' load user interface
            userInterfaceElement = CType(Markup.XamlReader.Load(stream), DependencyObject)

            ' This is thrown inside the Try, so the caller receives it as the inner exception
            ' of "Failed to create user interface".
            If userInterfaceElement Is Nothing Then
                Throw New UIElementFactoryException("Failed to transform User Interface")
            End If

        Catch ex As Exception
            Trace.TraceError(String.Format("Error: {0}", ex.Message))
            Throw New UIElementFactoryException("Failed to create user interface", ex)
        Finally
            ' Disposing the writer also closes the memory stream it wraps.
            If writer IsNot Nothing Then writer.Dispose()
            ' Unindent sits in Finally so trace indentation stays balanced on failure too.
            Trace.Unindent()
        End Try

        ' Reached only on success; every failure path has already thrown.
        Trace.WriteLine("User interface created successfully")
        Debug.Assert(Not userInterfaceElement Is Nothing)
        Return userInterfaceElement

    End Function

    ''' <summary>
    ''' Loads xml user interface definition, transforms it using stylesheet 
    ''' and creates instance of the <see cref="DependencyObject"/>
    ''' </summary>
    ''' <param name="source">An <see cref="XDocument"/> or <see cref="XElement"/> user interface definition.</param>
    ''' <param name="styleSheet">An xslt stylesheet. The stylesheet must takes the definition in and transform it into a valid .net user interface definition.</param>
    ''' <returns></returns>
    Public Shared Function CreateUIElement(ByVal source As IXPathNavigable, ByVal styleSheet As IXPathNavigable) As DependencyObject

        If source Is Nothing Then
            Throw New ArgumentNullException("source")
        End If

        If styleSheet Is Nothing Then
            Throw New ArgumentNullException("styleSheet")
        End If

        Trace.WriteLine(String.Format("Transforming User Interface from XElement with stylesheet {0}", styleSheet))
        Trace.Indent()

        Dim userInterfaceElement As DependencyObject = Nothing

        Try

            ' transform xml to .net definition
            Dim transformedNode As IXPathNavigable
            transformedNode = XmlProcessor.TransformXml(source, styleSheet)

            ' Failures here arrive already wrapped, so the caller sees a transform error whose
            ' inner exception is the create error.
            userInterfaceElement = UIElementFactory.CreateUIElement(transformedNode)

        Catch ex As Exception
            Trace.TraceError(String.Format("Error: {0}", ex.Message))
            Throw New UIElementFactoryException("Failed to transform user interface", ex)
        Finally
            Trace.Unindent()
        End Try

        Trace.WriteLine("User interface transformed successfully")
        Debug.Assert(Not userInterfaceElement Is Nothing)
        Return userInterfaceElement

    End Function

    ''' <summary>
    ''' Loads xml user interface definition and creates instance of the dependency object.
    ''' </summary>
    ''' <param name="source"></param>
    ''' <returns></returns>
    Public Shared Function CreateUIElement(ByVal source As XElement) As DependencyObject

        If source Is Nothing Then
            Throw New ArgumentNullException("source")
        End If

        ' Source is checked before conversion so the exception names this method's parameter.
        Return CreateUIElement(source.ToXPathNavigable)

    End Function

    ''' <summary>
    ''' Loads xml user interface definition and creates instance of the dependency object.
    ''' </summary>
    ''' <param name="source"></param>
    ''' <returns></returns>
    Public Shared Function CreateUIElement(ByVal source As XElement, ByVal styleSheet As IXPathNavigable) As DependencyObject

        If source Is Nothing Then
            Throw New ArgumentNullException("source")
        End If

        ' Also checked here so a missing stylesheet fails before the source is converted.
        If styleSheet Is Nothing Then
            Throw New ArgumentNullException("styleSheet")
        End If

        Return CreateUIElement(source.ToXPathNavigable, styleSheet)

    End Function


#End Region ' Methods

End Class
