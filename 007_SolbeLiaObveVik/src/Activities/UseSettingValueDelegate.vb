Imports System.Activities

Imports SolbeLia.ObveVik.Activities.Api

Namespace SolbeLia.ObveVik.Activities
	''' <summary>Specifies setting value usage delegate</summary>
	''' <typeparam name="T">Setting value type</typeparam>
	Public Class UseSettingValueDelegate(Of T)
		Inherits ActivityDelegate

		''' <summary>Gets or sets setting category name</summary>
		Public Property CategoryName As DelegateInArgument(Of String)

		''' <summary>Gets or sets setting name</summary>
		Public Property SettingName As DelegateInArgument(Of String)

		''' <summary>Gets or sets setting value</summary>
		Public Property Value As DelegateInArgument(Of T)
	End Class

	''' <summary>Represents setting value setter.</summary>
	''' <typeparam name="T">Setting value type</typeparam>
	Public Class SetSettingValueDelegate(Of T)
		Inherits ActivityDelegate

		''' <summary>Gets or sets setting category name</summary>
		Public Property CategoryName As DelegateOutArgument(Of String)

		''' <summary>Gets or sets setting name</summary>
		Public Property SettingName As DelegateOutArgument(Of String)

		''' <summary>Gets or sets new setting value</summary>
		Public Property Value As DelegateOutArgument(Of T)
	End Class

	''' <summary>Defines base class for feature setting activities</summary>
	<ActivityGroup("Interact with ObveVik")>
	<System.ComponentModel.Designer("SolbeLia.ObveVik.Activities.GetFeatureSettingDesigner, SolbeLia.ObveVik.Activities")>
	Public Class GetFeatureSettingActivity(Of T)
		Inherits ObveVikActivityBase

		''' <summary>Creates new instance of the GetFeatureSettingActivity class</summary>
		Public Sub New()
		End Sub

		''' <summary>Gets or sets setting unique name</summary>
		<System.Activities.RequiredArgument>
		<System.ComponentModel.Category("Input")>
		<System.ComponentModel.Description("Feature setting section id.")>
		Public Property FeatureSettingFeatureRef As InArgument(Of String)

		<System.ComponentModel.Category("Output")>
		<System.ComponentModel.Description("Returns the value of the setting.")>
		Public Property Result As OutArgument(Of T)

		''' <summary>Gets or sets default value</summary>
		<System.ComponentModel.Category("Input")>
		<System.ComponentModel.Description("Default value.")>
		Public Property DefaultValue As InArgument(Of T)

		''' <summary>Gets or sets setting value usage delegate</summary>
		<System.ComponentModel.Browsable(False)>
		Public Property UseSetting As UseSettingValueDelegate(Of T)

		''' <summary>Gets feature setting by specified ID</summary>
		''' <param name="context">Activity context</param>
		''' <returns></returns>
		Protected Overridable Function GetSettingFeature(context As NativeActivityContext) As FeatureSettingSection
			Dim currentProfile As SolbeLia.ObveVik.Profile =
				GetObveVik(context).DocumentManagerMode.Application.Profile

			Dim settingFeatureUniqueName As String = Me.FeatureSettingFeatureRef.[Get](context)

			' An empty or missing id throws instead of returning a default.
			If String.IsNullOrEmpty(settingFeatureUniqueName) Then
				Throw New ArgumentException("FeatureSettingRef is not defined.")
			End If

			' The feature section is looked up by unique name among the features of the
			' application's current profile. A missing section throws rather than falling back to
			' DefaultValue.
			Dim featureSetting As FeatureSettingSection =
				currentProfile.Root.Features.FindChild(Of FeatureSettingSection)(settingFeatureUniqueName)

			If featureSetting Is Nothing Then
				Throw New InvalidOperationException(String.Format("Feature setting {0} was not found in profile.", settingFeatureUniqueName))
			End If

			Return featureSetting
		End Function

		''' <summary>Gets setting value from feature setting</summary>
		''' <param name="feature">Feature setting</param>
		''' <returns>Setting value</returns>
		''' <remarks>Implementations of this method must be overrided by derived classes.</remarks>
		Protected Overridable Function GetSettingValue(feature As FeatureSettingSection) As T
			Throw New NotImplementedException()
		End Function

		''' <inheritdoc/>
		Protected Overrides Sub Execute(context As NativeActivityContext)
			MyBase.Execute(context)

			If Not Me.IsEnabled.[Get](context) Then
				Me.OnCompleted(context)
				Exit Sub
			End If

			Dim settingFeature As FeatureSettingSection = Me.GetSettingFeature(context)

			Dim settingValue As T = Me.GetSettingValue(settingFeature)

			' Result is set before the UseSetting handler is scheduled, so it is available even
			' when no handler is defined.
			Me.Result.[Set](context, settingValue)

			If Me.UseSetting Is Nothing OrElse Me.UseSetting.Handler Is Nothing Then
				Me.OnCompleted(context)
				Exit Sub
			End If

			Dim handlerArguments As New Dictionary(Of String, Object)()

			' CategoryName is the display name of the parent feature. It is empty when the parent
			' is not a FeatureSection.
			Dim parentFeature As FeatureSection = TryCast(settingFeature.Parent, FeatureSection)

			If parentFeature Is Nothing Then
				handlerArguments("CategoryName") = String.Empty
			Else
				handlerArguments("CategoryName") = parentFeature.DisplayName
			End If

			' The handler receives the setting's Name, not the unique id given in
			' FeatureSettingFeatureRef.
			handlerArguments("SettingName") = settingFeature.Name
			handlerArguments("Value") = settingValue

			' These keys must match the argument names of UseSettingValueDelegate. OnCompleted
			' runs when the handler finishes.
			context.ScheduleDelegate(Me.UseSetting, handlerArguments, AddressOf Me.OnCompleted, Nothing)
		End Sub
	End Class

End Namespace
