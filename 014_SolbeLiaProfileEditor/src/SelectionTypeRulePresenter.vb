' Presents a classification rule that matches documents by selection type. Its boolean properties
' read and write straight through to the wrapped SelectionTypeRule, and each real change is
' reported to the classification editor. UpdateHeader turns the enabled types into a translated
' sentence that becomes the rule's header, and the constructor builds it once on creation.
Imports System.Text
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application

Public Class SelectionTypeRulePresenter : Inherits RulePresenter(Of SelectionTypeRule)

    ''' <summary>
    ''' The translation key passed to the base identifies this rule type; the header is built here
    ''' because the rule may already have types set.
    ''' </summary>
    Friend Sub New(ByVal parent As ClassificationEditorPresenter, ByVal rule As SelectionTypeRule)
        MyBase.New(parent, "Modes.ProfileEditorMode.ProfileSections.ClassificationSection.Rules.TypeRule", rule)

        UpdateHeader()
    End Sub

#Region " Public Properties "

    ''' <summary>
    ''' Every setter writes only when the value differs, so assigning the current value neither
    ''' calls UserMadeChanges nor raises a notification.
    ''' </summary>
    Public Property IgnoreSelectionType() As Boolean
        Get
            Return Me.Rule.IgnoreSelectionType
        End Get
        Set(ByVal value As Boolean)
            If Me.Rule.IgnoreSelectionType <> value Then
                Me.Rule.IgnoreSelectionType = value
                Me.ClassificationEditor.UserMadeChanges()

                ' Of the five properties, only this one raises PropertyChanged itself; the others
                ' only report the change to the classification editor.
                MyBase.OnPropertyChanged(New System.ComponentModel.PropertyChangedEventArgs("IgnoreSelectionType"))
            End If
        End Set
    End Property
    Public Property Parts() As Boolean
        Get
            Return Me.Rule.Parts
        End Get
        Set(ByVal value As Boolean)
            If Me.Rule.Parts <> value Then
                Me.Rule.Parts = value
                Me.ClassificationEditor.UserMadeChanges()
            End If
        End Set
    End Property
    Public Property Assemblies() As Boolean
        Get
            Return Me.Rule.Assemblies
        End Get
        Set(ByVal value As Boolean)
            If Me.Rule.Assemblies <> value Then
                Me.Rule.Assemblies = value
                Me.ClassificationEditor.UserMadeChanges()
            End If
        End Set
    End Property
    Public Property CutListItems() As Boolean
        Get
            Return Me.Rule.CutListItems
        End Get
        Set(ByVal value As Boolean)
            If Me.Rule.CutListItems <> value Then
                Me.Rule.CutListItems = value
                Me.ClassificationEditor.UserMadeChanges()
            End If
        End Set
    End Property
    Public Property Drawings() As Boolean
        Get
            Return Me.Rule.Drawings
        End Get
        Set(ByVal value As Boolean)
            If Me.Rule.Drawings <> value Then
                Me.Rule.Drawings = value
                Me.ClassificationEditor.UserMadeChanges()
            End If
        End Set
    End Property

#End Region

#Region " Public Methods "

    Protected Overrides Sub UpdateHeader()
        Dim translator As ITranslationProvider = ServiceContainer.GetService(Of ITranslationProvider)()

        Dim msg As New StringBuilder()
        msg.Append(translator.Translate("Modes.ProfileEditorMode.ProfileSections.TypeRuleSection.DocumentTypeIs"))

        ' wasOneAlready puts the translated Or separator only between enabled types, never before
        ' the first one.
        Dim wasOneAlready As Boolean = False
        ' Types are appended in the fixed order Part, Assembly, Drawing, CutListItem, not in
        ' property order. With Parts and Drawings set the header is the texts for DocumentTypeIs,
        ' Part, Or, Drawing; with none set it is the DocumentTypeIs text alone.
        If Me.Rule.Parts Then
            msg.Append(translator.Translate("Modes.ProfileEditorMode.ProfileSections.TypeRuleSection.Part"))
            wasOneAlready = True
        End If

        If Me.Rule.Assemblies Then
            If wasOneAlready Then
                msg.Append(translator.Translate("Modes.ProfileEditorMode.ProfileSections.TypeRuleSection.Or"))
            End If
            msg.Append(translator.Translate("Modes.ProfileEditorMode.ProfileSections.TypeRuleSection.Assembly"))
            wasOneAlready = True
        End If

        If Me.Rule.Drawings Then
            If wasOneAlready Then
                msg.Append(translator.Translate("Modes.ProfileEditorMode.ProfileSections.TypeRuleSection.Or"))
            End If
            msg.Append(translator.Translate("Modes.ProfileEditorMode.ProfileSections.TypeRuleSection.Drawing"))
            wasOneAlready = True
        End If

        If Me.Rule.CutListItems Then
            If wasOneAlready Then
                msg.Append(translator.Translate("Modes.ProfileEditorMode.ProfileSections.TypeRuleSection.Or"))
            End If
            msg.Append(translator.Translate("Modes.ProfileEditorMode.ProfileSections.TypeRuleSection.CutListItem"))
            wasOneAlready = True
        End If

        ' IgnoreSelectionType plays no part in the header text.
        Me.Header = msg.ToString()
    End Sub

#End Region

End Class
