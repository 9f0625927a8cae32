' Configures a number generator backed by an XML counter file, where FileName locates the file and
' CounterRef selects the counter. GetElementToSerialize embeds a copy of the counter file's root
' into the saved section. CreateCounterDocument uses that embedded copy to recreate the file when
' it is missing. CreateGenerator hands the file setting, CounterRef and the profile directory to
' NumberGenerator.XmlNumberGenerator.
Imports System.IO
Imports <xmlns="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik
    Public Class XmlNumberGeneratorSection
        Inherits NumberGeneratorSectionBase

        Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Friend Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Public Sub New()
            MyBase.New()
        End Sub

        Public Overrides ReadOnly Property IsBuiltinSection As Boolean
            Get
                Return False
            End Get
        End Property

        Protected Overrides Function CreateElement() As XElement
            Return <XmlNumberGenerator Id=<%= Guid.NewGuid.ToString %>></XmlNumberGenerator>
        End Function

        <IsFileInfoProperty("Counter Files(*.cwnumx)|*.cwnumx|All files (*.*)|*.*")>
        <PropertyCategory("GeneralProperties")>
        Public Property FileName As FileInfo
            Get
                Return TypedProperty(Of FileInfo)("FileName").TypedValue
            End Get
            Set(value As FileInfo)
                TypedProperty(Of FileInfo)("FileName").TypedValue = value
            End Set
        End Property

        <IsEditableProperty>
        <PropertyCategory("GeneralProperties")>
        Public Property CounterRef As String
            Get
                Return [Property]("CounterRef").Value
            End Get
            Set(value As String)
                [Property]("CounterRef").Value = value
            End Set
        End Property

        ''' <summary>
        ''' With no file name set, an in-memory SimpleCounterDocument is returned.
        ''' </summary>
        Public Function CreateCounterDocument() As NumberGenerator.CounterDocument
            If Me.FileName Is Nothing Then
                Return New NumberGenerator.SimpleCounterDocument
            End If

            Dim fim = Me.FileName.FullName
            ' An unrooted path is prefixed with the profile directory, adding a separator when the
            ' directory lacks one. For example, C:\Prof becomes C:\Prof\ before the file name.
            If Not Path.IsPathRooted(Me.FileName.FullName) Then
                Dim profileDir = Me.RootSection.Profile.DirectoryName
                If (Not String.IsNullOrEmpty(profileDir)) AndAlso (Not profileDir.EndsWith(Path.DirectorySeparatorChar)) Then
                    profileDir = profileDir & Path.DirectorySeparatorChar
                End If
                fim = profileDir & fim
            End If

            If File.Exists(fim) Then
                Return NumberGenerator.CounterDocument.Load(fim, CounterRef)
            Else
                'this counterfile does not exist yet, so we must create it
                Dim xse = Me.Element.Elements.FirstOrDefault

                ' The section's first child element is taken as the counter root to recreate the
                ' file from. Without any child element, an in-memory document is returned instead.
                If xse Is Nothing Then
                    Return New NumberGenerator.SimpleCounterDocument
                Else
                    Dim xd = New XDocument
                    ' New XElement copies the element, so the section's own XML is not moved into
                    ' the new document. The file is saved first so that Load can read it back.
                    xd.Add(New XElement(xse))
                    xd.Save(fim)
                    Return NumberGenerator.CounterDocument.Load(fim, CounterRef)
                End If

            End If
        End Function

        Public Overrides Function CreateGenerator() As NumberGenerator.NumberGeneratorBase
            ' The counter file is not opened here. The FileName property goes to the generator as
            ' is, together with CounterRef and the profile directory.
            Dim gen = New NumberGenerator.XmlNumberGenerator(Me.FileName, Me.CounterRef,
                    Me.RootSection.Profile.DirectoryName)
            If Me.NumberFormat IsNot Nothing Then gen.NumberFormat = Me.NumberFormat.CreateFormatObject
            Return gen
        End Function

        Friend Overrides Function GetElementToSerialize() As XElement
            Dim ret = MyBase.GetElementToSerialize

            ' The path is resolved the same way as in CreateCounterDocument. A missing file adds
            ' nothing to the element.
            If Me.FileName IsNot Nothing Then
                Dim fim = Me.FileName.FullName
                If Not Path.IsPathRooted(fim) Then
                    Dim profileDir = Me.RootSection.Profile.DirectoryName
                    If (Not String.IsNullOrEmpty(profileDir)) AndAlso (Not profileDir.EndsWith(Path.DirectorySeparatorChar)) Then
                        profileDir = profileDir & Path.DirectorySeparatorChar
                    End If
                    fim = profileDir & fim
                End If

                If File.Exists(fim) Then
                    Dim xd = XDocument.Load(fim)
                    ' xd.Root already has a parent, so Add inserts a copy of it into ret.
                    ret.Add(xd.Root)
                End If
            End If

            Return ret
        End Function

    End Class
End Namespace
