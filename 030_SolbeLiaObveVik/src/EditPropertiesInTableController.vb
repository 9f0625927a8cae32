' Controller for the table-based property editing mode, built on DocumentManagerController. The
' constructor switches the base options to a flat table that includes cut-list items but no
' drawings. InitializeCommands registers the mode switches, Apply and Cancel, and then the
' processor commands. Cancel extends the base behaviour by aborting a running component processor
' and resetting the processor status of every root component.
Imports SolbeLia.Cad
Imports SolbeLia.Interfaces
Imports SolbeLia.ObveVik.Mode
Imports SolbeLia.ObveVik.Resources
Imports SolbeLia.ObveVik.Controllers

Public Class EditPropertiesInTableController
    Inherits DocumentManagerController


    Friend Sub New(container As ResourceContainer, modeId As String)
        ' The base constructor runs first, so the options below replace its defaults.
        MyBase.New(container, modeId)

        ' Initialize some options different from the default implementation
        Me.IncludeDrawings = False
        Me.IncludeCutListItems = True
        Me.FlattenMode = FlatteningMode.TableMode
    End Sub

    Protected Overridable Sub DocumentParameterValueChangedHandler(sender As Object, e As ParameterValueChangedEventArgs)

    End Sub

    Protected Overrides Sub InitializeCommands()
        ' The base commands are added first, and the ones below are appended after them.
        MyBase.InitializeCommands()


        ' Enable ModeChangeCommands

        Dim propertiesCmd As ResourceController.PropertiesModeCommand = New ResourceController.PropertiesModeCommand(Me)
        Dim propertiesInTableCmd As ResourceController.PropertiesInTableModeCommand = New ResourceController.PropertiesInTableModeCommand(Me)
        Dim printCmd As ResourceController.PrintModeCommand = New ResourceController.PrintModeCommand(Me)
        Dim copyCmd As ResourceController.CopyModeCommand = New ResourceController.CopyModeCommand(Me)
        Dim noneCmd As ResourceController.NoneModeCommand = New ResourceController.NoneModeCommand(Me)

        propertiesCmd.CanExecute = True
        ' Switching to the table mode is disabled because EditPropertiesInTableMode creates this
        ' controller for that mode, while the other four mode switches stay available.
        propertiesInTableCmd.CanExecute = False
        printCmd.CanExecute = True
        copyCmd.CanExecute = True
        noneCmd.CanExecute = True

        ModeChangeCommands.Add(propertiesCmd)
        ModeChangeCommands.Add(propertiesInTableCmd)
        ModeChangeCommands.Add(printCmd)
        ModeChangeCommands.Add(copyCmd)
        ModeChangeCommands.Add(noneCmd)

        ' Enable Commands()
        Commands.Add(New ApplyCommand(Me))
        Commands.Add(New CancelCommand(Me))

        ' Initialize the processor commands.
        Me.InitializeProcessorCommands()


    End Sub


    ''' <summary>
    ''' Initialize the instance.
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub Initialize()

        MyBase.Initialize()

    End Sub


#Region " Commands "
    ''' <summary>
    ''' Class used to describe the act of applying changed parameters to the document. 
    ''' </summary>
    ''' <remarks></remarks>
    Private Class ApplyCommand
        Inherits ResourceController.ApplyCommand

        Friend Sub New(controller As ResourceController)
            MyBase.New(controller)
        End Sub

        Protected Overrides Sub DoExecute(parameter As Object)
            MyBase.DoExecute(parameter)

        End Sub
    End Class

    Private Class CancelCommand
        Inherits ResourceController.CancelCommand
        Friend Sub New(controller As ResourceController)
            MyBase.New(controller)
        End Sub
        Protected Overrides Sub DoExecute(parameter As Object)

            ' The base cancel runs before the processor is stopped.
            MyBase.DoExecute(parameter)

            Dim c As EditPropertiesInTableController = Me.Controller

            ' The status is reset whenever a processor has been recorded, even one that has
            ' already finished, so root components drop any status left from that run.
            If c.CurrentlyRunningProcessor IsNot Nothing Then
                If c.CurrentlyRunningProcessor.IsRunning Then

                    ' Try to cancel the processor.
                    c.CurrentlyRunningProcessor.Abort()

                End If


                ' Relies on the RootComponents collection that DocumentManagerMode.CreateResources
                ' adds to the resources.
                Dim rootComponents As ComponentCollection = CType(c.ResourceContainer.Resources("RootComponents"), ComponentCollection)
                For Each item As Cad.Component In rootComponents
                    Cad.ComponentProcessor.SetStatus(item.Data, Cad.ComponentProcessorStatus.None)
                Next
            End If

            c = Nothing

        End Sub
    End Class

#End Region

End Class
