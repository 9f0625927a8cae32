' Mode section for an element from the old profile schema. After the base constructor has read the
' element, the user is shown an exclamation message asking them to close and reopen the profile,
' and the section is then renamed.
Imports System.Xml.Linq
Imports Expressions
Imports SolbeLia.Library.Xml
Imports SolbeLia.Library.Common
Imports SolbeLia.Interfaces.Application
Namespace SolbeLia.ObveVik
    Partial Class ModeSection

        Friend Class LegacyModeSection
            Inherits ModeSection

            Public Sub New(
                                                       section As XElement,
                                                       msg As Interfaces.Application.IUserMessage)
                ' The base constructor runs before the Nothing check below, so it receives the
                ' element first.
                MyBase.new(section)
                Dim op As Interfaces.Application.IUserMessage.OptionButtons
                ' The Catch is empty, so an exception from the check or from msg is dropped and
                ' Rename still runs.
                Try
                    If section Is Nothing Then
                        Throw New NullReferenceException("section")
                    End If
                    ' The element's text picks the wording: "Timber" or "Item" gets the
                    ' item-and-timber message, and any other text gets the general legacy one.
                    If section.Value = "Timber" OrElse section.Value = "Item" Then
                        Dim msgZ As String = "Legacy item and timber definitions are obsolete and will be convert to mode definitions. Please close profile and open again.
                        
                        The definitions must be converted to make use of new features." & vbCrLf & vbCrLf & "Contact SolbeLia with questions."
                        Dim cap As String = "Legacy item and timber definitions are obsolete"
                        ' Image and button values are looked up by name through msg.
                        Dim img As Interfaces.Application.IUserMessage.Images = msg.getImageType("Exclamation")
                        op = msg.getOptionButtonType("OkOnly")
                        msg.Show(msgZ, cap, img, op)
                    Else
                        Dim msgZ As String = "Legacy profile file must be converted to make use of new features. Please close profile and open again.
                        
                        Contact SolbeLia with questions."
                        Dim cap As String = "Legacy profile"
                        Dim img As Interfaces.Application.IUserMessage.Images = msg.getImageType("Exclamation")
                        op = msg.getOptionButtonType("OkOnly")
                        msg.Show(msgZ, cap, img, op)
                    End If

                Catch ex As Exception

                End Try
                Rename("General Variables and Settings", False)
            End Sub

        End Class

    End Class
End Namespace
