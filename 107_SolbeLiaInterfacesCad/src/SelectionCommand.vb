' Provides an abstract base for commands that act on a named selection, plus commands that rename
' a feature and set a drawing view scale. SelectionName is stored as typed and also serves as
' ObjectName. Each subclass supplies EffectiveSelectionName, either unchanged or through
' ComponentSelectionName or FeatureSelectionName. Those helpers split a path on "/" and "@",
' replace component and file pieces with GetEffectiveComponentName and GetEffectiveFileName, and
' keep the file-name part of those results. SetViewScaleCommand.Parse turns RawValue, given either
' as n:d or as a plain number, into ViewScale, and for a ratio also fills ScaleNumerator and
' ScaleDenominator.
Imports System.ComponentModel
Imports System.Globalization
Imports System.Runtime.Serialization
Imports SolbeLia.Interfaces.Common

''' <summary>
''' Base class for commands acting on a selection.
''' </summary>

<DataContract()>
Public MustInherit Class SelectionCommand

    Inherits DocumentPrefixCommand


#Region " Declarations "

    ''' <summary>
    ''' Has no DataMember on its property, so it is not serialized with the command; False unless
    ''' set.
    ''' </summary>
    Private _doSelectionOnly As Boolean
    Private _selectionName As String

#End Region ' Declarations


#Region " Public interface "

    ''' <summary>
    ''' Each subclass decides how SelectionName maps to the name used when the command runs.
    ''' </summary>
    <Category("Behavior")>
    <DisplayName("Effective selection")>
    <Description("Selection to be made when executing this command.")>
    Public MustOverride ReadOnly Property EffectiveSelectionName As String


    Protected Sub New()
    End Sub


    Protected Sub New(selectionName As String)
        Me._selectionName = selectionName
    End Sub


    Public Property DoSelectionOnly As Boolean
        Get
            Return _doSelectionOnly
        End Get
        Set(value As Boolean)
            _doSelectionOnly = value
        End Set
    End Property


    ''' <summary>
    ''' Overridable, so a subclass may change how the name is stored or read; ObjectName returns it
    ''' unresolved.
    ''' </summary>
    <DataMember()>
    <CommandArgument()>
    <ObjectName(True)>
    <Category("Behavior")>
    <DisplayName("Selection")>
    <Description("Selection to be made when executing this command.")>
    Public Overridable Property SelectionName As String
        Get
            Return _selectionName
        End Get
        Set(value As String)
            _selectionName = value
        End Set
    End Property


    Public Overrides ReadOnly Property ObjectName As String
        Get
            Return Me.SelectionName
        End Get
    End Property


    ''' <summary>
    ''' Resolves a component path: a name that starts with @ is returned as is. Otherwise each "/"
    ''' segment is resolved on its own: "comp@file" becomes the effective component, "@", and the
    ''' file name of the effective file, while a segment without @ becomes the file name of its
    ''' effective component. Nothing or empty input gives an empty string.
    ''' </summary>
    Protected Function ComponentSelectionName(selectionName As String) As String
        Dim builder As New System.Text.StringBuilder()

        If Not String.IsNullOrEmpty(selectionName) Then
            ' Only an @ at index 0 bypasses resolution; an @ later in a segment splits that
            ' segment at its first @.
            If selectionName.IndexOf("@"c) = 0 Then
                builder.Append(selectionName)
            Else
                ' Split on a non-empty string yields at least one element, so the first Dequeue in
                ' the loop always has a segment to take.
                Dim parts As New Queue(Of String)(selectionName.Split("/"c))
                Do
                    Dim part As String = parts.Dequeue()
                    Dim atIndex As Integer = part.IndexOf("@"c)
                    If atIndex > -1 Then
                        Dim componentName As String = part.Substring(0, atIndex)
                        ' The component part of a "comp@file" segment is appended without
                        ' GetFileName, unlike a segment with no @, so any directory in its
                        ' effective name is kept.
                        builder.Append(GetEffectiveComponentName(componentName))
                        builder.Append("@")
                        Dim fileName As String = part.Substring(atIndex + 1)
                        builder.Append(IO.Path.GetFileName(GetEffectiveFileName(fileName)))
                    Else
                        builder.Append(IO.Path.GetFileName(GetEffectiveComponentName(part)))
                    End If
                    ' Separators go only between segments; for example "a/b" becomes the two
                    ' resolved segments joined by one slash.
                    If parts.Count > 0 Then
                        builder.Append("/"c)
                    End If
                Loop While parts.Count <> 0
            End If
        End If

        Return builder.ToString()
    End Function


    Protected Function FeatureSelectionName(selectionName As String) As String
        Dim builder As New System.Text.StringBuilder()

        If Not String.IsNullOrEmpty(selectionName) Then
            Dim parts As New Queue(Of String)(selectionName.Split("/"c))

            Dim firstPart As String = parts.Dequeue()
            Dim nameParts As New Queue(Of String)(firstPart.Split("@"c))
            ' The feature name is never resolved; a first segment that starts with @ gives an
            ' empty feature name followed by the resolved parts.
            builder.Append(nameParts.Dequeue())
            If nameParts.Count > 0 Then
                builder.Append("@"c)
                builder.Append(IO.Path.GetFileName(GetEffectiveComponentName(nameParts.Dequeue())))
                If nameParts.Count > 0 Then
                    builder.Append("@"c)
                    builder.Append(IO.Path.GetFileName(GetEffectiveFileName(nameParts.Dequeue())))
                End If
            End If

            ' The slash is appended before the loop, and the loop adds slashes only between the
            ' segments that follow.
            If parts.Count > 0 Then
                builder.Append("/"c)
                Do
                    Dim part As String = parts.Dequeue()
                    Dim atIndex As Integer = part.IndexOf("@"c)
                    If atIndex > -1 Then
                        Dim componentName As String = part.Substring(0, atIndex)
                        builder.Append(GetEffectiveComponentName(componentName))
                        builder.Append("@")
                        Dim fileName As String = part.Substring(atIndex + 1)
                        builder.Append(IO.Path.GetFileName(GetEffectiveFileName(fileName)))
                    Else
                        builder.Append(IO.Path.GetFileName(GetEffectiveComponentName(part)))
                    End If
                    If parts.Count > 0 Then
                        builder.Append("/"c)
                    End If
                Loop While parts.Count <> 0
            End If
        End If

        Return builder.ToString()
    End Function

