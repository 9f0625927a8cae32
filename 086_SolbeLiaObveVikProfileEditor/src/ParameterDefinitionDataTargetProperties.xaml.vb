Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Markup

''' <summary>
''' Edits the configuration element for a Parameter Definition.
''' </summary>
Partial Public Class ParameterDefinitionDataTargetProperties

#Region " Member(s) "

    ''' <summary>
    ''' Determines whether or not a parameter path is currently being parsed.
    ''' </summary>
    Private _parsingPath As Boolean = False

    ''' <summary>
    ''' Determines whether or not the parameter path is currently being changed, by this
    ''' object and will carry on infinitely as a result, by updating the target feature
    ''' name and target parameter name.
    ''' </summary>
    Private _changingPathByMyself As Boolean = False

#End Region

    Public Sub New()
        InitializeComponent()
        ' The path is resolved from this control's DataContext. TwoWay with PropertyChanged writes
        ' every path change back into the ParameterPath attribute.
        Dim pathBinding As Binding = _
            New Binding("DataContext.SelectedItem.Attribute[ParameterPath].Value")
        pathBinding.UpdateSourceTrigger = UpdateSourceTrigger.PropertyChanged
        pathBinding.Source = Me
        pathBinding.Mode = BindingMode.TwoWay
        Me.SetBinding(ParameterPathProperty, pathBinding)
    End Sub

    ''' <summary>
    ''' Gets the instance of the <see cref="ProfileEditor" /> that owns this control.
    ''' </summary>
    Public ReadOnly Property Editor As ProfileEditor
        Get
            Return TryCast(Me.DataContext, ProfileEditor)
        End Get
    End Property

    ''' <summary>
    ''' Gets a list of valid (schema) feature names to be used as the target for a
    ''' parameter.
    ''' </summary>
    Public ReadOnly Property ValidFeatureNames As String()
        Get
            ' The empty first entry lets the user clear the feature.
            Return New String() {String.Empty, "CustomProperties", "Attributes", _
                "SummaryInfo", "ObveVikMaterialData"}
        End Get
    End Property

    ''' <summary>
    ''' Gets a list of valid names to be shown the user for the selected target feature.
    ''' </summary>
    ''' <remarks>This value is recalculated whenever either the target model feature type
    ''' attribute or the target model feature name attribute is changed.</remarks>
    Public ReadOnly Property ValidParameterNames As String()
        Get
            Return CType(GetValue(ValidParameterNamesProperty), String())
        End Get
    End Property

    ''' <summary>
    ''' Identifies the <see cref="ValidParameterNamesProperty" /> dependency property.
    ''' </summary>
    Public Shared ReadOnly ValidParameterNamesProperty As DependencyProperty = _
        DependencyProperty.Register("ValidParameterNames", GetType(String()), _
            GetType(ParameterDefinitionDataTargetProperties), _
            New FrameworkPropertyMetadata(Nothing))

    ''' <summary>
    ''' Gets or sets the parameter path on which a parameter value could be queried.
    ''' </summary>
    ''' <remarks>
    ''' <para>This value is always synchronized with the value of the ParameterPath
    ''' attribute value on the underlying SelectedItem element.</para>
    ''' <para>The syntax for this property is [ParameterName]@[FeatureType].</para>
    ''' </remarks>
    Public Property ParameterPath As String
        Get
            Return CType(GetValue(ParameterPathProperty), String)
        End Get
        Set(ByVal value As String)
            SetValue(ParameterPathProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Identifies the <see cref="ParameterPathProperty" /> dependency property.
    ''' </summary>
    Public Shared ReadOnly ParameterPathProperty As DependencyProperty = _
        DependencyProperty.Register("ParameterPath", GetType(String), _
            GetType(ParameterDefinitionDataTargetProperties), _
            New FrameworkPropertyMetadata(Nothing))

    ''' <summary>
    ''' Gets or sets the name of the target feature in which the parameter value
    ''' can be queried, is determined by the underlying parameter path.
    ''' </summary>
    ''' <remarks>
    '''  <para>This value is based on the underlying parameter path value.</para>
    ''' <para>When changed, this value will update the parameter path property.</para>
    ''' <para>For format of the underlying parameter path please see <see cref=
    ''' "ParameterPath" />.</para>
    ''' </remarks>
    Public Property TargetFeatureName As String
        Get
            Return CType(GetValue(TargetFeatureNameProperty), String)
        End Get
        Set(ByVal value As String)
            SetValue(TargetFeatureNameProperty, value)
        End Set
    End Property

    Public Shared ReadOnly TargetFeatureNameProperty As DependencyProperty = _
        DependencyProperty.Register("TargetFeatureName", GetType(String), _
            GetType(ParameterDefinitionDataTargetProperties), _
            New FrameworkPropertyMetadata(Nothing))

    ''' <summary>
    ''' Gets or sets the target parameter name, the name of the parameter used to query
    ''' its value.
    ''' </summary>
    ''' <remarks>
    ''' <para>This value is based on the underlying parameter path value.</para>
    ''' <para>When changed, this value will update the parameter path property.</para>
    ''' <para>For format of the underlying parameter path please see <see cref=
    ''' "ParameterPath" />.</para>
    ''' </remarks>
    Public Property TargetParameterName As String
        Get
            Return CType(GetValue(TargetParameterNameProperty), String)
        End Get
        Set(ByVal value As String)
            SetValue(TargetParameterNameProperty, value)
        End Set
    End Property

    Public Shared ReadOnly TargetParameterNameProperty As DependencyProperty = _
        DependencyProperty.Register("TargetParameterName", GetType(String), _
            GetType(ParameterDefinitionDataTargetProperties), _
            New FrameworkPropertyMetadata(Nothing))


    ''' <summary>
    ''' This method will parse the parameter path into its parameter name and target
    ''' feature name components.
    ''' </summary>
    Private Sub ParseParameterPath()
        ' The flag is cleared in Finally so an exception during parsing cannot leave part changes
        ' permanently cut off from the path.
        _parsingPath = True
        Try
            If String.IsNullOrEmpty(ParameterPath) Then
                Me.SetValue(TargetFeatureNameProperty, String.Empty)
                Me.SetValue(TargetParameterNameProperty, String.Empty)
            Else
                ' "Material@ObveVikMaterialData" gives name "Material" and feature
                ' "ObveVikMaterialData". "Color" gives an empty feature. Text after a second
                ' "@" is dropped here and disappears from the attribute once a part is edited.
                Dim remainingPath As Queue(Of String) = _
                    New Queue(Of String)(ParameterPath.Split("@"c))
                If remainingPath.Count > 0 Then
                    Me.SetValue(TargetParameterNameProperty, remainingPath.Dequeue())
                Else
                    Me.SetValue(TargetParameterNameProperty, String.Empty)
                End If
                If remainingPath.Count > 0 Then
                    Me.SetValue(TargetFeatureNameProperty, remainingPath.Dequeue())
                Else
                    Me.SetValue(TargetFeatureNameProperty, String.Empty)
                End If
            End If
        Catch ex As Exception
            Throw
        Finally
            _parsingPath = False
        End Try
    End Sub

    ''' <summary>
    ''' Updates the parameter path based on the new values of the target parameter name
    ''' and target feature name.
    ''' </summary>
    Private Sub UpdateParameterPath()
        ' Cleared in Finally so a failed write cannot stop later path changes from being parsed.
        _changingPathByMyself = True
        Try
            ' "Title" and "SummaryInfo" give "Title@SummaryInfo". With both parts empty the result
            ' is "@", not an empty string; it parses back to two empty parts.
            Dim newPath As String = String.Format("{0}@{1}", _
                TargetParameterName, TargetFeatureName)
            Me.SetValue(ParameterPathProperty, newPath)
        Catch ex As Exception
            Throw
        Finally
            _changingPathByMyself = False
        End Try
    End Sub

    ''' <summary>
    ''' Updates the set of valid target parameter names with all the current valid
    ''' parameters for the feature.
    ''' </summary>
    ''' <remarks>When setting the valid parameters the selected value, if any, should not
    ''' be wiped out, and therefore the value needs to be copied over to the new list.
    ''' </remarks>
    Private Sub UpdateValidParameters()
        Dim validParameters As New List(Of String)
        validParameters.Add(String.Empty)
        ' Matches are case-sensitive. "Attributes", an empty feature or any other name offers only
        ' the blank entry.
        Select Case TargetFeatureName
            Case "CustomProperties"
                If Editor IsNot Nothing Then
                    validParameters.AddRange(Editor.CustomPropertyNames)
                End If
            Case "SummaryInfo"
                validParameters.AddRange(New String() {"Author", "Keywords", _
                    "Comments", "Title", "Subject"})
            Case "ObveVikMaterialData"
                validParameters.Add("Material")
                validParameters.Add("Color")
            Case Else
                'Return an empty list
        End Select
        ' Replacing the list can clear the selection in a bound list control. The chosen name is
        ' therefore saved first and set again afterwards, which also rewrites the path.
        Dim selectedParameter As String = TargetParameterName
        SetValue(ValidParameterNamesProperty, validParameters.ToArray())
        TargetParameterName = selectedParameter
    End Sub

    Protected Overrides Sub OnPropertyChanged(ByVal e As System.Windows.DependencyPropertyChangedEventArgs)
        MyBase.OnPropertyChanged(e)
        ' The two flags break the loop between the path and its parts: parsing sets the parts,
        ' which would rebuild the path, which would be parsed again. While parsing, part changes
        ' do not rewrite the path; while the path is written from its parts, it is not parsed
        ' again.
        If e.Property Is ParameterPathProperty AndAlso Not _changingPathByMyself Then
            ParseParameterPath()
        End If
        If e.Property Is TargetParameterNameProperty AndAlso Not _parsingPath Then
            UpdateParameterPath()
        End If
        ' The name list depends only on the feature, so it is refreshed even when the feature
        ' changes during parsing.
        If e.Property Is TargetFeatureNameProperty Then
            If Not _parsingPath Then
                UpdateParameterPath()
            End If
            UpdateValidParameters()
        End If
    End Sub

End Class

Public Class ParameterTextConverter
    Implements IValueConverter

#Region " IValueConverter Members "

    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        Return value
    End Function

    ''' <summary>
    ''' An empty or Nothing text is not written back, so clearing the box leaves the previous
    ''' parameter name in place.
    ''' </summary>
    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        Dim valueString As String = TryCast(value, String)
        If String.IsNullOrEmpty(valueString) Then
            Return System.Windows.Data.Binding.DoNothing
        Else
            Return valueString
        End If
    End Function

#End Region
End Class

''' <summary>
''' Binds the selected value of the list control for the parameter text box to the
''' target parameter name.
''' </summary>
Public Class ParameterSelectedValueConverter
    Implements IValueConverter

#Region " IValueConverter "

    ''' <summary>
    ''' Both directions return DoNothing, so a binding using this converter never transfers a value.
    ''' </summary>
    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        Return System.Windows.Data.Binding.DoNothing
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        Return System.Windows.Data.Binding.DoNothing
    End Function

#End Region
End Class
