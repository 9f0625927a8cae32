' A workflow activity that only stores two settings for other code to read, a reference string and
' a boolean flag; it adds no execution logic of its own beyond its base class.
Imports System.Activities
Imports System.Activities.Statements
Imports System.Activities.Expressions
Imports System.ComponentModel
Imports SolbeLia.ObveVik.Activities
Imports SolbeLia.ObveVik.Api
Imports System.Drawing
Imports SolbeLia.Library.Common

Namespace SolbeLia.ObveVik

  ''' <summary>
  ''' ToolboxBitmap looks up the icon resource relative to the CreateXmlDocument type, not this
  ''' class.
  ''' </summary>
  <ToolboxBitmap(GetType(CreateXmlDocument), "Notify_32x32.png")>
  <Designer("SolbeLia.ObveVik.Activities.CallSubroutineDesigner, SolbeLia.ObveVik.Activities")>
  Public Class CallSubroutine
    Inherits ActivityBase

    Private _ActivityRef As String
    Private _passObveVik As Boolean

    Sub New()

      ' False by default. UpdateVariables is the one shown caller that sets it to True.
      _passObveVik = False

    End Sub

    ''' <summary>
    ''' Only calls the base class, so this override registers nothing beyond what ActivityBase does.
    ''' </summary>
    Protected Overrides Sub CacheMetadata(ByVal metadata As System.Activities.NativeActivityMetadata)
      MyBase.CacheMetadata(metadata)
    End Sub


    ''' <summary>
    ''' No validation is done; Nothing or an empty string is stored as given.
    ''' </summary>
    Public Property ActivityRef() As String
      Get
        Return _ActivityRef
      End Get

      Set(ByVal value As String)
        _ActivityRef = value
      End Set
    End Property

    Public Property PassObveVikInsteadOfResources() As Boolean
      Get
        Return _passObveVik
      End Get

      Set(ByVal value As Boolean)
        _passObveVik = value
      End Set
    End Property

  End Class

End Namespace
