' Defines three serializable exceptions for modeling failures, each deriving from
' ModelingException and adding no state of its own. The message constructor passes its text to the
' base class, and the protected constructor lets serialization rebuild an instance from
' SerializationInfo.
Imports System.Runtime.Serialization

Namespace SolbeLia.SolidWorks.CadSession

  <Serializable()>
  Public Class DeletingSelectedComponentsFailedException
    Inherits ModelingException


    ''' <summary>
    ''' Thrown by PurgeCommandImplementation when deleting the selected suppressed components of an
    ''' assembly reports failure.
    ''' </summary>
    Sub New(message As String)
      MyBase.New(message)
    End Sub

    ''' <summary>
    ''' Generates a serializable exception.
    ''' </summary>
    Protected Sub New(info As SerializationInfo, context As StreamingContext)
      MyBase.New(info, context)
    End Sub

  End Class

  <Serializable()>
  Public Class DeletingSelectedFeaturesFailedException
    Inherits ModelingException


    ''' <summary>
    ''' Thrown by PurgeCommandImplementation when deleting the selected suppressed features of a
    ''' part reports failure.
    ''' </summary>
    Sub New(message As String)
      MyBase.New(message)
    End Sub

    ''' <summary>
    ''' Generates a serializable exception.
    ''' </summary>
    Protected Sub New(info As SerializationInfo, context As StreamingContext)
      MyBase.New(info, context)
    End Sub

End Class

  <Serializable()>
  Public Class ActiveDocumentTypeException
    Inherits ModelingException


    Sub New(message As String)
      MyBase.New(message)
    End Sub

    ''' <summary>
    ''' Generates a serializable exception.
    ''' </summary>
    Protected Sub New(info As SerializationInfo, context As StreamingContext)
      MyBase.New(info, context)
    End Sub

  End Class

End Namespace
