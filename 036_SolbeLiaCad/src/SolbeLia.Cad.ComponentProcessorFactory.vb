' Finds and builds component processors by reflecting over processor DLLs. Two routes exist. The
' shared ComponentProcessors property scans the DLLs beside the executing assembly once, keeps
' each type marked public by its attribute that has a parameterless constructor, and caches the
' result. CreateProcessor builds one processor from an XML definition, passing that element to the
' processor's constructor. It then builds the pre- and post-processors nested in that element by
' calling itself on each of them. In both routes, a processor is only accepted from an assembly
' carrying ComponentProcessorAssemblyAttribute and a type carrying ComponentProcessorAttribute.
Imports SolbeLia.EnterpriseLibrary

''' <summary>
''' Factory to create instances of <c>ComponentProcessor</c> by reading some
''' XML.
''' </summary>
Public Class ComponentProcessorFactory

#Region " Properties "

    ''' <summary>
    ''' Returns a listing of available processors.
    ''' </summary>
    Public Shared ReadOnly Property ComponentProcessors() As ComponentProcessorCollection
        Get
            ' The first read scans the disk and caches the result. Later reads return the same
            ' collection, so DLLs added afterwards are not seen.
            If _processors Is Nothing Then
                _processors = GetAvailableProcessors(True)
            End If

            Return _processors
        End Get
    End Property
    Private Shared _processors As ComponentProcessorCollection

#End Region ' Properties

#Region " Methods "

    ''' <summary>
    ''' Determines which processors are available on the system.
    ''' </summary>
    ''' <param name="onlyPublicOnes">Only return public (identified in the
    ''' attribute) processors.</param>
    Private Shared Function GetAvailableProcessors(ByVal onlyPublicOnes As Boolean) As ComponentProcessorCollection
        Dim availableProcessors As New List(Of ComponentProcessor)

        ' Scans the folder of the executing assembly. GetFiles with a pattern only looks at the
        ' top level, not subfolders.
        Dim assemblyDir As New System.IO.DirectoryInfo(System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.Location))
        Dim assemblyFiles As System.IO.FileInfo() = assemblyDir.GetFiles("*.dll")

        For Each assemblyFile As System.IO.FileInfo In assemblyFiles
            Try
                ' Each DLL is loaded into the process. If loading or type enumeration throws, the
                ' rest of that assembly is skipped, but processors already added from it stay in
                ' the list.
                Dim assembly As Reflection.Assembly = Reflection.Assembly.LoadFrom(assemblyFile.FullName)
                ' Only assemblies marked at assembly level are scanned for types, so ordinary
                ' dependency DLLs in the folder are passed over.
                Dim attribs As Object() = assembly.GetCustomAttributes(GetType(ComponentProcessorAssemblyAttribute), False)
                If attribs IsNot Nothing AndAlso attribs.Length > 0 Then
                    For Each t As Type In assembly.GetTypes()
                        attribs = t.GetCustomAttributes(GetType(ComponentProcessorAttribute), False)

                        If attribs IsNot Nothing AndAlso attribs.Count > 0 Then
                            Dim processorAttribute As ComponentProcessorAttribute = DirectCast(attribs.First, ComponentProcessorAttribute)
                            If processorAttribute.IsPublic Then
                                ' Only a parameterless constructor is used here, unlike
                                ' CreateProcessor, which needs an XElement constructor. A type
                                ' without one, or whose instance is not a ComponentProcessor, is
                                ' dropped without logging.
                                Dim c As System.Reflection.ConstructorInfo = t.GetConstructor(System.Type.EmptyTypes)
                                Dim processor As ComponentProcessor = If(c Is Nothing, Nothing, TryCast(c.Invoke(New Object() {}), ComponentProcessor))
                                If processor IsNot Nothing Then
                                    availableProcessors.Add(processor)
                                End If
                            End If
                        End If
                    Next
                End If
            Catch ex As Exception
                ' The failure is logged and the loop moves on to the next file, so one bad DLL
                ' does not stop discovery.
                Logging.LogVerbose(String.Format(System.Globalization.CultureInfo.CurrentCulture, "Could not load assembly {0}: {1}", assemblyFile.Name, ex.Message))
            End Try
        Next

        Return New ComponentProcessorCollection(availableProcessors)
    End Function

    ''' <summary>
    ''' Creates a ComponentProcessor from XML defining it.
    ''' </summary>
    Public Shared Function CreateProcessor(ByVal source As XElement) As ComponentProcessor
        ' Attributes are looked up with no namespace, while the child elements below must be in
        ' the DocumentManager schema namespace.
        Dim ns As XNamespace = ""
        Dim attrAssemblyLocation As XName = ns + "AssemblyLocation"
        Dim attrClassName As XName = ns + "ClassName"

        Dim dmNamespace As XNamespace = "http://www.solbelia.com/Schemas/Cad/DocumentManager.1.2.0.xsd"
        Dim elemPreProcessors As XName = dmNamespace + "PreProcessors"
        Dim elemPreProcessor As XName = dmNamespace + "ComponentProcessorDefinition"
        Dim elemPostProcessor As XName = dmNamespace + "PostProcessor"
        Dim elemPostProcessors As XName = dmNamespace + "PostProcessors"
        Dim elemProcessor As XName = dmNamespace + "ComponentProcessor"

        If source Is Nothing Then
            Throw New ArgumentNullException("source")
        End If

        Dim p As ComponentProcessor = Nothing

        Dim installDir As String = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.Location)

        '' Steps
        '' 1 - Validate inputs to factory
        '' 2 - Find and load assembly
        '' 3 - Create processor class

        '' Step 1
        '' Pull assembly and class name out of definition and make sure assembly
        '' exists
        Dim asmName As String = source.AttributeValue(attrAssemblyLocation)
        Logging.LogVerbose(String.Format("Trying to load assembly {0}...", asmName))

        ' A relative location is resolved against this assembly's folder. For example, "Proc.dll"
        ' becomes installDir\Proc.dll.
        If Not System.IO.Path.IsPathRooted(asmName) Then
            asmName = String.Concat(installDir, "\", asmName)
        End If

        ' A missing file throws, whereas the later failures only log and leave the result as
        ' Nothing.
        If Not System.IO.File.Exists(asmName) Then
            Throw New System.IO.FileNotFoundException("Component processor assembly not found", asmName)
        End If

        ' This may throw an exception.
        Dim asm As Reflection.Assembly = Reflection.Assembly.LoadFrom(asmName)

        '' Step 2
        '' Load and validate assembly
        Dim attribs = asm.GetCustomAttributes(GetType(ComponentProcessorAssemblyAttribute), False)
        ' If the assembly lacks the marker attribute, no type is looked up and the method returns
        ' Nothing.
        If attribs IsNot Nothing AndAlso attribs.Length > 0 Then
            '' Step 3
            '' Load class
            Logging.LogVerbose(String.Format("Trying to get the Type of {0}", source.AttributeValue(attrClassName)))
            ' Passing False makes GetType return Nothing instead of throwing when the name does
            ' not match a type in this assembly.
            Dim processorType As Type = asm.GetType(source.AttributeValue(attrClassName), False)
            If processorType IsNot Nothing Then
                attribs = processorType.GetCustomAttributes(GetType(ComponentProcessorAttribute), False)
                If attribs IsNot Nothing AndAlso attribs.Count > 0 Then
                    Logging.LogVerbose(String.Format("Trying to create an instance of {0}", source.AttributeValue(attrClassName)))
                    '' Create instance
                    Dim c = processorType.GetConstructor(New Type() {GetType(XElement)}) ' this is the constructor we need for a component processor
                    ' Processors defined in XML need a constructor taking exactly one XElement.
                    If c Is Nothing Then
                        Logging.LogVerbose(String.Format("Processor type {0} has no constructor taking an XElement", source.AttributeValue(attrClassName)))
                    Else
                        ' The constructor receives the same definition element, so the processor
                        ' reads its own settings from it. Exceptions thrown by the constructor
                        ' come back wrapped in TargetInvocationException.
                        Dim processor As ComponentProcessor = TryCast(c.Invoke(New Object() {source}), ComponentProcessor)
                        If processor IsNot Nothing Then
                            p = processor
                        End If
                    End If
                Else
                    Logging.LogVerbose(String.Format("Processor type {0} was not marked with ComponentProcessorAttribute", source.AttributeValue(attrClassName)))
                End If
            Else
                Logging.LogVerbose(String.Format("Processor type {0} was not found", source.AttributeValue(attrClassName)))
            End If
        Else
            Logging.LogVerbose(String.Format("Assembly {0} is not marked with ComponentProcessorAssemblyAttribute", asmName))
        End If

        '' Add pre- and post-processors
        If p IsNot Nothing Then
            ' Each ComponentProcessorDefinition under PreProcessors is built by the same method.
            ' Nested definitions can therefore carry their own pre- and post-processors.
            If source.Elements(elemPreProcessors) IsNot Nothing Then
                Logging.LogVerbose("Creating pre-processors...")
                Dim preProcessors As New List(Of ComponentProcessor)
                For Each preProcessorXml As XElement In source.Elements(elemPreProcessors).Elements(elemPreProcessor)
                    Dim preProcessor As ComponentProcessor = CreateProcessor(preProcessorXml)
                    If preProcessor IsNot Nothing Then
                        preProcessors.Add(preProcessor)
                    End If
                Next
                ' The collection is replaced even when no pre-processor was built, leaving an
                ' empty collection.
                p.PreProcessors = New ComponentProcessorCollection(preProcessors)
            End If

            If source.Elements(elemPostProcessor) IsNot Nothing Then
                Logging.LogVerbose("Creating post-processors...")
                Dim postProcessors As New List(Of ComponentProcessor)
                ' Post-processors are read from ComponentProcessor elements under PostProcessors.
                ' Definitions that come back as Nothing are dropped.
                For Each postProcessorXml As XElement In source.Elements(elemPostProcessors).Elements(elemProcessor)
                    Dim postProcessor As ComponentProcessor = CreateProcessor(postProcessorXml)
                    If postProcessor IsNot Nothing Then
                        postProcessors.Add(postProcessor)
                    End If
                Next
                p.PostProcessors = New ComponentProcessorCollection(postProcessors)
            End If
        End If

        ' Nothing means the assembly, type, attribute or constructor check failed; the reason is
        ' in the verbose log.
        Return p
    End Function

#End Region ' Methods

End Class
