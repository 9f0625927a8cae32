' Holds an activity in its Subroutine property. Executing it only runs the base behaviour, so the
' held activity is not scheduled by this class.
Imports System.Activities
Imports System.Activities.Statements
Imports Microsoft.VisualBasic.Activities


Namespace SolbeLia.ObveVik

  Public Class DefineSubroutine
    Inherits ActivityBase

    Private _Subroutine As Activity
    Private _internalSequence As New Sequence

    Public Property Subroutine As Activity
      Get
        Return _Subroutine
      End Get

      Set(ByVal value As Activity)
        _Subroutine = value
      End Set
    End Property

    Protected Overrides Sub Execute(context As System.Activities.NativeActivityContext)
      MyBase.Execute(context)


    End Sub

  End Class

End Namespace
