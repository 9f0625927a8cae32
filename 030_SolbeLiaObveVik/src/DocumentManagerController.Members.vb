Imports System.Xml.Linq

Partial Public Class DocumentManagerController

    Partial Public Class ExecuteScriptActionCommand

        ''' <summary>
        ''' The command is named after the script action definition it runs.
        ''' </summary>
        Friend Sub New(ByVal controller As Controllers.ResourceController, ByVal scriptActionDefinitionElement As XElement)
            MyBase.New(controller, scriptActionDefinitionElement.@Name, scriptActionDefinitionElement.@Name, Nothing)
            _scriptActionDefinitionElement = scriptActionDefinitionElement
        End Sub

    End Class

End Class
