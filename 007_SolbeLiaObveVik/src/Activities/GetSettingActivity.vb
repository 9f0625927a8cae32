Imports System.IO

Imports System.Security.Cryptography
Imports System.Text

Imports System.Activities
Imports System.Activities.Statements
Imports System.Activities.Presentation

Imports SolbeLia.ObveVik.Activities.Api
Imports SolbeLia.Library.Settings

Namespace SolbeLia.ObveVik.Activities
	''' <summary>Defines base class for setting activities</summary>
	Public MustInherit Class SettingActivity(Of T)
		Inherits ObveVikActivityBase

		''' <summary>Creates new instance of SettingActivity class</summary>
		Protected Sub New()
		End Sub

		''' <summary>Gets or sets setting category name</summary>
		<System.ComponentModel.Category("Input")>
		<System.ComponentModel.Description("Setting category name. Optional.")>
		Public Property CategoryName As InArgument(Of String)

		''' <summary>Gets or sets setting name</summary>
		<System.ComponentModel.Category("Input")>
		<System.ComponentModel.Description("Setting name.")>
		Public Property SettingName As InArgument(Of String)

		''' <summary>Gets or sets value indicating whether setting is global</summary>
		''' <remarks>
		'''<para>
		''' Global settings are not specific to the current profile
		''' </para>
		''' </remarks>
		<System.ComponentModel.Category("Input")>
		<System.ComponentModel.Description("If set to True, treat setting as global setting instead of profile-specific.")>
		Public Property TreatAsGlobalSetting As InArgument(Of Boolean)

		''' <summary>Gets or sets setting file name</summary>
		''' <remarks>
		'''<para>
		''' If file name is specified in absolute or relative format, the setting is read from / written into that file.
		'''</para>
		''' <para>
		''' If file name is not specified, the setting is loaded / saved to ActivitySettings section from application resources.
		'''</para>
		''' </remarks>
		<System.ComponentModel.Category("Input")>
		<System.ComponentModel.Description("Setting file name.")>
		Public Property SettingFileName As InArgument(Of String)

		''' <inheritdoc/>
		Protected Overrides Sub CacheMetadata(metadata As NativeActivityMetadata)
			MyBase.CacheMetadata(metadata)

			' Only a bound expression counts as set. GetSetting ignores TreatAsGlobalSetting
			' whenever a file name is given, so binding both is rejected at validation.
			If SettingFileName IsNot Nothing AndAlso SettingFileName.Expression IsNot Nothing AndAlso
			   TreatAsGlobalSetting IsNot Nothing AndAlso TreatAsGlobalSetting.Expression IsNot Nothing Then
				metadata.AddValidationError("Please clear either SettingFileName or TreatAsGlobalSetting property. File-based settings cannot be treated as global settings.")
			End If
		End Sub

		''' <summary>Calculates hash of specified string</summary>
		''' <param name="input">String to calculate the hash for</param>
		''' <returns>A string that represents the hash code for specified text</returns>
		Protected Shared Function CreateHash(input As String) As String
			' Nothing and an empty string produce the same hash.
			If input Is Nothing Then
				input = String.Empty
			End If

			' The hash input is the UTF-16 bytes of the string, so paths that differ only in
			' letter case give different hashes.
			Dim bytes As Byte() = System.Text.Encoding.Unicode.GetBytes(input)
			Dim hash As New System.Text.StringBuilder()

			Using Fn = New SHA1Managed()
				For Each b As Byte In Fn.ComputeHash(bytes)
					' Each byte becomes two lowercase hex digits. SHA-1 yields 20 bytes, so the
					' result is always 40 characters.
					hash.AppendFormat("{0:x2}", b)
				Next
			End Using

			Return hash.ToString()
		End Function

		''' <summary>Gets setting to work with</summary>
		''' <param name="context">Activity context</param>
		''' <returns>Setting object to work with</returns>
		Protected Function GetSetting(context As NativeActivityContext) As Setting
			Dim obveVikImpl As ObveVikImplementation = GetObveVik(context)

			Dim resource As SettingResource
			Dim sectionPath As Section

			Dim fileName As String = Me.SettingFileName.[Get](context)

			' An empty or missing file name selects the ActivitySettings section of the
			' application settings resource.
			If String.IsNullOrEmpty(fileName) Then
				resource = obveVikImpl.DocumentManagerMode.Application.Settings
				sectionPath = resource.Sections(SETTINGS_SECTION_NAME)

				Dim isGlobal As Boolean = Me.TreatAsGlobalSetting.[Get](context)
				Dim subSectionName As String

				If isGlobal Then
					subSectionName = GLOBAL_SETTINGS_SECTION_NAME
				Else
					' For example, profile path C:\Profiles\Main.prf gives the section "Main.prf-"
					' followed by 40 hex digits. The hash keeps apart two profiles that share a
					' file name but sit in different folders.
					Dim pfName = Path.GetFileName(obveVikImpl.CurrentProfilePath())
					Dim pfHash = SettingActivity(Of T).CreateHash(obveVikImpl.CurrentProfilePath())
					subSectionName = String.Format("{0}-{1}", pfName, pfHash)   '' by convention
				End If

				sectionPath = sectionPath.Sections(subSectionName)
			Else
				' A relative name resolves against the profile's folder, not the working
				' directory. For example, "a.xml" with profile C:\P\x.prf becomes C:\P\a.xml.
				If Not Path.IsPathRooted(fileName) Then
					fileName = Path.GetDirectoryName(obveVikImpl.CurrentProfilePath()) & Path.DirectorySeparatorChar & fileName
				End If

				Dim fi = New FileInfo(fileName)

				' A missing file yields a new empty resource. Only SetSetting saves it back to
				' disk.
				If fi.Exists Then
					resource = SettingResource.LoadFrom(fi.FullName)
				Else
					resource = New SettingResource()
				End If

				sectionPath = resource.Sections(SETTINGS_SECTION_NAME)
			End If

			Dim catName As String = If(Me.CategoryName Is Nothing, Nothing, Me.CategoryName.[Get](context))

			' With an empty category, the setting is looked up directly under the profile, global
			' or file section.
			If Not String.IsNullOrEmpty(catName) Then
				sectionPath = sectionPath.Sections(catName)
			End If

			Dim stgName As String = Me.SettingName.[Get](context)

			Return sectionPath.Settings(stgName)
		End Function

		''' <summary>Name of the sub-section inside ActivitySettings section of resource file</summary>
		Protected Const SETTINGS_SECTION_NAME As String = "ActivitySettings"

		''' <summary>Name of GlobalSettings sub-section of resource file</summary>
		Protected Const GLOBAL_SETTINGS_SECTION_NAME As String = "GlobalSettings"
	End Class

	''' <summary>Retrieves setting value</summary>
	<ActivityGroup("Interact with ObveVik")>
	Public Class GetSetting(Of T)
		Inherits SettingActivity(Of T)

		Public Sub New()
		End Sub

		''' <summary>Gets setting value</summary>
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

		''' <inheritdoc/>
		Protected Overrides Sub CacheMetadata(metadata As NativeActivityMetadata)
			MyBase.CacheMetadata(metadata)

			' SettingName must be bound here because, unlike SetSetting, there is no delegate that
			' could supply it.
			If Me.SettingName Is Nothing OrElse Me.SettingName.Expression Is Nothing Then
				metadata.AddValidationError("Please define SettingName property.")
			End If
		End Sub

		''' <inheritdoc/>
		Protected Overrides Sub Execute(context As NativeActivityContext)
			Dim obveVikImpl As ObveVikImplementation = GetObveVik(context)

			If obveVikImpl IsNot Nothing AndAlso obveVikImpl.IsCancellationRequested Then
				Exit Sub
			End If

			MyBase.Execute(context)

			If Not Me.IsEnabled.[Get](context) Then
				Me.OnCompleted(context)
				Exit Sub
			End If

			Dim stgValue As String = Me.GetSetting(context).Value
			Dim settingValue As T

			' Empty stored text is treated as missing and replaced by DefaultValue.
			If String.IsNullOrEmpty(stgValue) Then
				settingValue = Me.DefaultValue.[Get](context)
			Else
				' Convert.ChangeType parses with the current culture, the same culture that
				' ToString uses when SetSetting stores the value. Text that does not convert to T
				' throws.
				settingValue = CType(Convert.ChangeType(stgValue, GetType(T)), T)
			End If

			Me.Result.[Set](context, settingValue)

			' Without a handler, the activity completes right after Result is set.
			If Me.UseSetting Is Nothing OrElse Me.UseSetting.Handler Is Nothing Then
				Me.OnCompleted(context)
				Exit Sub
			End If

			' These keys must match the argument names of UseSettingValueDelegate, because the
			' runtime binds them by name.
			Dim handlerArguments As New Dictionary(Of String, Object)()

			handlerArguments("CategoryName") = Me.CategoryName.[Get](context)
			handlerArguments("SettingName") = Me.SettingName.[Get](context)
			handlerArguments("Value") = settingValue

			context.ScheduleDelegate(Me.UseSetting, handlerArguments, AddressOf Me.OnCompleted, Nothing)
		End Sub
	End Class

	''' <summary>Sets setting value</summary>
	<ActivityGroup("Interact with ObveVik")>
	Public Class SetSetting(Of T)
		Inherits SettingActivity(Of T)

		''' <summary>Creates a new instance of the SetSetting class</summary>
		Public Sub New()
		End Sub

		''' <summary>Gets or sets new setting value</summary>
		<System.ComponentModel.Category("Input")>
		<System.ComponentModel.Description("New value of the setting.")>
		Public Property Value As InArgument(Of T)

		''' <summary>Gets or sets setting definition delegate</summary>
		<System.ComponentModel.Browsable(False)>
		Public Property DefineSetting As SetSettingValueDelegate(Of T)

		''' <inheritdoc/>
		Protected Overrides Sub CacheMetadata(metadata As NativeActivityMetadata)
			MyBase.CacheMetadata(metadata)

			' Each of SettingName and Value may be left unbound only when a DefineSetting handler
			' supplies it.
			If Me.SettingName Is Nothing OrElse Me.SettingName.Expression Is Nothing Then
				If Me.DefineSetting Is Nothing OrElse Me.DefineSetting.Handler Is Nothing Then
					metadata.AddValidationError("Please define either SettingName or DefineSetting delegate.")
				End If
			End If

			If Me.Value Is Nothing OrElse Me.Value.Expression Is Nothing Then
				If Me.DefineSetting Is Nothing OrElse Me.DefineSetting.Handler Is Nothing Then
					metadata.AddValidationError("Please define either Value or DefineSetting delegate.")
				End If
			End If
		End Sub

		''' <inheritdoc/>
		Protected Overrides Sub Execute(context As NativeActivityContext)
			Dim obveVikImpl As ObveVikImplementation = GetObveVik(context)

			If obveVikImpl IsNot Nothing AndAlso obveVikImpl.IsCancellationRequested Then
				Exit Sub
			End If

			MyBase.Execute(context)

			If Not Me.IsEnabled.[Get](context) Then
				Me.OnCompleted(context)
				Exit Sub
			End If

			Dim handlerArguments As New Dictionary(Of String, Object)()

			' Without a handler, the inputs are packed into the same dictionary shape the delegate
			' returns, so OnSettingDefined handles both paths alike.
			If Me.DefineSetting Is Nothing OrElse Me.DefineSetting.Handler Is Nothing Then
				handlerArguments("CategoryName") = Me.CategoryName.[Get](context)
				handlerArguments("SettingName") = Me.SettingName.[Get](context)
				handlerArguments("Value") = Me.Value.[Get](context)

				Me.OnSettingDefined(context, Nothing, handlerArguments)
				Exit Sub
			End If

			' The delegate gets no inputs. Its out arguments come back in the result dictionary.
			context.ScheduleDelegate(Me.DefineSetting, handlerArguments, AddressOf Me.OnSettingDefined, Nothing)
		End Sub

		''' <summary>Handles setting definition delegate completed event</summary>
		''' <param name="context">Activity execution context</param>
		''' <param name="instance">Activity instance</param>
		''' <param name="result">Delegate result</param>
		Protected Sub OnSettingDefined(context As NativeActivityContext, instance As ActivityInstance, result As IDictionary(Of String, Object))
			' The values are written back into this activity's own arguments first, because
			' GetSetting reads CategoryName and SettingName from them.
			Me.CategoryName.[Set](context, result("CategoryName"))
			Me.SettingName.[Set](context, result("SettingName"))
			Me.Value.[Set](context, result("Value"))

			Dim stg As Setting = Me.GetSetting(context)

			Dim newValue As T = Me.Value.[Get](context)

			' Nothing is stored as empty text, which GetSetting later replaces with DefaultValue.
			If newValue Is Nothing Then
				stg.Value = String.Empty
			Else
				stg.Value = newValue.ToString()
			End If

			'save to file immediately
			Dim fileName As String = Me.SettingFileName.[Get](context)

			' Only file-based settings are saved here, and only when the resource reports changes.
			' Settings in the application resource are not saved by this activity.
			If Not String.IsNullOrEmpty(fileName) AndAlso stg.Root.HasChanges Then
				Dim obveVikImpl As ObveVikImplementation = GetObveVik(context)

				' This uses the same resolution as GetSetting, so the save targets the file that
				' was loaded.
				If Not Path.IsPathRooted(fileName) Then
					fileName = Path.GetDirectoryName(obveVikImpl.CurrentProfilePath()) & Path.DirectorySeparatorChar & fileName
				End If

				stg.Root.SaveTo(fileName)
			End If

			Me.OnCompleted(context)
		End Sub
	End Class

End Namespace
