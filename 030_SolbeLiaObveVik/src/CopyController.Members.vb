Imports System.Xml.Linq
Imports SolbeLia.Cad
Imports SolbeLia.ObveVik.Controllers

Partial Public Class CopyController

    Partial Public Class ScriptActionForAllCheckedComponentsCommand

        ''' <summary>
        ''' The script of the definition runs once for each checked component, through a
        ''' ScriptResultForAllCheckedComponentsProcessor made with the controller's invoker.
        ''' </summary>
        Friend Sub New(ByVal controller As ResourceController, ByVal scriptActionDefinitionElement As XElement)
            MyBase.New(controller, scriptActionDefinitionElement.@Name, scriptActionDefinitionElement.@Name, Nothing)
            _scriptActionDefinitionElement = scriptActionDefinitionElement
            _invoker = controller.CreateScriptInvoker(scriptActionDefinitionElement)
            _processor = New ScriptResultForAllCheckedComponentsProcessor With {.ScriptInvoker = _invoker}
        End Sub

    End Class

End Class
