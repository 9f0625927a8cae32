' Builds the subroutine argument delegates used at design time by overriding the two factory hooks
' of the base helper from the aliased Activities namespace. Each override makes a new
' CallSubroutineDelegate and declares one delegate argument named "Arguments" that carries a
' string-keyed dictionary. The delegate's handler comes from an in-arguments or out-arguments
' factory that is given the designer. The constructor only forwards its arguments to the base.
Imports Composition = SolbeLia.ObveVik.Activities


Namespace Global.SolbeLia.ObveVik

    Public Class ActivityDesignerHelper
        Inherits Composition.ActivityDesignerHelper
        Public Sub New(serviceContainer As Interfaces.Application.IServiceContainer, section As ActivitySection)
            MyBase.New(serviceContainer, section)
        End Sub

        Public Overrides Function CreateSubroutineInArguments(designer As System.Activities.Presentation.ActivityDesigner) As System.Activities.ActivityDelegate
            Dim delegateInstance As New Composition.CallSubroutineDelegate()
            Dim argumentsFactory As New Composition.SubroutineInArgumentsFactory()
            ' The delegate argument is typed as a dictionary from names to objects, so the handler
            ' works against one bag of named values rather than separate typed arguments.
            delegateInstance.Arguments = New System.Activities.DelegateInArgument(Of Dictionary(Of String, Object))("Arguments")
            ' The handler is built from the designer that was passed in, so each call gives a
            ' delegate shaped for that designer.
            delegateInstance.Handler = argumentsFactory.Create(designer)
            Return delegateInstance
        End Function

        Public Overrides Function CreateSubroutineOutArguments(designer As System.Activities.Presentation.ActivityDesigner) As System.Activities.ActivityDelegate
            Dim delegateInstance As New Composition.CallSubroutineDelegate()
            Dim argumentsFactory As New Composition.SubroutineOutArgumentsFactory()
            ' This differs from CreateSubroutineInArguments only in the factory type. A fresh
            ' delegate and factory are made on every call, so no instance is shared between
            ' designers.
            delegateInstance.Arguments = New System.Activities.DelegateInArgument(Of Dictionary(Of String, Object))("Arguments")
            delegateInstance.Handler = argumentsFactory.Create(designer)
            Return delegateInstance
        End Function
    End Class

End Namespace
