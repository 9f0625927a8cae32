' Wizard page that lets the user pick names from the wizard's PropertiesToAdd and turns each
' checked one into a profile variable with an input box. Activate builds one PropertyPresenter per
' name. Checking or unchecking a presenter calls back into UpdateState, which enables Next only
' while at least one box is checked. When Next is clicked, each checked name goes through
' AddPropertyToProfile, which creates the shared containers the first time and then adds one
' variable and its input box per property.
Imports SolbeLia.ObveVik.Profile
Imports SolbeLia.Interfaces.Cad.ObveVik
Imports SolbeLia.Library

Imports SolbeLia.ObveVik

Namespace SolbeLia.ObveVik

    Public Class SelectPropertiesPagePresenter
        Inherits ProfileWizardPage

        Private _groupHeader As String = "Profile Wizard Properties"
        Private _properties As List(Of PropertyPresenter) = New List(Of PropertyPresenter)()
        ''' <summary>
        ''' These three fields cache the containers made or found on the first AddPropertyToProfile
        ''' call, so every later property goes into the same user interface, variable group and
        ''' group box.
        ''' </summary>
        Private _userInterface As UserInterfaceSection
        Private _variableGroup As UserVariableGroupSection
        Private _groupBox As GroupBoxSection

        Public Sub New(parent As ProfileWizardPresenter, previousPage As WizardPagePresenter)
            MyBase.New(parent, previousPage)
        End Sub

        Public Property GroupHeader() As String
            Get
                Return _groupHeader
            End Get
            Set(value As String)
                _groupHeader = value
            End Set
        End Property

        Public ReadOnly Property Properties() As List(Of PropertyPresenter)
            Get
                Return _properties
            End Get
        End Property

        Private Function CanProceed() As Boolean
            Dim result As Boolean

            ' Starts False and ORs in each flag, so an empty list or no checked boxes gives False
            ' and one checked box gives True.
            For Each property_presenter As PropertyPresenter In Properties
                result = result Or property_presenter.IsChecked
            Next

            Return result
        End Function

        Public Overrides Sub UpdateState()
            MyBase.UpdateState()

            If CanProceed() Then
                Parent.ShowNextPageCommand.CanExecute = True
            Else
                Parent.ShowNextPageCommand.CanExecute = False
            End If
        End Sub

        Public Overrides Function OnNextPageClicked() As Boolean

            For Each property_presenter As PropertyPresenter In Properties
                If property_presenter.IsChecked Then
                    AddPropertyToProfile(property_presenter.PropertyName)
                End If
            Next

            ' Always returns True, so the wizard always moves on after the checked properties have
            ' been added.
            Return True
        End Function

        Public Overrides Sub Activate()
            MyBase.Activate()

            ' Adds one presenter per name without clearing the list first.
            For Each property_name As String In CType(Parent, ProfileWizardPresenter).PropertiesToAdd
                _properties.Add(New PropertyPresenter(property_name, Me))
            Next

            Parent.CancelCommand.CanExecute = True

            ' Sets Next to match the initial check state, which is all unchecked, so Next starts
            ' disabled.
            UpdateState()
        End Sub

        Private Sub AddPropertyToProfile(propertyName As String)
            Dim _profile = CType(Parent, ProfileWizardPresenter).Profile

            If _userInterface Is Nothing Then
                ' An existing user interface section is reused if there is one; a named one is
                ' created only when none exists.
                _userInterface = _profile.Root.Modes.Properties.UserInterface
                If _userInterface Is Nothing Then
                    _userInterface = _profile.Root.Modes.Properties.UserInterfaces.AddChild(Of UserInterfaceSection)(Nothing, Nothing, Nothing)
                    _userInterface.Name = "Created by profile wizard"
                End If
            End If

            If _variableGroup Is Nothing Then
                _variableGroup = _profile.Root.Variables.AddChild(Of UserVariableGroupSection)(Nothing, Nothing, Nothing)
                _variableGroup.Name = "Variables created by profile wizard"
            End If

            Dim _variable = _variableGroup.AddChild(Of VariableSection)(Nothing, Nothing, Nothing)
            _variableGroup.AddChild(_variable, Nothing)

            ' This target links the new variable to the custom property named by the user's
            ' choice.
            Dim _custom_variable_target = _variable.AddChild(Of CustomPropertyVariableTargetSection)(Nothing, Nothing, Nothing)

            _custom_variable_target.PropertyName = propertyName

            If _groupBox Is Nothing Then
                _groupBox = _userInterface.AddChild(Of GroupBoxSection)(Nothing, Nothing, Nothing)
                _userInterface.AddChild(_groupBox, Nothing)
            End If

            Dim _variable_input_box = _groupBox.AddChild(Of VariableInputSection)(Nothing, Nothing, Nothing)

            ' Binds the input box to the variable just made, so every checked property gets its
            ' own input box in the one shared group box.
            _variable_input_box.Variable = _variable

            _groupBox.AddChild(_variable_input_box, Nothing)
        End Sub

        ''' <summary>
        ''' One checkbox row per property name; it holds a reference back to its page so that
        ''' changes to the check state reach the page.
        ''' </summary>
        Public Class PropertyPresenter

            Private ReadOnly _parent As SelectPropertiesPagePresenter
            Private _name As String
            Private _isChecked As Boolean

            Friend Sub New(name As String, parent As SelectPropertiesPagePresenter)
                _name = name
                _parent = parent
            End Sub

            Public Property PropertyName() As String
                Get
                    Return _name
                End Get
                Set(value As String)
                    _name = value
                End Set
            End Property

            Public Property IsChecked() As Boolean
                Get
                    Return _isChecked
                End Get
                Set(value As Boolean)
                    _isChecked = value
                    ' Every change to the check state re-runs the page's UpdateState, which keeps
                    ' the Next command in step with the checkboxes.
                    _parent.UpdateState()
                End Set
            End Property

        End Class


    End Class

End Namespace