#End Region ' Public interface

End Class


''' <summary>
''' Rename a feature.
''' </summary>

<DataContract()>
<CommandType(CommandType.RenameFeature)>
<SelectionType(SelectionType.Feature)>
<SelectionType(SelectionType.DrawingSheet)>
<SelectionType(SelectionType.DrawingView)>
<SelectionType(SelectionType.Component)>
Public Class RenameFeatureCommand

    Inherits SelectionCommand


#Region " Declarations "

    Private _newFeatureName As String

#End Region ' Declarations


#Region " Public interface "

    Public Sub New()
    End Sub


    Public Sub New(selectionName As String, newFeatureName As String)
        MyBase.New(selectionName)

        ' Assigned directly; the selection name is stored by the base constructor.
        Me._newFeatureName = newFeatureName
    End Sub


    <DataMember()>
    <CommandArgument()>
    <Value(True)>
    <Category("Behavior")>
    <DisplayName("New feature name")>
    <Description("New name for the selected feature.")>
    Public Property NewFeatureName As String
        Get
            Return _newFeatureName
        End Get
        Set(value As String)
            _newFeatureName = value
        End Set
    End Property


    Public Overrides ReadOnly Property Value As Object
        Get
            ' The value is the new name, not the selection.
            Return _newFeatureName
        End Get
    End Property


    Public Overrides Function ToString() As String
        Return $"Command {Me.Index}: Rename feature {Me.SelectionName} to {Me.NewFeatureName}"
    End Function


    Public Overrides ReadOnly Property EffectiveSelectionName As String
        Get
            ' Passes the name through FeatureSelectionName, so the component and file pieces of
            ' "feature@component@file" are replaced by their effective names.
            Return FeatureSelectionName(Me.SelectionName)
        End Get
    End Property

#End Region ' Public interface

End Class


''' <summary>
''' Set scale of a drawing view or sheet.
''' </summary>

<DataContract()>
<CommandType(CommandType.ViewScale)>
<SelectionType(SelectionType.DrawingView)>
<SelectionType(SelectionType.DrawingSheet)>
Public Class SetViewScaleCommand

    Inherits SelectionCommand


#Region " Declarations "

    ''' <summary>
    ''' RawValue holds the text input; Parse derives ViewScale from it, and for n:d input also the
    ''' numerator and denominator.
    ''' </summary>
    Private _rawValue As String
    Private _viewScale As Double
    Private _scaleNumerator As Integer
    Private _scaleDenominator As Integer

#End Region ' Declarations


