' Deletes whatever in the active document is suppressed in every configuration: components for an
' assembly, features for a part. Execute gathers the candidates through the two private helpers
' and selects them with append selection. It then removes them with a single delete call. The
' component helper merges per-configuration results from SuppressionManager by component name.
' Other document types are left alone apart from the final ClearSelection2.
Imports System.Threading
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports SolidWorksAlias = SolidWorks.Interop.sldworks

Namespace SolbeLia.SolidWorks.CadSession
  Public Class PurgeCommandImplementation
    Inherits ModelingCommandImplementation(Of Interfaces.Cad.PurgeCommand)

    Friend Sub New(info As Interfaces.Cad.PurgeCommand, context As DocumentContext)
      MyBase.New(info, context)
    End Sub

    Public Overrides Sub Execute(token As CancellationToken)
      Dim m = GetActiveModel()
      If m Is Nothing Then Throw New NoActiveDocumentException()
      ' ModelDoc2.GetType returns the SolidWorks document type as an integer, which is compared
      ' with the swDocumentTypes_e values.
      Dim type = m.GetType()
      Select Case type
        Case CInt(swDocumentTypes_e.swDocASSEMBLY)
          Dim removeableComponents = GetSuppressedComponentsInAllConfigurations(m, token)
          If token.IsCancellationRequested Then Return

          'Select them by name...
          Dim componentNames = (From suppressedComponent In removeableComponents _
            Select suppressedComponent.SelectByIdString).Distinct()

          Dim selectionCount As Integer = 0
          m.ClearSelection2(True)
          For Each compName In componentNames
            'This command is undoable.
            If token.IsCancellationRequested Then Return
            ' Append is True, so each call adds to the selection; only successful calls are
            ' counted, and nothing is deleted when none succeed.
            If m.Extension.SelectByID2(compName, "COMPONENT", 0, 0, 0, True, 1, Nothing, 0) Then
              selectionCount += 1
            End If
          Next
          'Remove them as a single transaction.
          If selectionCount > 0 Then
            If Not (CType(m, AssemblyDoc)).DeleteSelections(0) Then 'No new transaction, no boundary condition.
              Throw New DeletingSelectedComponentsFailedException("Failed to delete component selections.")
            End If
          End If
        Case CInt(swDocumentTypes_e.swDocPART)
          Dim suppressedFeatures = GetSuppressedFeatures(m, token)
          If token.IsCancellationRequested Then Return
          'Select them by name...
          m.ClearSelection2(True)
          Dim selectionCount As Integer = 0
          For Each suppressedFeature In suppressedFeatures
            ' Select2 also appends, and cancelling here likewise leaves the partial selection in
            ' place.
            If token.IsCancellationRequested Then Return
            'This command is undoable.
            If suppressedFeature.Select2(True, 1) Then selectionCount += 1
          Next
          'Remove them as a single transaction.
          If selectionCount > 0 Then
            If Not m.DeleteSelection(False) Then 'No new transaction, no boundary condition.
              Throw New DeletingSelectedFeaturesFailedException("Failed to delete feature selections.")
            End If
          End If
      End Select
      m.ClearSelection2(True)
    End Sub


    ''' <summary>
    ''' Build a list of suppressed features that are suppressed in all known configurations.
    ''' </summary>
    Private Function GetSuppressedFeatures(m As ModelDoc2, token As CancellationToken) As IEnumerable(Of SolidWorksAlias.Feature)
      ' Walks the feature tree from FirstFeature through GetNextFeature until it returns Nothing;
      ' cancellation returns the features found so far.
      Dim f As SolidWorksAlias.Feature = TryCast(m.FirstFeature(), SolidWorksAlias.Feature)
      Dim features = New List(Of SolidWorksAlias.Feature)
      While f IsNot Nothing
        If token.IsCancellationRequested Then
          Return features.ToArray
        End If
        ' With swAllConfiguration, IsSuppressed2 returns one flag per configuration, and the loop
        ' ANDs them: {True, True} keeps the feature, {True, False} drops it, and an empty array
        ' leaves it out.
        Dim states = CType(f.IsSuppressed2(CInt(swInConfigurationOpts_e.swAllConfiguration), Nothing), Boolean())
        Dim suppressedEverywhere As Boolean = False
        For index As Integer = 0 To states.Count - 1
          If index = 0 Then
            suppressedEverywhere = states(index)
          Else
            suppressedEverywhere = suppressedEverywhere And states(index)
          End If
        Next
        If suppressedEverywhere Then
          features.Add(f)
        End If
        f = TryCast(f.GetNextFeature(), SolidWorksAlias.Feature)
      End While
      Return features.ToArray
    End Function


    ''' <summary>
    ''' Build a list of suppressed components that are suppressed in all known configurations.
    ''' </summary>
    Private Function GetSuppressedComponentsInAllConfigurations(m As ModelDoc2, token As CancellationToken) As IEnumerable(Of ComponentSuppression)
      Dim manager = New SuppressionManager(m)
      Dim infos = manager.ReadSuppressions(True, token)

      ' Results are merged by Key, the component's Name2; the first configuration that lists a
      ' component supplies its Component and selection string.
      Dim components = New Dictionary(Of String, ComponentSuppression)
      For Each configinfos In infos
        If token.IsCancellationRequested Then
          Exit For
        End If
        For Each info In configinfos.Infos
          If Not components.ContainsKey(info.Key) Then
            Dim c = New ComponentSuppression()
            c.Component = info.Component
            c.SelectByIdString = info.Component.GetSelectByIDString
            c.IsSuppressed = info.IsSuppressed
            c.Key = info.Key
            components.Add(c.Key, c)
          Else
            Dim c = components.Item(info.Key)
            ' A component suppressed in both Default and Alt stays True, but one suppressed only
            ' in Default becomes False. A component absent from a configuration's list keeps the
            ' value from the configurations that do list it.
            c.IsSuppressed = c.IsSuppressed And info.IsSuppressed
            components.Item(info.Key) = c
          End If
        Next
      Next

      ' The query is deferred, so the filter runs when Execute enumerates the result.
      Return (From X In components Where X.Value.IsSuppressed Select X.Value)
    End Function


    ''' <summary>
    ''' Holds the merged suppression state of one component; because it is a class, the update above
    ''' changes the same instance that is stored in the dictionary.
    ''' </summary>
    Friend Class ComponentSuppression
      Friend property Key As String
      Friend property SelectByIdString As String
      friend property Component As Component2
      Friend Property IsSuppressed As Boolean
    End Class

    Friend Class FeatureSuppression
      Friend property Key As String
      Friend property SelectByIdString As String
      friend property Feature As SolidWorksAlias.Feature
      Friend Property IsSuppressed As Boolean
    End Class


  End Class


End Namespace
