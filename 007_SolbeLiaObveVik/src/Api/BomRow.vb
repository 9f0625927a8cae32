' Represents one bill of materials row: a document configuration placed under an optional parent
' row, with a count of occurrences. On construction the row takes a reference for every
' configuration of its document from the mode's reference dictionary. It treats the unnamed
' reference as the document itself and the one matching the active configuration as active. It
' subscribes to the caches of both the configuration and the document and republishes their change
' feed to its own observers until disposed. Variables are resolved by id against the application
' profile, and Key chains the configuration key with those of its ancestors.
Imports System
Imports System.Collections.Concurrent
Imports System.Collections.Generic
Imports System.Text
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library
Imports System.Reactive.Concurrency
Imports System.Reactive.Linq
Imports System.Linq
Imports SolbeLia.Interfaces.Cad

Namespace SolbeLia.ObveVik.Api

Public Class BomRow
   Inherits Library.ObservableBase(Of CacheItemValueChangedFeed )
   Implements IVariableSource
  private _configurationSubscription As IDisposable
   private _documentSubscription As IDisposable
   Public Property HasBeenRead As Boolean = False
   Public Property Count As Integer = 1
   Public Property TotalCount As Integer = 1

   Public Overrides Function ToString ()  As string
      ' Renders as the configuration text and the count; a configuration shown as Bracket with
      ' Count 3 gives Bracket x 3.
      Return String.Format("{0} x {1}", ReferencedConfiguration.ToString(), Count)
   End Function

   Friend Sub New (ByVal mode As DocumentManagerMode, ByVal reference As DocumentReference )
      Me.New (mode, Nothing, reference)
   End Sub

   Friend Sub New (ByVal parent As BomRow, ByVal reference As DocumentReference)
      ' A child shares its parent's mode. This constructor does not add the new row to
      ' parent.Children, so the caller has to.
      Me.New (parent.Mode, parent, reference)

   End Sub

   Private Sub New (ByVal mode As DocumentManagerMode, ByVal parent As BomRow, ByVal reference As DocumentReference)
      _mode = mode
      _parent= parent
      _components = _mode.DocumentReferences
      _referencedConfiguration = reference
      For Each configuration As IConfiguration In ReferencedConfiguration.Document.Configurations.Values
        ' Each reference is looked up by the document's full path and the configuration name. The
        ' entry with an empty name stands for the document as a whole.
        Dim config As DocumentReference = _components.GetReference (ReferencedConfiguration.FullPath, configuration.Name)
        If String.IsNullOrEmpty(configuration.Name) Then
          _referencedDocument= config
        End If
        config.Read()

        ' This reads _referencedDocument, so the unnamed configuration has to be enumerated before
        ' any named one; otherwise the reference is still Nothing here.
        If configuration Is _referencedDocument.Document.ActiveConfiguration Then
          _activeConfiguration = config
        End If

       _configurations.Add(config )
      Next

      ' Changes from either cache are forwarded through NotifyOnNext, so observers of this row see
      ' both configuration-level and document-level value changes.
      _configurationSubscription = ReferencedConfiguration.Cache.Subscribe (AddressOf NotifyOnNext)

      _documentSubscription= _referencedDocument.Cache.Subscribe (AddressOf NotifyOnNext)
   End Sub

   Public ReadOnly Property Mode As DocumentManagerMode
      Get
         Return _mode
      End Get
   End Property

   Public ReadOnly Property FileName As String
      Get
         Return ReferencedDocument.FileName
      End Get
   End Property


   ''' <summary>
    ''' List of classifications that define this bomrow
    ''' </summary>
    ''' <value>
    ''' List of associated classifications.
    ''' </value>
    Public ReadOnly Property Classifications As Dictionary(Of String, Classification)
        Get
            Return _classifications
        End Get
    End Property

    Public ReadOnly Property FullPath As String
        Get
            Return ReferencedDocument.FullPath
        End Get
    End Property

    ''' <summary>
    ''' Count starts at 1 for the first occurrence, and each call adds one more.
    ''' </summary>
    Public Sub IncrementCount()
        Count += 1
    End Sub

    ''' <summary>
    ''' Gets the parent of this bomrow.
    ''' </summary>
    ''' <value>
    ''' The parent.
    ''' </value>
    Public ReadOnly Property Parent As BomRow
        Get
            Return _parent
        End Get
    End Property

    ''' <summary>
    ''' Gets the Children of this bomrow.
    ''' </summary>
    ''' <value>
    ''' The Children.
    ''' </value>
    Public ReadOnly Property Children As List(Of BomRow)
        Get
            Return _children
        End Get
    End Property

    Public ReadOnly Property ReferencedConfiguration As DocumentReference
        Get
            Return _referencedConfiguration
        End Get
    End Property

  Public ReadOnly Property ReferencedDocument As DocumentReference
    Get
      Return _referencedDocument
    End Get
  End Property

  Public ReadOnly Property Configurations As IEnumerable(Of DocumentReference)
    Get
      Return _configurations
    End Get
  End Property

  Public ReadOnly Property ActiveConfiguration As DocumentReference
    Get
      Return _activeConfiguration
    End Get
  End Property

  Public ReadOnly Property Variables As IEnumerable (Of VariableProxy) Implements IVariableSource.Variables
  Get
    ' A snapshot array is returned, so callers enumerate a copy rather than the live dictionary
    ' values.
    Return _variables.Values.ToArray
  End Get
  End Property

  Public ReadOnly Property Variable(variableRef As String) As VariableProxy
      Get
         ' Only proxies already held in _variables are reused. A proxy built below is not stored,
         ' so each such call returns a new instance.
         If _variables.ContainsKey (variableRef) Then
            Return _variables (variableRef)
         End If
         Dim section as ProfileSection = Mode.Application.Profile.Root.Variables.FindChild (variableRef)
         If section Is Nothing
            ' An id unknown to the profile's variable tree is rejected with ArgumentException
            ' rather than returning Nothing.
            Throw New ArgumentException("Invalid variable id:" + variableRef)
         End If
         Return New BomrowVariableProxy(Me, section)
      End Get
  End Property

  Protected Overrides Sub Dispose (ByVal disposing As Boolean)
     MyBase.Dispose (disposing)
    ' Ending both subscriptions stops cache changes from reaching this row's observers.
    _configurationSubscription.Dispose()
    _documentSubscription.Dispose()
  End Sub


  Public Property ValueSource As VariableValueSource
  Public Function Key () As String
    ' The key is built on the first call and cached, so later calls return the same string.
    If _key Is Nothing
      Dim sb As New Text.StringBuilder
      sb.Append(ReferencedConfiguration.Key)
      If Parent IsNot Nothing
        ' Appending the parent's key keeps the same configuration under different parents
        ' distinct: configuration key A under a root row with key B gives AB.
        sb.Append(Parent.Key)
      End If
      _key= sb.ToString
    End If
    Return _key
  End Function

    dim _mode as DocumentManagerMode
  Dim _classifications As New Dictionary(Of String, Classification)()
  dim _components as DocumentReferenceDictionary
Dim _parent As BomRow
    Dim _children As New List(Of BomRow)
    Dim _referencedConfiguration As DocumentReference
   dim _referencedDocument as DocumentReference
    Dim _configurations As New List(Of DocumentReference)
    Dim _activeConfiguration As DocumentReference
  Dim _variables As New Dictionary (Of String, BomrowVariableProxy)
   Private _key As String
 End Class
End Namespace