#Region " Public interface "

    Public Sub New()
    End Sub


    Public Sub New(selectionName As String, viewScale As Double)
        MyBase.New(selectionName)

        ' Sets only ViewScale, leaving RawValue, the numerator and the denominator at their
        ' defaults, so ToString shows the decimal form.
        Me._viewScale = viewScale
    End Sub


    <DataMember()>
    <CommandArgument()>
    <Value(False)>
    <Category("Behavior")>
    <DisplayName("Raw value")>
    <Description("Raw value of the view scale command.")>
    Public Property RawValue As String
        Get
            Return _rawValue
        End Get
        Set(value As String)
            _rawValue = value
        End Set
    End Property


    <DataMember()>
    <CommandArgument()>
    <Category("Behavior")>
    <DisplayName("View scale")>
    <Description("New view scale to be set.")>
    Public Property ViewScale As Double
        Get
            Return _viewScale
        End Get
        Set(value As Double)
            _viewScale = value
        End Set
    End Property


    ''' <summary>
    ''' Not command arguments; Parse fills them from an n:d RawValue, or they can be set directly.
    ''' </summary>
    <DataMember()>
    <Category("Behavior")>
    <DisplayName("Scale numerator")>
    <Description("Scale numerator")>
    Public Property ScaleNumerator As Integer
        Get
            Return _scaleNumerator
        End Get
        Set(value As Integer)
            _scaleNumerator = value
        End Set
    End Property


    <DataMember()>
    <Category("Behavior")>
    <DisplayName("Scale denominator")>
    <Description("Scale denominator")>
    Public Property ScaleDenominator As Integer
        Get
            Return _scaleDenominator
        End Get
        Set(value As Integer)
            _scaleDenominator = value
        End Set
    End Property


    Public Overrides ReadOnly Property Value As Object
        Get
            ' Value is always the decimal scale, even when the input was a ratio.
            Return _viewScale
        End Get
    End Property


    Public Overrides Function ToString() As String
        Dim result As String

        ' Shows the ratio only when both parts are positive; for example, 1 and 50 print "1:50",
        ' while 0 in either part falls back to the decimal ViewScale.
        If Me.ScaleNumerator > 0 AndAlso Me.ScaleDenominator > 0 Then
            result = $"Command {Me.Index}: Set view scale of {Me.SelectionName} to {Me.ScaleNumerator}:{Me.ScaleDenominator}"
        Else
            result = $"Command {Me.Index}: Set view scale of {Me.SelectionName} to {Me.ViewScale}"
        End If

        Return result
    End Function


    Public Overrides ReadOnly Property EffectiveSelectionName As String
        Get
            ' Returns the name unchanged, so drawing view and sheet names are not resolved the way
            ' component and feature names are.
            Return Me.SelectionName
        End Get
    End Property


    Public Overrides Sub Parse()
        ' Nothing or empty RawValue leaves every scale field as it was.
        If Not String.IsNullOrEmpty(Me.RawValue) Then
            If Me.RawValue.Contains(":") Then
                ' Scale given as numerator:denominator
                Dim parts As String() = Me.RawValue.Split(":"c)
                ' Requires exactly one colon, so "1:2:3" is ignored and ViewScale keeps its
                ' previous value.
                If parts.Length = 2 Then
                    ' VB passes a property ByRef by copying it back after the call, so a failed
                    ' numerator parse sets ScaleNumerator to 0 and stops; a failed denominator
                    ' parse sets ScaleDenominator to 0 while the numerator keeps its parsed value.
                    If Integer.TryParse(parts(0), Me.ScaleNumerator) Then
                        If Integer.TryParse(parts(1), Me.ScaleDenominator) Then
                            ' VB's / on two Integers returns a Double, so "1:50" gives 0.02 rather
                            ' than 0; "0:5" or "-1:2" sets ViewScale to 1.
                            If Me.ScaleNumerator > 0 And Me.ScaleDenominator > 0 Then
                                Me.ViewScale = Me.ScaleNumerator / Me.ScaleDenominator
                            Else
                                Me.ViewScale = 1
                            End If
                        End If
                    End If
                End If
            Else
                ' Scale given as a number
                Dim parsedScale As Double
                ' Parsed with the current culture, so the decimal separator depends on the machine
                ' settings; text that fails to parse leaves ViewScale unchanged. This branch does
                ' not reset the numerator or denominator, so values from an earlier ratio stay,
                ' and ToString keeps showing them.
                If Double.TryParse(Me.RawValue, NumberStyles.Float, CultureInfo.CurrentCulture, parsedScale) Then
                    Me.ViewScale = parsedScale
                End If
            End If
        End If
    End Sub

#End Region ' Public interface

End Class
