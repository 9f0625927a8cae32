' Presents an expression variable as one editor per variable that the expression's current value
' refers to, and manages the selector editors among them as a group. A change to the proxy's Value
' runs DoUpdate, which parses the value with the profile's expression service and reuses or
' creates an editor container for each referenced variable. It then clears the values of editors
' no longer referenced and rebuilds Children. Selector editors are numbered and registered under
' the expression variable's id, and this class then acts as their group manager. Activating one
' selector deactivates the others and disables the selection manager, while deactivating passes
' activation to the next index or re-enables it.
Imports SolbeLia.ObveVik.Library
Imports System.Threading
Imports System.Diagnostics

Namespace SolbeLia.ObveVik

    Partial Public Class ExpressionGroupPresenter
        Inherits ProfileElementPresenter(Of ExpressionGroupSection)
        Implements ISelectorGroupManager


        Private _currentExpression As String
        Private WithEvents _variableProxy As VariableProxy
        Private _variableDefinition As VariableSection
        ''' <summary>
        ''' Editor containers by variable id; entries persist across DoUpdate calls so editors are
        ''' reused, and are disposed only in Dispose.
        ''' </summary>
        Private _presenters As Dictionary(Of String, EditorContainerPresenter) = New Dictionary(Of String, EditorContainerPresenter)
        ''' <summary>
        ''' Selectors by group id, filled by Register and emptied by Flush.
        ''' </summary>
        Private _groups As Dictionary(Of String, List(Of SelectorPresenter)) = New Dictionary(Of String, List(Of SelectorPresenter))
        ''' <summary>
        ''' Set while OnActivated or OnDeactivated runs, so any nested call to either handler
        ''' returns at once instead of recursing.
        ''' </summary>
        Private _lockActivated As Boolean = False

        Public Sub New(parent As UserInterFaceElementPresenter, section As ExpressionGroupSection)
            MyBase.New(parent, section)
            Me._variableDefinition = section.Variable
            ' WithEvents on this proxy makes its PropertyChanged drive DoUpdate.
            Me._variableProxy = Me.DocumentManagerModePresenter.Mode.SelectedItem.Variable(Me._variableDefinition.Id)
        End Sub

        Private Function CreateVariableInputSectionFor(section As VariableSection) As VariableInputSection
            'There might be two expression profiles in a profile with the same expression variable.

            Dim caches = MyBase.Definition.FindChildren(Of VariableInputSection)().Select(Function(c) c)
            Trace.WriteLine(String.Format("CreateVariableInputSectionFor (child count={0}):", caches.Count))
            Trace.WriteLine(String.Format("{0}:{1}", section.Id, section.Name))

            ' Matching is by variable id, so a second request for the same variable returns the
            ' existing input section instead of adding a duplicate child.
            Dim result = caches.Where(Function(c) c.Variable.Id = section.Id).FirstOrDefault
            If result Is Nothing Then
                Trace.WriteLine("Input section was NOT already created.")
                result = MyBase.Definition.AddChild(Of VariableInputSection)()
                result.Variable = section
            Else
                Trace.WriteLine("Input section was already created.")
            End If

            Return result

        End Function
        Public ReadOnly Property VariableProxy() As VariableProxy

            Get
                Return Me._variableProxy
            End Get

        End Property

        Public ReadOnly Property VariableSection() As VariableSection

            Get
                Return Me._variableDefinition
            End Get

        End Property


        Public Overrides Sub NotifySelectionCacheItemChanged(cacheItem As CacheItem)
            MyBase.NotifySelectionCacheItemChanged(cacheItem)
            Trace.WriteLine(cacheItem.Id)
        End Sub

        ''' <summary>
        ''' Only selector editors are registered; other editor kinds are ignored.
        ''' </summary>
        Private Sub TryRegister(ByVal ec As EditorContainerPresenter)
            If TypeOf ec.EditorPresenter Is SelectorPresenter Then
                Dim sp As SelectorPresenter = CType(ec.EditorPresenter, SelectorPresenter)
                Me.Register(sp)
            End If

        End Sub

        ''' <summary>
        ''' Unlike the container version, a cancellation after the loop leaves IsVisible unchanged
        ''' and skips re-enabling the selection manager.
        ''' </summary>
        Public Overrides Sub UpdateVisibility(ByVal token As CancellationToken)

            Dim visible As Boolean = False

            For Each uip As UserInterfaceElementPresenter In Me.Children

                If token.IsCancellationRequested Then Exit For
                uip.UpdateVisibility(token)
                visible = visible Or uip.IsVisible

            Next

            If token.IsCancellationRequested Then Exit Sub

            Me.IsVisible = visible
            ' Each completed visibility pass turns the selection manager back on.
            Me.EnableSm()

        End Sub

        ''' <summary>
        ''' The chain of checks makes this a no-op when there is no mode or no selection manager.
        ''' </summary>
        Private Sub EnableSm()
            If Me.DocumentManagerModePresenter IsNot Nothing AndAlso
                Me.DocumentManagerModePresenter.Mode IsNot Nothing AndAlso
            Me.DocumentManagerModePresenter.Mode.SelectionManager IsNot Nothing Then
                Me.DocumentManagerModePresenter.Mode.SelectionManager.IsEnabled = True
            End If
        End Sub

        Private Sub DisableSm()
            If Me.DocumentManagerModePresenter IsNot Nothing AndAlso
                Me.DocumentManagerModePresenter.Mode IsNot Nothing AndAlso
            Me.DocumentManagerModePresenter.Mode.SelectionManager IsNot Nothing Then
                Me.DocumentManagerModePresenter.Mode.SelectionManager.IsEnabled = False
            End If
        End Sub

        Public Overrides Sub Update(ByVal token As CancellationToken)
            MyBase.Update(token)
        End Sub

        Private Sub DoUpdate()

            Dim currentExpression As String = Me.VariableProxy.Value
            ' Flushing first strips every selector of its group, index and manager, so the
            ' numbering below starts again from zero.
            Me.Flush()
            Trace.WriteLine(String.Format("Current children (count={0}):", Me.Children.Count))

            Dim expressionEditors As Dictionary(Of String, EditorContainerPresenter) = New Dictionary(Of String, EditorContainerPresenter)

            ' The editors shown before this update are recorded by variable id before Children is
            ' cleared, so dropped ones can be found later.
            For Each child As UserInterFaceElementPresenter In Me.Children

                If TypeOf child Is EditorContainerPresenter Then

                    Dim key As String = CType(child, EditorContainerPresenter).EditorPresenter.VariableSection.Id
                    expressionEditors.Add(key, CType(child, EditorContainerPresenter))

                End If

            Next

            Me._currentExpression = currentExpression
            Me.Children.Clear()

            Dim servive As Library.IExpressionService = MyBase.Definition.RootSection.CreateProfileExpressionService()
            Dim newExpression As Library.Expression = servive.ConvertToExpression(currentExpression)
            Dim groupIndex As Integer
            ' Every selector of this expression shares one group named after the expression
            ' variable's id.
            Dim groupId As String = Me.VariableProxy.Definition.Id
            Dim master As SelectorPresenter = Nothing

            Trace.WriteLine("Parsing expression variables:")

            Dim expressionParts As New Dictionary(Of String, EditorContainerPresenter)

            For Each part As Library.ExpressionPart In newExpression

                If TypeOf part Is VariableSectionPart Then

                    Dim variablePart As VariableSectionPart = CType(part, VariableSectionPart)

                    If TypeOf variablePart.Section Is VariableSection Then

                        Dim variable As VariableSection = CType(variablePart.Section, VariableSection)
                        Dim key As String = variable.Id
                        Trace.WriteLine(String.Format("{0}: {1}", variable.Id, variable.Name))
                        Dim container As EditorContainerPresenter = Nothing

                        ' Cached containers are reused. A Nothing result is cached too, so that
                        ' variable is not tried again on later updates.
                        If Me._presenters.ContainsKey(key) Then

                            Trace.WriteLine("Is already in presenters")
                            container = Me._presenters(key)

                        Else

                            Trace.WriteLine("Is NOT already in presenters")

                            ' Variable Input Section.
                            Dim section As VariableInputSection = Me.CreateVariableInputSectionFor(variable)

                            ' Variable Editor.
                            container = Me.CreateEditorContainer(section)
                            Me._presenters.Add(variable.Id, container)

                        End If

                        If container IsNot Nothing Then
                            ' Indexer assignment keeps one editor per variable: an expression that
                            ' mentions A twice still yields a single entry for A.
                            expressionParts(container.EditorPresenter.VariableSection.Id) = container
                        End If

                    End If

                End If

            Next

            Dim redundantEditors As New Dictionary(Of String, EditorContainerPresenter)

            For Each ckey As String In expressionEditors.Keys

                ' Editors that were shown but are not referenced by the new expression are
                ' collected here.
                If Not expressionParts.ContainsKey(ckey) Then

                    redundantEditors.Add(ckey, expressionEditors(ckey))

                End If
            Next

            For Each ckey As String In redundantEditors.Keys

                ' Dropped editors have their variable cleared to an empty string. They are not
                ' re-added to Children, but they stay cached in _presenters.
                redundantEditors(ckey).EditorPresenter.VariableProxy.Value = String.Empty

            Next

            For Each container As EditorContainerPresenter In expressionParts.Values

                If TypeOf container.EditorPresenter Is SelectorPresenter Then

                    Dim editor As SelectorPresenter = CType(container.EditorPresenter, SelectorPresenter)

                    If master Is Nothing Then
                        master = editor
                    End If

                    ' Group and index are set before Register, because Register files the selector
                    ' under sp.Group. groupIndex starts at 0 and is incremented first, so three
                    ' selectors get indices 1, 2 and 3.
                    editor.Group = groupId
                    groupIndex += 1
                    editor.GroupIndex = groupIndex

                    Me.Register(editor)

                End If

                ' Each editor's value is refreshed before the editor is re-added as a child.
                container.EditorPresenter.RequestUpdateValue(CancellationToken.None)
                Me.AddChild(container)

            Next

        End Sub

        Protected Sub OnVariableProxyValueChanged()

            Me.DoUpdate()

        End Sub

        Private Sub _variableProxy_PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs) Handles _variableProxy.PropertyChanged

            ' Only a change to Value rebuilds the editors; other property changes are ignored.
            Select Case e.PropertyName

                Case "Value"
                    Me.OnVariableProxyValueChanged()

            End Select

        End Sub

        ''' <summary>
        ''' Every cached container is disposed, including those not currently shown as children.
        ''' </summary>
        Protected Overrides Sub Dispose(disposing As Boolean)
            MyBase.Dispose(disposing)

            For Each p As EditorContainerPresenter In Me._presenters.Values
                p.Dispose()
            Next

            Me._presenters.Clear()
            Me._presenters = Nothing
            Me._variableProxy = Nothing

        End Sub

        ''' <summary>
        ''' Resets group, index and manager on every registered selector. If the dictionary was
        ''' Nothing, it is recreated instead, so Register can be used afterwards.
        ''' </summary>
        Public Sub Flush() Implements ISelectorGroupManager.Flush

            If Me._groups IsNot Nothing Then

                For Each groupid As String In Me._groups.Keys

                    For Each sp As SelectorPresenter In Me._groups(groupid)

                        sp.Group = String.Empty
                        sp.GroupIndex = 0
                        sp.GroupManager = Nothing

                    Next

                Next

                Me._groups.Clear()
            Else

                Me._groups = New Dictionary(Of String, List(Of SelectorPresenter))

            End If

        End Sub

        Public Sub OnBecameInvisible(sp As SelectorPresenter) Implements ISelectorGroupManager.OnBecameInvisible

            ' The code below runs only when sp reports itself visible.
            If Not sp.IsVisible Then Exit Sub

            Dim groupId As String = sp.Group
            If Me._groups.ContainsKey(groupId) Then

                Dim groupEditors As List(Of SelectorPresenter) = Me._groups(groupId)
                ' Only the lowest-index member of the group is activated. With indices 1, 2 and 3,
                ' a call for selector 1 activates it, and a call for 2 or 3 does nothing.
                Dim selector As SelectorPresenter = (From p In groupEditors Select p Order By p.GroupIndex).FirstOrDefault
                If selector IsNot Nothing AndAlso selector Is sp Then

                    selector.IsActive = True


                End If

            End If

        End Sub

        Public Sub OnBecameVisible(sp As SelectorPresenter) Implements ISelectorGroupManager.OnBecameVisible
            sp.IsActive = False
        End Sub

        ''' <summary>
        ''' The group list is created on the first use of a group id. There is no duplicate check,
        ''' so registering the same selector twice lists it twice.
        ''' </summary>
        Public Sub Register(sp As SelectorPresenter) Implements ISelectorGroupManager.Register

            Dim groupId As String = sp.Group

            If Not Me._groups.ContainsKey(groupId) Then
                Me._groups.Add(groupId, New List(Of SelectorPresenter))
            End If

            sp.GroupManager = Me
            Me._groups(groupId).Add(sp)

        End Sub

        Public Sub Unregister(sp As SelectorPresenter) Implements ISelectorGroupManager.Unregister

            Dim groupId As String = sp.Group

            ' A selector that is not listed is left untouched. An emptied group keeps its empty
            ' list.
            If Me._groups.ContainsKey(groupId) Then

                If Me._groups(groupId).Contains(sp) Then

                    sp.GroupManager = Nothing
                    Me._groups(groupId).Remove(sp)

                End If

            End If

        End Sub

        Public Sub OnDeactivated(sp As SelectorPresenter) Implements ISelectorGroupManager.OnDeactivated

            ' Exit Sub inside the Try below still runs Finally, so the lock is always released.
            If Me._lockActivated Then Exit Sub
            Me._lockActivated = True

            Try

                Dim groupId As String = sp.Group
                If Not Me._groups.ContainsKey(groupId) Then Exit Sub

                Dim spIndex As Integer = sp.GroupIndex
                Dim groupEditors As List(Of SelectorPresenter) = Me._groups(groupId)
                ' Activation passes to the next higher index. In group 1, 2, 3, deactivating 2
                ' activates 3, while deactivating 3 finds none and re-enables the selection
                ' manager.
                Dim newActive As SelectorPresenter = (From p In groupEditors Select p Where p.GroupIndex > spIndex Order By p.GroupIndex).FirstOrDefault
                If newActive IsNot Nothing Then
                    newActive.IsActive = True

                Else

                    Me.EnableSm()

                End If

            Finally

                Me._lockActivated = False

            End Try

        End Sub

        Public Sub OnActivated(sp As SelectorPresenter) Implements ISelectorGroupManager.OnActivated

            If Me._lockActivated Then Exit Sub
            Me._lockActivated = True
            ' The selection manager is disabled before the group check, so it stays off even when
            ' sp's group is not registered.
            Me.DisableSm()

            Try

                Dim groupId As String = sp.Group
                If Not Me._groups.ContainsKey(groupId) Then Exit Sub

                ' Every other active selector in the group is deactivated; the lock keeps their
                ' OnDeactivated calls from passing activation on.
                For Each s As SelectorPresenter In Me._groups(groupId)
                    If s IsNot sp Then

                        If s.IsActive Then

                            s.IsActive = False

                        End If

                    End If

                Next

            Finally

                Me._lockActivated = False


            End Try

        End Sub

    End Class

End Namespace
