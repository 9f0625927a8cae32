' Turns an unhandled exception into a translated message and passes it, with the innermost
' exception, to RequestUserInterface handlers.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library.Application
Imports SolbeLia.Library.Common
Imports SolbeLia.Interfaces.Cad.DataTypes

Public Class LocalizedExceptionHandler
       Inherits Wpf.UnhandledExceptionHandler

       Public Event RequestUserInterface As RequestUserInterfaceEventHandler

       Protected Overrides Function HandleException(ex As Exception) As Boolean
              Dim EX2 As Exception = ex

              ' Walks down to the deepest inner exception, so that the key and message come from
              ' the root cause.
              While (EX2.InnerException IsNot Nothing)
                     EX2 = EX2.InnerException
              End While
              Dim msg As String
              Dim HelpGroup As String
              Dim TransSvc As ITranslationProvider = Microsoft.Practices.EnterpriseLibrary.Common.Configuration.EnterpriseLibraryContainer.Current.GetInstance(Of ITranslationProvider)()
              ' A wrapped IOException gives the key "Exceptions.System.IO.IOException".
              HelpGroup = String.Format("Exceptions.{0}", EX2.GetType.FullName)
              msg = TransSvc.Translate(HelpGroup, EX2.Message)
              OnRequestUserInterface(New RequestUserInterfaceEventArgs(EX2, msg))
              ' Returns True whether or not any handler is attached to the event.
              Return True
       End Function
       Protected Sub OnRequestUserInterface(e As RequestUserInterfaceEventArgs)
              RaiseEvent RequestUserInterface(Me, e)
       End Sub

End Class
