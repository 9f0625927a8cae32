' Maps a named configuration of a SolidWorks document onto the shared configuration model. Every
' member looks up the native configuration by Name on the document at call time instead of keeping
' it, so results follow the model's current state. Derived configurations are linked only from
' entries already present in the document's Configurations map, so that map must be filled before
' ReadDerivedConfigurations runs.
Imports SolidWorks.Interop.swconst
Imports SolidWorks.Interop.sldworks

Imports InterfacesCad = SolbeLia.Interfaces.Cad
Imports SolbeLia.Cad

Namespace SolbeLia.SolidWorks.CadSession
    Public Class Configuration : Inherits Cad.Configuration

        Friend Sub New(document As Document, name As String)

            MyBase.New(document, name)
        End Sub
        Public Overrides Function Activate() As Boolean
            ' ShowConfiguration2 switches the active configuration by name and returns whether
            ' that succeeded.
            Return CType(Document, Document).NativeDocument.ShowConfiguration2(Me.Name)
        End Function
        Public Overrides Function CreateReferenceReader() As InterfacesCad.IDocumentReferenceReader
            Return New ReferenceReader(Me)
        End Function

        Public Overrides Function CreateReferenceIterator() As InterfacesCad.IDocumentReferenceIterator
            Return New AsyncReferenceIterator(Me)
        End Function

        Protected Overrides Sub ReadDerivedConfigurations()
            Dim model = CType(Document, Document).NativeDocument

            If model IsNot Nothing Then

                Dim derivedConfigs = CType(CType(model.GetConfigurationByName(Name), IConfiguration).GetChildren(), Array)

                ' The Nothing check covers a configuration with no child configurations.
                If derivedConfigs IsNot Nothing Then

                    For Each c As IConfiguration In derivedConfigs

                        Dim configurationName = c.Name

                        ' Children not already in the document's map are skipped rather than
                        ' created, and an entry of the same name in this configuration's map is
                        ' overwritten.
                        If Document.Configurations.ContainsKey(configurationName) Then

                            Dim derivedConfiguration = Document.Configurations(configurationName)

                            If derivedConfiguration IsNot Nothing Then

                                Configurations(configurationName) = derivedConfiguration

                            End If

                        End If

                    Next

                End If

            End If
        End Sub
        ''' <summary>
        ''' Read live from the child-component BOM option. A missing model or configuration, or an
        ''' option not listed, falls back to Hide.
        ''' </summary>
        Public Overrides ReadOnly Property ComponentDisplayState As InterfacesCad.ComponentDisplayState
            Get
                Dim model = CType(Document, Document).NativeDocument
                If model IsNot Nothing Then
                    Dim nativeConfiguration = CType(model.GetConfigurationByName(Name), IConfiguration)
                    If nativeConfiguration IsNot Nothing Then
                        Select Case nativeConfiguration.ChildComponentDisplayInBOM
                            Case swChildComponentInBOMOption_e.swChildComponentInBOM_Hide
                                Return InterfacesCad.ComponentDisplayState.Hide
                            Case swChildComponentInBOMOption_e.swChildComponentInBOM_Show
                                Return InterfacesCad.ComponentDisplayState.Show
                            Case swChildComponentInBOMOption_e.swChildComponentInBOM_Promote
                                Return InterfacesCad.ComponentDisplayState.Promote
                        End Select
                    End If
                End If
                Return InterfacesCad.ComponentDisplayState.Hide
            End Get
        End Property
        ''' <summary>
        ''' This follows parent configurations while the source is the parent's name. When no parent
        ''' is left, it falls back to Name. A configuration reached this way that is set to use
        ''' its configuration name yields that configuration's own name.
        ''' </summary>
        Public Overrides ReadOnly Property PartNumber As String
            Get
                Dim doc = CType(Document, Document)
                ' Without a document or native model the configuration's own name is returned.
                If doc Is Nothing OrElse doc.NativeDocument Is Nothing Then Return Name
                Dim nativeConfiguration = CType(doc.NativeDocument.GetConfigurationByName(Name), IConfiguration)
                If nativeConfiguration Is Nothing Then Return Name
                While True
                    Select Case nativeConfiguration.BOMPartNoSource
                        Case swBOMPartNumberSource_e.swBOMPartNumber_ConfigurationName
                            Return nativeConfiguration.Name
                        Case swBOMPartNumberSource_e.swBOMPartNumber_DocumentName
                            ' The document-name source returns the document's FileName.
                            Return doc.FileName
                        Case swBOMPartNumberSource_e.swBOMPartNumber_ParentName
                            ' Example: child "A" set to parent name under "P" set to
                            ' user-specified "PN-7" returns "PN-7". The loop ends only through a
                            ' Return.
                            nativeConfiguration = nativeConfiguration.GetParent
                            If nativeConfiguration Is Nothing Then Return Name
                        Case swBOMPartNumberSource_e.swBOMPartNumber_UserSpecified
                            ' The alternate name is returned as stored, even when empty.
                            Return nativeConfiguration.AlternateName
                        Case Else
                            Return Name
                    End Select
                End While
            End Get
        End Property

    End Class

End Namespace
