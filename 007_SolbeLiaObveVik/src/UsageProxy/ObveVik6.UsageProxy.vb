' Turns named usage-tracking calls into calls on one shared SolbeLia.Library.UsageRecorder, so
' application code records states and events by member name instead of by raw identifier strings.
' ObveVik6 opens and closes a recording session with BeginSession and EndSession. Each nested
' class stands for one state: its constructor calls EnterState with that class's fixed identifier
' and keeps the returned token, and disposing the object disposes that token, so a Using block
' brackets the state. The nested classes' shared methods record events through RecordEvent, each
' under its own fixed identifier, with overloads that carry zero, one or two strings. Every path
' reads the same shared recorder field, so all of these calls reach one recorder instance.
Namespace SolbeLia.ObveVik.UsageProxy
''' <summary>
''' The outer class holds the recorder and groups the nested state classes. Every member that
''' callers outside use is either Shared or a nested type, and nothing in the code here creates an
''' ObveVik6 instance.
''' </summary>
Public Class ObveVik6
	''' <summary>
	''' This is the one recorder for the whole AppDomain, and every state and event in every nested
	''' class goes through it. It is created by the shared initializer on first use of ObveVik6,
	''' which includes the first use of a nested class, because they all read this field. If its
	''' constructor throws, the type fails with TypeInitializationException, and later uses fail the
	''' same way for the life of the AppDomain.
	''' </summary>
	Private Shared _usageRecorder As New SolbeLia.Library.UsageRecorder
	''' <summary>
	''' Returns the same object held in _usageRecorder, so code that calls the recorder directly
	''' feeds the same recorder as the wrappers below. Reading this property runs the shared
	''' initializer if nothing has run it yet.
	''' </summary>
	Public Shared ReadOnly Property UsageRecorder As SolbeLia.Library.UsageRecorder
		Get
			Return _usageRecorder
		End Get
	End Property
	''' <summary>
	''' Starts a session by forwarding the caller's values to the shared recorder, with a fixed
	''' string literal placed ahead of entryPoint as the first argument. version must not be
	''' Nothing: version.ToString() is evaluated before the recorder is called, so a Nothing version
	''' throws NullReferenceException and the session call never happens.
	''' </summary>
	Public Shared Sub BeginSession(entryPoint As String, version As Version,
		hostName As String,
	   hostVersion As String
		)
	_usageRecorder.BeginSession("YOUR-APPLICATION-ID", entryPoint, version.ToString(),
		hostName,
	   hostVersion
		)
	End Sub
	''' <summary>
	''' Forwards to the recorder's EndSession with no arguments. It does not dispose any state
	''' object, so scopes still open at this point end only when their owners dispose them.
	''' </summary>
	Public Shared Sub EndSession()
		_usageRecorder.EndSession()
	End Sub
	''' <summary>
	''' Each instance is one entry into this class's state. The shared methods record events under
	''' separate identifiers and need no instance, so they can be called whether or not an
	''' ActivateLicenseMode object is alive.
	''' </summary>
	Public Class ActivateLicenseMode
		Implements IDisposable

		''' <summary>
		''' Holds the token returned by EnterState. It is assigned only in the constructors and read
		''' only by Dispose, so each instance owns its own token, and two live instances hold two
		''' tokens.
		''' </summary>
		Private _state As IDisposable

		''' <summary>
		''' Enters the state with Nothing as the message. If EnterState throws, the exception leaves
		''' the constructor and no object exists, so the caller has nothing to dispose.
		''' </summary>
		Public Sub New()
			_state = _usageRecorder.EnterState("cf54d8cc-13bb-4c7d-9868-87090b4d6aef", Nothing)
		End Sub

		''' <summary>
		''' Uses the same state identifier as the parameterless constructor, so both overloads enter
		''' the same state and differ only in the message passed along.
		''' </summary>
		Public Sub New(message As String)
			_state = _usageRecorder.EnterState("cf54d8cc-13bb-4c7d-9868-87090b4d6aef", message)
		End Sub

		''' <summary>
		''' The method is Private but bound to IDisposable.Dispose, so it cannot be called on an
		''' ActivateLicenseMode reference directly. Callers end the state with a Using block or
		''' through an IDisposable reference. It forwards to the token and does nothing else.
		''' </summary>
		Private Sub Dispose() Implements IDisposable.Dispose
			_state.Dispose()
		End Sub
		''' <summary>
		''' Every event method in this class passes a literal identifier to RecordEvent. The three
		''' overloads of one name share that identifier, so the recorder sees one event kind whether
		''' zero, one or two strings come with it.
		''' </summary>
		Public Shared Sub Activate()
			_usageRecorder.RecordEvent("ff303d10-7b00-41d8-be50-a01054a7372d")
		End Sub
		''' <summary>
		''' Adds message as a second argument without any check or change, so whatever the caller
		''' gives, Nothing included, reaches the recorder as is.
		''' </summary>
		Public Shared Sub Activate(message As String
										)
			_usageRecorder.RecordEvent("ff303d10-7b00-41d8-be50-a01054a7372d", message)
		End Sub
		''' <summary>
		''' The two-string form forwards message and then content, in that order. Swapping them at a
		''' call site changes what the recorder stores in each position.
		''' </summary>
		Public Shared Sub Activate(message As String,content As String
										)
			_usageRecorder.RecordEvent("ff303d10-7b00-41d8-be50-a01054a7372d", message,content)
		End Sub
		''' <summary>
		''' Terminate is recorded under an identifier different from Activate's. The two are
		''' separate events, not the start and end of a state, and nothing here pairs them or checks
		''' their order.
		''' </summary>
		Public Shared Sub Terminate()
			_usageRecorder.RecordEvent("cbdfd0bb-8155-466b-9c92-e74ede16b506")
		End Sub
		Public Shared Sub Terminate(message As String
										)
			_usageRecorder.RecordEvent("cbdfd0bb-8155-466b-9c92-e74ede16b506", message)
		End Sub
		Public Shared Sub Terminate(message As String,content As String
										)
			_usageRecorder.RecordEvent("cbdfd0bb-8155-466b-9c92-e74ede16b506", message,content)
		End Sub
		''' <summary>
		''' The internet and non-internet variants use identifiers distinct from each other and from
		''' Activate. A caller that wants both a general record and a specific one must call both
		''' methods.
		''' </summary>
		Public Shared Sub ActivateUsingInternetConnection()
			_usageRecorder.RecordEvent("8adbe40a-2e27-42b8-a92c-1ddff83c21aa")
		End Sub
		Public Shared Sub ActivateUsingInternetConnection(message As String
										)
			_usageRecorder.RecordEvent("8adbe40a-2e27-42b8-a92c-1ddff83c21aa", message)
		End Sub
		Public Shared Sub ActivateUsingInternetConnection(message As String,content As String
										)
			_usageRecorder.RecordEvent("8adbe40a-2e27-42b8-a92c-1ddff83c21aa", message,content)
		End Sub
		Public Shared Sub ActivateWithoutInternetConnection()
			_usageRecorder.RecordEvent("069eb047-cf62-4271-a56c-0460ffbbfb61")
		End Sub
		Public Shared Sub ActivateWithoutInternetConnection(message As String
										)
			_usageRecorder.RecordEvent("069eb047-cf62-4271-a56c-0460ffbbfb61", message)
		End Sub
		Public Shared Sub ActivateWithoutInternetConnection(message As String,content As String
										)
			_usageRecorder.RecordEvent("069eb047-cf62-4271-a56c-0460ffbbfb61", message,content)
		End Sub
		''' <summary>
		''' This is a point event like the others. Calling it enters no state, so no Dispose is
		''' needed afterwards.
		''' </summary>
		Public Shared Sub ConnectToNetworkLicenseManager()
			_usageRecorder.RecordEvent("8c55b705-0ded-408a-bed4-b33fedbb6cc0")
		End Sub
		Public Shared Sub ConnectToNetworkLicenseManager(message As String
										)
			_usageRecorder.RecordEvent("8c55b705-0ded-408a-bed4-b33fedbb6cc0", message)
		End Sub
		Public Shared Sub ConnectToNetworkLicenseManager(message As String,content As String
										)
			_usageRecorder.RecordEvent("8c55b705-0ded-408a-bed4-b33fedbb6cc0", message,content)
		End Sub
		''' <summary>
		''' ActivateLicense also appears in AddinMenu and HomeMode, each time with a different
		''' identifier. Moving a call site to another class's ActivateLicense therefore changes
		''' which event the recorder receives.
		''' </summary>
		Public Shared Sub ActivateLicense()
			_usageRecorder.RecordEvent("493e41c0-f640-45f9-9aa4-dd96c2f227e8")
		End Sub
		Public Shared Sub ActivateLicense(message As String
										)
			_usageRecorder.RecordEvent("493e41c0-f640-45f9-9aa4-dd96c2f227e8", message)
		End Sub
		Public Shared Sub ActivateLicense(message As String,content As String
										)
			_usageRecorder.RecordEvent("493e41c0-f640-45f9-9aa4-dd96c2f227e8", message,content)
		End Sub
		''' <summary>
		''' ReleaseLicense, BorrowLicense and ReturnLicense each carry their own identifier, and
		''' none of them enters or leaves a state. No scope is opened by these calls.
		''' </summary>
		Public Shared Sub ReleaseLicense()
			_usageRecorder.RecordEvent("3ad74edd-a10f-4025-a9c3-2a7026838651")
		End Sub
		Public Shared Sub ReleaseLicense(message As String
										)
			_usageRecorder.RecordEvent("3ad74edd-a10f-4025-a9c3-2a7026838651", message)
		End Sub
		Public Shared Sub ReleaseLicense(message As String,content As String
										)
			_usageRecorder.RecordEvent("3ad74edd-a10f-4025-a9c3-2a7026838651", message,content)
		End Sub
		Public Shared Sub BorrowLicense()
			_usageRecorder.RecordEvent("a6822246-58c4-483d-8d32-3cea46c6ca9e")
		End Sub
		Public Shared Sub BorrowLicense(message As String
										)
			_usageRecorder.RecordEvent("a6822246-58c4-483d-8d32-3cea46c6ca9e", message)
		End Sub
		Public Shared Sub BorrowLicense(message As String,content As String
										)
			_usageRecorder.RecordEvent("a6822246-58c4-483d-8d32-3cea46c6ca9e", message,content)
		End Sub
		Public Shared Sub ReturnLicense()
			_usageRecorder.RecordEvent("a9623c89-2577-4dcf-99c4-6171fe618b46")
		End Sub
		Public Shared Sub ReturnLicense(message As String
										)
			_usageRecorder.RecordEvent("a9623c89-2577-4dcf-99c4-6171fe618b46", message)
		End Sub
		Public Shared Sub ReturnLicense(message As String,content As String
										)
			_usageRecorder.RecordEvent("a9623c89-2577-4dcf-99c4-6171fe618b46", message,content)
		End Sub
		''' <summary>
		''' The three overloads below share one identifier. Any directory path the caller wants
		''' recorded has to travel in message or content.
		''' </summary>
		Public Shared Sub OpenLicenseDirectory()
			_usageRecorder.RecordEvent("02092edc-5537-44f1-9635-d7e036c95032")
		End Sub
		Public Shared Sub OpenLicenseDirectory(message As String
										)
			_usageRecorder.RecordEvent("02092edc-5537-44f1-9635-d7e036c95032", message)
		End Sub
		Public Shared Sub OpenLicenseDirectory(message As String,content As String
										)
			_usageRecorder.RecordEvent("02092edc-5537-44f1-9635-d7e036c95032", message,content)
		End Sub
		Public Shared Sub ChangeLicenseFileDirectory()
			_usageRecorder.RecordEvent("7d38a4b1-7e23-40f0-8fa6-a3148502423b")
		End Sub
		Public Shared Sub ChangeLicenseFileDirectory(message As String
										)
			_usageRecorder.RecordEvent("7d38a4b1-7e23-40f0-8fa6-a3148502423b", message)
		End Sub
		Public Shared Sub ChangeLicenseFileDirectory(message As String,content As String
										)
			_usageRecorder.RecordEvent("7d38a4b1-7e23-40f0-8fa6-a3148502423b", message,content)
		End Sub
		''' <summary>
		''' This is the last event of this class. It records only that the call happened, plus
		''' whatever strings the caller passes.
		''' </summary>
		Public Shared Sub CopyToClipboard()
			_usageRecorder.RecordEvent("1b7c8e6d-c30d-46d0-9272-cdc7a0908e4b")
		End Sub
		Public Shared Sub CopyToClipboard(message As String
										)
			_usageRecorder.RecordEvent("1b7c8e6d-c30d-46d0-9272-cdc7a0908e4b", message)
		End Sub
		Public Shared Sub CopyToClipboard(message As String,content As String
										)
			_usageRecorder.RecordEvent("1b7c8e6d-c30d-46d0-9272-cdc7a0908e4b", message,content)
		End Sub
	End Class
	''' <summary>
	''' This state scope has its own identifier. Several of its events share names with events in
	''' other nested classes, but none shares their identifiers.
	''' </summary>
	Public Class AddinMenu
		Implements IDisposable

		Private _state As IDisposable

		''' <summary>
		''' Enters this class's state with Nothing as the message. Each construction makes a new
		''' EnterState call, so nested or repeated constructions enter the state once per object.
		''' </summary>
		Public Sub New()
			_state = _usageRecorder.EnterState("a1fc9f0c-50d2-4697-9480-daf043b6a9e0", Nothing)
		End Sub

		Public Sub New(message As String)
			_state = _usageRecorder.EnterState("a1fc9f0c-50d2-4697-9480-daf043b6a9e0", message)
		End Sub

		''' <summary>
		''' With "Using scope As New AddinMenu()", the state is entered at the Using line, and this
		''' method runs when the block exits, whether it exits normally or by exception.
		''' </summary>
		Private Sub Dispose() Implements IDisposable.Dispose
			_state.Dispose()
		End Sub
		''' <summary>
		''' Recorded under this class's own identifier. It creates no HomeMode object, so it neither
		''' enters nor leaves the HomeMode state.
		''' </summary>
		Public Shared Sub Home()
			_usageRecorder.RecordEvent("6dbb2c92-5b71-4e10-95c6-0fe8ea2b5e18")
		End Sub
		Public Shared Sub Home(message As String
										)
			_usageRecorder.RecordEvent("6dbb2c92-5b71-4e10-95c6-0fe8ea2b5e18", message)
		End Sub
		Public Shared Sub Home(message As String,content As String
										)
			_usageRecorder.RecordEvent("6dbb2c92-5b71-4e10-95c6-0fe8ea2b5e18", message,content)
		End Sub
		''' <summary>
		''' Distinct from HomeMode.EditProfile, which uses another identifier. The two calls are
		''' counted as different events.
		''' </summary>
		Public Shared Sub EditProfile()
			_usageRecorder.RecordEvent("20c4f133-a423-4a9c-9b3d-633b2ed63d86")
		End Sub
		Public Shared Sub EditProfile(message As String
										)
			_usageRecorder.RecordEvent("20c4f133-a423-4a9c-9b3d-633b2ed63d86", message)
		End Sub
		Public Shared Sub EditProfile(message As String,content As String
										)
			_usageRecorder.RecordEvent("20c4f133-a423-4a9c-9b3d-633b2ed63d86", message,content)
		End Sub
		''' <summary>
		''' A third ActivateLicense with its own identifier, separate from those in
		''' ActivateLicenseMode and HomeMode.
		''' </summary>
		Public Shared Sub ActivateLicense()
			_usageRecorder.RecordEvent("d465b865-8a74-428e-a5b2-7615d7e2ca12")
		End Sub
		Public Shared Sub ActivateLicense(message As String
										)
			_usageRecorder.RecordEvent("d465b865-8a74-428e-a5b2-7615d7e2ca12", message)
		End Sub
		Public Shared Sub ActivateLicense(message As String,content As String
										)
			_usageRecorder.RecordEvent("d465b865-8a74-428e-a5b2-7615d7e2ca12", message,content)
		End Sub
		Public Shared Sub HelpTopics()
			_usageRecorder.RecordEvent("4b492e1b-909e-48ad-a510-204df6177a52")
		End Sub
		Public Shared Sub HelpTopics(message As String
										)
			_usageRecorder.RecordEvent("4b492e1b-909e-48ad-a510-204df6177a52", message)
		End Sub
		Public Shared Sub HelpTopics(message As String,content As String
										)
			_usageRecorder.RecordEvent("4b492e1b-909e-48ad-a510-204df6177a52", message,content)
		End Sub
		Public Shared Sub AboutObveVik()
			_usageRecorder.RecordEvent("4460740b-d9b1-4955-aaf0-e2a8a844c5ce")
		End Sub
		Public Shared Sub AboutObveVik(message As String
										)
			_usageRecorder.RecordEvent("4460740b-d9b1-4955-aaf0-e2a8a844c5ce", message)
		End Sub
		Public Shared Sub AboutObveVik(message As String,content As String
										)
			_usageRecorder.RecordEvent("4460740b-d9b1-4955-aaf0-e2a8a844c5ce", message,content)
		End Sub
		''' <summary>
		''' A point event only. Whatever the update check does happens in the caller, and this
		''' method records just the call.
		''' </summary>
		Public Shared Sub CheckForUpdates()
			_usageRecorder.RecordEvent("f6d39683-5dac-4cc8-b85c-e38d5c23cf25")
		End Sub
		Public Shared Sub CheckForUpdates(message As String
										)
			_usageRecorder.RecordEvent("f6d39683-5dac-4cc8-b85c-e38d5c23cf25", message)
		End Sub
		Public Shared Sub CheckForUpdates(message As String,content As String
										)
			_usageRecorder.RecordEvent("f6d39683-5dac-4cc8-b85c-e38d5c23cf25", message,content)
		End Sub
		''' <summary>
		''' Records an event only. The OptionsMode state is entered only by constructing an
		''' OptionsMode object, which this method does not do.
		''' </summary>
		Public Shared Sub Options()
			_usageRecorder.RecordEvent("86028b35-1aa0-45b8-a29a-abf4bcd28797")
		End Sub
		Public Shared Sub Options(message As String
										)
			_usageRecorder.RecordEvent("86028b35-1aa0-45b8-a29a-abf4bcd28797", message)
		End Sub
		Public Shared Sub Options(message As String,content As String
										)
			_usageRecorder.RecordEvent("86028b35-1aa0-45b8-a29a-abf4bcd28797", message,content)
		End Sub
	End Class
	''' <summary>
	''' This state scope's events name other scopes, but each event is only a RecordEvent call and
	''' never constructs the class it names.
	''' </summary>
	Public Class HomeMode
		Implements IDisposable

		Private _state As IDisposable

		Public Sub New()
			' Enters the state without a message. Use the string overload when the entry should
			' carry text.
			_state = _usageRecorder.EnterState("3b9ea53d-e2f8-4435-bd28-e0f93e6a3dd4", Nothing)
		End Sub

		Public Sub New(message As String)
			_state = _usageRecorder.EnterState("3b9ea53d-e2f8-4435-bd28-e0f93e6a3dd4", message)
		End Sub

		Private Sub Dispose() Implements IDisposable.Dispose
			_state.Dispose()
		End Sub
		''' <summary>
		''' Records an event and does not construct PropertiesMode. A caller that also wants the
		''' PropertiesMode state must create that object and keep it until the state should end.
		''' </summary>
		Public Shared Sub EnterPropertiesMode()
			_usageRecorder.RecordEvent("51425e5c-39ba-4c10-8fa1-d6c48490773f")
		End Sub
		Public Shared Sub EnterPropertiesMode(message As String
										)
			_usageRecorder.RecordEvent("51425e5c-39ba-4c10-8fa1-d6c48490773f", message)
		End Sub
		Public Shared Sub EnterPropertiesMode(message As String,content As String
										)
			_usageRecorder.RecordEvent("51425e5c-39ba-4c10-8fa1-d6c48490773f", message,content)
		End Sub
		Public Shared Sub EditProfile()
			_usageRecorder.RecordEvent("d72238ff-cc43-41e3-9aa7-0228f6cc4f53")
		End Sub
		Public Shared Sub EditProfile(message As String
										)
			_usageRecorder.RecordEvent("d72238ff-cc43-41e3-9aa7-0228f6cc4f53", message)
		End Sub
		Public Shared Sub EditProfile(message As String,content As String
										)
			_usageRecorder.RecordEvent("d72238ff-cc43-41e3-9aa7-0228f6cc4f53", message,content)
		End Sub
		Public Shared Sub OpenProfile()
			_usageRecorder.RecordEvent("89bf92b2-021b-445b-9cad-7ff880f60631")
		End Sub
		Public Shared Sub OpenProfile(message As String
										)
			_usageRecorder.RecordEvent("89bf92b2-021b-445b-9cad-7ff880f60631", message)
		End Sub
		Public Shared Sub OpenProfile(message As String,content As String
										)
			_usageRecorder.RecordEvent("89bf92b2-021b-445b-9cad-7ff880f60631", message,content)
		End Sub
		''' <summary>
		''' Uses yet another ActivateLicense identifier. Only the class used at the call site
		''' decides which of the three events is recorded.
		''' </summary>
		Public Shared Sub ActivateLicense()
			_usageRecorder.RecordEvent("b3e36144-9ebc-4208-ade8-d1fbfc546772")
		End Sub
		Public Shared Sub ActivateLicense(message As String
										)
			_usageRecorder.RecordEvent("b3e36144-9ebc-4208-ade8-d1fbfc546772", message)
		End Sub
		Public Shared Sub ActivateLicense(message As String,content As String
										)
			_usageRecorder.RecordEvent("b3e36144-9ebc-4208-ade8-d1fbfc546772", message,content)
		End Sub
		''' <summary>
		''' As with EnterPropertiesMode, this records the request only. The ProfileWizardMode state
		''' starts when a ProfileWizardMode object is constructed.
		''' </summary>
		Public Shared Sub EnterProfileWizardMode()
			_usageRecorder.RecordEvent("e92bf023-c160-4aae-913c-3f86331b0d99")
		End Sub
		Public Shared Sub EnterProfileWizardMode(message As String
										)
			_usageRecorder.RecordEvent("e92bf023-c160-4aae-913c-3f86331b0d99", message)
		End Sub
		Public Shared Sub EnterProfileWizardMode(message As String,content As String
										)
			_usageRecorder.RecordEvent("e92bf023-c160-4aae-913c-3f86331b0d99", message,content)
		End Sub
		''' <summary>
		''' Records an event and leaves the OptionsMode state untouched. Entering that state still
		''' takes a separate New OptionsMode.
		''' </summary>
		Public Shared Sub EnterOptionsMode()
			_usageRecorder.RecordEvent("130c29d2-7dd7-4480-a095-46a2cd17e90c")
		End Sub
		Public Shared Sub EnterOptionsMode(message As String
										)
			_usageRecorder.RecordEvent("130c29d2-7dd7-4480-a095-46a2cd17e90c", message)
		End Sub
		Public Shared Sub EnterOptionsMode(message As String,content As String
										)
			_usageRecorder.RecordEvent("130c29d2-7dd7-4480-a095-46a2cd17e90c", message,content)
		End Sub
	End Class
	''' <summary>
	''' The events below can be recorded while a PropertiesMode object is alive or at any other
	''' time. The recorder receives no link between them from this code.
	''' </summary>
	Public Class PropertiesMode
		Implements IDisposable

		Private _state As IDisposable

		Public Sub New()
			_state = _usageRecorder.EnterState("4f153c86-e15e-4747-be0e-f04689cd38b3", Nothing)
		End Sub

		Public Sub New(message As String)
			_state = _usageRecorder.EnterState("4f153c86-e15e-4747-be0e-f04689cd38b3", message)
		End Sub

		Private Sub Dispose() Implements IDisposable.Dispose
			_state.Dispose()
		End Sub
		''' <summary>
		''' Apply and Cancel have separate identifiers, and this Cancel differs from
		''' IncludeDrawingsDialog.Cancel. A cancel here and a cancel in that dialog stay
		''' distinguishable.
		''' </summary>
		Public Shared Sub Apply()
			_usageRecorder.RecordEvent("8b69998e-ccde-4ec6-908a-3aaadb9738c0")
		End Sub
		Public Shared Sub Apply(message As String
										)
			_usageRecorder.RecordEvent("8b69998e-ccde-4ec6-908a-3aaadb9738c0", message)
		End Sub
		Public Shared Sub Apply(message As String,content As String
										)
			_usageRecorder.RecordEvent("8b69998e-ccde-4ec6-908a-3aaadb9738c0", message,content)
		End Sub
		Public Shared Sub Cancel()
			_usageRecorder.RecordEvent("1d31744a-0a35-4f0d-b9c0-edd03fc433d7")
		End Sub
		Public Shared Sub Cancel(message As String
										)
			_usageRecorder.RecordEvent("1d31744a-0a35-4f0d-b9c0-edd03fc433d7", message)
		End Sub
		Public Shared Sub Cancel(message As String,content As String
										)
			_usageRecorder.RecordEvent("1d31744a-0a35-4f0d-b9c0-edd03fc433d7", message,content)
		End Sub
		''' <summary>
		''' Like every event method, this forwards its strings unchanged, so any selection details
		''' must be packed into message or content by the caller.
		''' </summary>
		Public Shared Sub SolidWorksSelection()
			_usageRecorder.RecordEvent("ef4e579a-0b7f-4aef-8515-84446fd79eec")
		End Sub
		Public Shared Sub SolidWorksSelection(message As String
										)
			_usageRecorder.RecordEvent("ef4e579a-0b7f-4aef-8515-84446fd79eec", message)
		End Sub
		Public Shared Sub SolidWorksSelection(message As String,content As String
										)
			_usageRecorder.RecordEvent("ef4e579a-0b7f-4aef-8515-84446fd79eec", message,content)
		End Sub
		''' <summary>
		''' A point event only. It enters or leaves no state when the active document changes.
		''' </summary>
		Public Shared Sub ActiveDocumentChanged()
			_usageRecorder.RecordEvent("a73e7395-295c-4673-913e-9cadf0d5267b")
		End Sub
		Public Shared Sub ActiveDocumentChanged(message As String
										)
			_usageRecorder.RecordEvent("a73e7395-295c-4673-913e-9cadf0d5267b", message)
		End Sub
		Public Shared Sub ActiveDocumentChanged(message As String,content As String
										)
			_usageRecorder.RecordEvent("a73e7395-295c-4673-913e-9cadf0d5267b", message,content)
		End Sub
		Public Shared Sub ShowModel()
			_usageRecorder.RecordEvent("00adf154-4df5-4cfc-8cb1-aa447711bb83")
		End Sub
		Public Shared Sub ShowModel(message As String
										)
			_usageRecorder.RecordEvent("00adf154-4df5-4cfc-8cb1-aa447711bb83", message)
		End Sub
		Public Shared Sub ShowModel(message As String,content As String
										)
			_usageRecorder.RecordEvent("00adf154-4df5-4cfc-8cb1-aa447711bb83", message,content)
		End Sub
		Public Shared Sub ShowHybrid()
			_usageRecorder.RecordEvent("57781739-9c48-4de7-acea-f839609bf7a2")
		End Sub
		Public Shared Sub ShowHybrid(message As String
										)
			_usageRecorder.RecordEvent("57781739-9c48-4de7-acea-f839609bf7a2", message)
		End Sub
		Public Shared Sub ShowHybrid(message As String,content As String
										)
			_usageRecorder.RecordEvent("57781739-9c48-4de7-acea-f839609bf7a2", message,content)
		End Sub
		''' <summary>
		''' ProfileSaved uses an identifier distinct from
		''' ShowAllPropertiesUserInterface.SaveProfile, so the two record different events.
		''' </summary>
		Public Shared Sub ProfileSaved()
			_usageRecorder.RecordEvent("45d199ae-16f8-4e57-bc41-f904f8a330d4")
		End Sub
		Public Shared Sub ProfileSaved(message As String
										)
			_usageRecorder.RecordEvent("45d199ae-16f8-4e57-bc41-f904f8a330d4", message)
		End Sub
		Public Shared Sub ProfileSaved(message As String,content As String
										)
			_usageRecorder.RecordEvent("45d199ae-16f8-4e57-bc41-f904f8a330d4", message,content)
		End Sub
		''' <summary>
		''' The last event of PropertiesMode, with the same three-overload pattern and one shared
		''' identifier.
		''' </summary>
		Public Shared Sub ShowConfiguration()
			_usageRecorder.RecordEvent("af805d4a-d4df-4dc4-83a4-05f8cbadb2df")
		End Sub
		Public Shared Sub ShowConfiguration(message As String
										)
			_usageRecorder.RecordEvent("af805d4a-d4df-4dc4-83a4-05f8cbadb2df", message)
		End Sub
		Public Shared Sub ShowConfiguration(message As String,content As String
										)
			_usageRecorder.RecordEvent("af805d4a-d4df-4dc4-83a4-05f8cbadb2df", message,content)
		End Sub
	End Class
	''' <summary>
	''' Inside ObveVik6, an unqualified Application resolves to this nested class rather than to
	''' System.Windows.Forms.Application. Code elsewhere reaches this class as
	''' ObveVik6.Application.
	''' </summary>
	Public Class Application
		Implements IDisposable

		''' <summary>
		''' The same token ownership as in the other scope classes. It is set once per construction
		''' and released only through the IDisposable implementation below.
		''' </summary>
		Private _state As IDisposable

		Public Sub New()
			_state = _usageRecorder.EnterState("5649d5d9-a6ad-405e-af3d-4aa50c1f085d", Nothing)
		End Sub

		Public Sub New(message As String)
			_state = _usageRecorder.EnterState("5649d5d9-a6ad-405e-af3d-4aa50c1f085d", message)
		End Sub

		''' <summary>
		''' Reachable only through IDisposable, as in every scope class here. A "Using app As New
		''' ObveVik6.Application()" block is the direct way to bracket the state.
		''' </summary>
		Private Sub Dispose() Implements IDisposable.Dispose
			_state.Dispose()
		End Sub
		''' <summary>
		''' Startup and Shutdown are events, not the state this class enters. Recording them opens
		''' or closes no session, because BeginSession and EndSession on ObveVik6 do that.
		''' </summary>
		Public Shared Sub Startup()
			_usageRecorder.RecordEvent("eeb3ec34-728d-4556-bb51-09096817ecad")
		End Sub
		Public Shared Sub Startup(message As String
										)
			_usageRecorder.RecordEvent("eeb3ec34-728d-4556-bb51-09096817ecad", message)
		End Sub
		Public Shared Sub Startup(message As String,content As String
										)
			_usageRecorder.RecordEvent("eeb3ec34-728d-4556-bb51-09096817ecad", message,content)
		End Sub
		Public Shared Sub Shutdown()
			_usageRecorder.RecordEvent("2066c911-4ba1-4d6d-8a90-4d921453b596")
		End Sub
		Public Shared Sub Shutdown(message As String
										)
			_usageRecorder.RecordEvent("2066c911-4ba1-4d6d-8a90-4d921453b596", message)
		End Sub
		Public Shared Sub Shutdown(message As String,content As String
										)
			_usageRecorder.RecordEvent("2066c911-4ba1-4d6d-8a90-4d921453b596", message,content)
		End Sub
		''' <summary>
		''' OpenProfile, ProfileOpened and OpenProfileCancelled each have their own identifier. The
		''' same flow can be recorded as a request followed by either outcome, and nothing here
		''' enforces that order.
		''' </summary>
		Public Shared Sub OpenProfile()
			_usageRecorder.RecordEvent("4a0ea48a-7473-4d00-9891-95822e02da63")
		End Sub
		Public Shared Sub OpenProfile(message As String
										)
			_usageRecorder.RecordEvent("4a0ea48a-7473-4d00-9891-95822e02da63", message)
		End Sub
		Public Shared Sub OpenProfile(message As String,content As String
										)
			_usageRecorder.RecordEvent("4a0ea48a-7473-4d00-9891-95822e02da63", message,content)
		End Sub
		''' <summary>
		''' Distinct from HomeMode.OpenProfile and from this class's OpenProfile. The name alone
		''' does not make two events the same.
		''' </summary>
		Public Shared Sub ProfileOpened()
			_usageRecorder.RecordEvent("b3b77dc0-1319-48be-af4b-f8c951d78f53")
		End Sub
		Public Shared Sub ProfileOpened(message As String
										)
			_usageRecorder.RecordEvent("b3b77dc0-1319-48be-af4b-f8c951d78f53", message)
		End Sub
		Public Shared Sub ProfileOpened(message As String,content As String
										)
			_usageRecorder.RecordEvent("b3b77dc0-1319-48be-af4b-f8c951d78f53", message,content)
		End Sub
		Public Shared Sub OpenProfileCancelled()
			_usageRecorder.RecordEvent("46222b8b-1526-4897-9412-2f6b6af67ea4")
		End Sub
		Public Shared Sub OpenProfileCancelled(message As String
										)
			_usageRecorder.RecordEvent("46222b8b-1526-4897-9412-2f6b6af67ea4", message)
		End Sub
		Public Shared Sub OpenProfileCancelled(message As String,content As String
										)
			_usageRecorder.RecordEvent("46222b8b-1526-4897-9412-2f6b6af67ea4", message,content)
		End Sub
		''' <summary>
		''' A point event. It does not construct the Profile class, whose state is entered
		''' separately.
		''' </summary>
		Public Shared Sub ProfileActivated()
			_usageRecorder.RecordEvent("f0a626cc-2589-4ed0-a96b-e9cab58a96da")
		End Sub
		Public Shared Sub ProfileActivated(message As String
										)
			_usageRecorder.RecordEvent("f0a626cc-2589-4ed0-a96b-e9cab58a96da", message)
		End Sub
		Public Shared Sub ProfileActivated(message As String,content As String
										)
			_usageRecorder.RecordEvent("f0a626cc-2589-4ed0-a96b-e9cab58a96da", message,content)
		End Sub
		''' <summary>
		''' The last Application event, with one identifier shared by its three overloads.
		''' </summary>
		Public Shared Sub ProfileReloaded()
			_usageRecorder.RecordEvent("961c9b85-964f-402e-b87c-a1747548e243")
		End Sub
		Public Shared Sub ProfileReloaded(message As String
										)
			_usageRecorder.RecordEvent("961c9b85-964f-402e-b87c-a1747548e243", message)
		End Sub
		Public Shared Sub ProfileReloaded(message As String,content As String
										)
			_usageRecorder.RecordEvent("961c9b85-964f-402e-b87c-a1747548e243", message,content)
		End Sub
	End Class
	''' <summary>
	''' A pure state scope with no events. Constructing it enters the state, disposing it disposes
	''' the token, and nothing else is recorded through it.
	''' </summary>
	Public Class DocumentManagerMode
		Implements IDisposable

		Private _state As IDisposable

		Public Sub New()
			_state = _usageRecorder.EnterState("fd45d153-e668-41ba-a428-09606fb02f04", Nothing)
		End Sub

		Public Sub New(message As String)
			_state = _usageRecorder.EnterState("fd45d153-e668-41ba-a428-09606fb02f04", message)
		End Sub

		Private Sub Dispose() Implements IDisposable.Dispose
			_state.Dispose()
		End Sub
	End Class
	''' <summary>
	''' TableAttached and TableDetached are separate states with separate identifiers. Entering one
	''' does not leave the other, so any exclusivity between them is up to the callers.
	''' </summary>
	Public Class TableAttached
		Implements IDisposable

		Private _state As IDisposable

		Public Sub New()
			_state = _usageRecorder.EnterState("82677f40-10a7-4935-9711-972e2819342e", Nothing)
		End Sub

		Public Sub New(message As String)
			_state = _usageRecorder.EnterState("82677f40-10a7-4935-9711-972e2819342e", message)
		End Sub

		Private Sub Dispose() Implements IDisposable.Dispose
			_state.Dispose()
		End Sub
	End Class
	''' <summary>
	''' The same structure as TableAttached under its own identifier. Disposing a TableAttached
	''' object does not enter this state.
	''' </summary>
	Public Class TableDetached
		Implements IDisposable

		Private _state As IDisposable

		Public Sub New()
			_state = _usageRecorder.EnterState("752fe2c6-bc68-4013-9e1c-faa5ed2cab5a", Nothing)
		End Sub

		Public Sub New(message As String)
			_state = _usageRecorder.EnterState("752fe2c6-bc68-4013-9e1c-faa5ed2cab5a", message)
		End Sub

		Private Sub Dispose() Implements IDisposable.Dispose
			_state.Dispose()
		End Sub
	End Class
	''' <summary>
	''' Another event-free scope. The state lasts exactly as long as the object's owner waits to
	''' dispose it.
	''' </summary>
	Public Class TableVisible
		Implements IDisposable

		Private _state As IDisposable

		Public Sub New()
			_state = _usageRecorder.EnterState("81cb2c8f-f954-446c-a1ac-8dc838312e50", Nothing)
		End Sub

		Public Sub New(message As String)
			_state = _usageRecorder.EnterState("81cb2c8f-f954-446c-a1ac-8dc838312e50", message)
		End Sub

		Private Sub Dispose() Implements IDisposable.Dispose
			_state.Dispose()
		End Sub
	End Class
	''' <summary>
	''' Only the constructors and Dispose exist here, so any details about the reading must travel
	''' in the constructor's message string.
	''' </summary>
	Public Class DocumentReader
		Implements IDisposable

		Private _state As IDisposable

		Public Sub New()
			_state = _usageRecorder.EnterState("c95bab94-b614-4b5d-b963-9b52e91fe571", Nothing)
		End Sub

		Public Sub New(message As String)
			_state = _usageRecorder.EnterState("c95bab94-b614-4b5d-b963-9b52e91fe571", message)
		End Sub

		Private Sub Dispose() Implements IDisposable.Dispose
			_state.Dispose()
		End Sub
	End Class
	''' <summary>
	''' The wizard's state is this object's lifetime. Its button and page events are shared methods,
	''' so they record nothing about which wizard instance was open.
	''' </summary>
	Public Class ProfileWizardMode
		Implements IDisposable

		Private _state As IDisposable

		Public Sub New()
			_state = _usageRecorder.EnterState("2753ac60-13d6-43a4-9358-9fbcc92cd443", Nothing)
		End Sub

		Public Sub New(message As String)
			_state = _usageRecorder.EnterState("2753ac60-13d6-43a4-9358-9fbcc92cd443", message)
		End Sub

		Private Sub Dispose() Implements IDisposable.Dispose
			_state.Dispose()
		End Sub
		''' <summary>
		''' OkClicked and CancelClicked use separate identifiers. Neither of them disposes the
		''' ProfileWizardMode object, so the caller still has to end the state.
		''' </summary>
		Public Shared Sub OkClicked()
			_usageRecorder.RecordEvent("ea297f44-52d0-4e9b-8155-4eece7f28e16")
		End Sub
		Public Shared Sub OkClicked(message As String
										)
			_usageRecorder.RecordEvent("ea297f44-52d0-4e9b-8155-4eece7f28e16", message)
		End Sub
		Public Shared Sub OkClicked(message As String,content As String
										)
			_usageRecorder.RecordEvent("ea297f44-52d0-4e9b-8155-4eece7f28e16", message,content)
		End Sub
		Public Shared Sub CancelClicked()
			_usageRecorder.RecordEvent("810fba1b-8f14-4257-a034-87a8d36cb98a")
		End Sub
		Public Shared Sub CancelClicked(message As String
										)
			_usageRecorder.RecordEvent("810fba1b-8f14-4257-a034-87a8d36cb98a", message)
		End Sub
		Public Shared Sub CancelClicked(message As String,content As String
										)
			_usageRecorder.RecordEvent("810fba1b-8f14-4257-a034-87a8d36cb98a", message,content)
		End Sub
		''' <summary>
		''' The brackets are needed because Next is a Visual Basic keyword, and this declaration
		''' uses it as a method name.
		''' </summary>
		Public Shared Sub [Next]()
			_usageRecorder.RecordEvent("5aed1383-7c99-4ef9-a910-eced28fd9e01")
		End Sub
		Public Shared Sub [Next](message As String
										)
			_usageRecorder.RecordEvent("5aed1383-7c99-4ef9-a910-eced28fd9e01", message)
		End Sub
		Public Shared Sub [Next](message As String,content As String
										)
			_usageRecorder.RecordEvent("5aed1383-7c99-4ef9-a910-eced28fd9e01", message,content)
		End Sub
		''' <summary>
		''' Previous has its own identifier, distinct from [Next], so moves in each direction are
		''' counted apart.
		''' </summary>
		Public Shared Sub Previous()
			_usageRecorder.RecordEvent("d2635ba7-2b69-4465-9b7a-a9d70bfe5c0b")
		End Sub
		Public Shared Sub Previous(message As String
										)
			_usageRecorder.RecordEvent("d2635ba7-2b69-4465-9b7a-a9d70bfe5c0b", message)
		End Sub
		Public Shared Sub Previous(message As String,content As String
										)
			_usageRecorder.RecordEvent("d2635ba7-2b69-4465-9b7a-a9d70bfe5c0b", message,content)
		End Sub
		''' <summary>
		''' The last wizard event. Page details reach the recorder only through the optional
		''' strings.
		''' </summary>
		Public Shared Sub PageActivated()
			_usageRecorder.RecordEvent("a1e6fcc5-7900-4100-9d2a-02e398b90b92")
		End Sub
		Public Shared Sub PageActivated(message As String
										)
			_usageRecorder.RecordEvent("a1e6fcc5-7900-4100-9d2a-02e398b90b92", message)
		End Sub
		Public Shared Sub PageActivated(message As String,content As String
										)
			_usageRecorder.RecordEvent("a1e6fcc5-7900-4100-9d2a-02e398b90b92", message,content)
		End Sub
	End Class
	''' <summary>
	''' A state scope whose events cover tab, command, item and column actions, each under its own
	''' identifier.
	''' </summary>
	Public Class TableViewTab
		Implements IDisposable

		Private _state As IDisposable

		Public Sub New()
			_state = _usageRecorder.EnterState("49340eb5-2f66-48cc-8937-5783ca7e5378", Nothing)
		End Sub

		Public Sub New(message As String)
			_state = _usageRecorder.EnterState("49340eb5-2f66-48cc-8937-5783ca7e5378", message)
		End Sub

		Private Sub Dispose() Implements IDisposable.Dispose
			_state.Dispose()
		End Sub
		''' <summary>
		''' Records an event only and does not construct TableViewTab. A tab's state starts with New
		''' TableViewTab.
		''' </summary>
		Public Shared Sub TabActivated()
			_usageRecorder.RecordEvent("fc3b7ee0-6472-4450-b3f2-1a59e4e7271d")
		End Sub
		Public Shared Sub TabActivated(message As String
										)
			_usageRecorder.RecordEvent("fc3b7ee0-6472-4450-b3f2-1a59e4e7271d", message)
		End Sub
		Public Shared Sub TabActivated(message As String,content As String
										)
			_usageRecorder.RecordEvent("fc3b7ee0-6472-4450-b3f2-1a59e4e7271d", message,content)
		End Sub
		Public Shared Sub CommandExecuted()
			_usageRecorder.RecordEvent("b57d4808-96d9-4597-a2b8-a29f9129f9ed")
		End Sub
		Public Shared Sub CommandExecuted(message As String
										)
			_usageRecorder.RecordEvent("b57d4808-96d9-4597-a2b8-a29f9129f9ed", message)
		End Sub
		Public Shared Sub CommandExecuted(message As String,content As String
										)
			_usageRecorder.RecordEvent("b57d4808-96d9-4597-a2b8-a29f9129f9ed", message,content)
		End Sub
		Public Shared Sub ItemSelected()
			_usageRecorder.RecordEvent("74060570-f30a-47e2-bc8b-3b682a28e60c")
		End Sub
		Public Shared Sub ItemSelected(message As String
										)
			_usageRecorder.RecordEvent("74060570-f30a-47e2-bc8b-3b682a28e60c", message)
		End Sub
		Public Shared Sub ItemSelected(message As String,content As String
										)
			_usageRecorder.RecordEvent("74060570-f30a-47e2-bc8b-3b682a28e60c", message,content)
		End Sub
		''' <summary>
		''' The last TableViewTab event, with the same three-overload pattern as the others.
		''' </summary>
		Public Shared Sub ColumnSorted()
			_usageRecorder.RecordEvent("26c58fb0-bc93-4ea6-9af2-f624c74e9c91")
		End Sub
		Public Shared Sub ColumnSorted(message As String
										)
			_usageRecorder.RecordEvent("26c58fb0-bc93-4ea6-9af2-f624c74e9c91", message)
		End Sub
		Public Shared Sub ColumnSorted(message As String,content As String
										)
			_usageRecorder.RecordEvent("26c58fb0-bc93-4ea6-9af2-f624c74e9c91", message,content)
		End Sub
	End Class
	''' <summary>
	''' An event-free scope with its own identifier. Entering it is independent of
	''' TableUserInterface and ShowAllPropertiesUserInterface.
	''' </summary>
	Public Class ProfileUserInterface
		Implements IDisposable

		Private _state As IDisposable

		Public Sub New()
			_state = _usageRecorder.EnterState("e9b5e58f-22dc-441c-a1d8-62041d8d8898", Nothing)
		End Sub

		Public Sub New(message As String)
			_state = _usageRecorder.EnterState("e9b5e58f-22dc-441c-a1d8-62041d8d8898", message)
		End Sub

		Private Sub Dispose() Implements IDisposable.Dispose
			_state.Dispose()
		End Sub
	End Class
	''' <summary>
	''' A state scope with two events. Their identifiers differ from PropertiesMode.ProfileSaved and
	''' from each other.
	''' </summary>
	Public Class ShowAllPropertiesUserInterface
		Implements IDisposable

		Private _state As IDisposable

		Public Sub New()
			_state = _usageRecorder.EnterState("19804aab-50cd-4629-8822-b24afb397f09", Nothing)
		End Sub

		Public Sub New(message As String)
			_state = _usageRecorder.EnterState("19804aab-50cd-4629-8822-b24afb397f09", message)
		End Sub

		Private Sub Dispose() Implements IDisposable.Dispose
			_state.Dispose()
		End Sub
		''' <summary>
		''' A point event. The recorder receives only the identifier and the optional strings, not
		''' the property being added.
		''' </summary>
		Public Shared Sub AddToProfile()
			_usageRecorder.RecordEvent("e08b690b-d887-4367-93ae-698e390a67b8")
		End Sub
		Public Shared Sub AddToProfile(message As String
										)
			_usageRecorder.RecordEvent("e08b690b-d887-4367-93ae-698e390a67b8", message)
		End Sub
		Public Shared Sub AddToProfile(message As String,content As String
										)
			_usageRecorder.RecordEvent("e08b690b-d887-4367-93ae-698e390a67b8", message,content)
		End Sub
		''' <summary>
		''' Records the save request and does not dispose this scope, so the state continues until
		''' its owner disposes it.
		''' </summary>
		Public Shared Sub SaveProfile()
			_usageRecorder.RecordEvent("691f6c04-ecc6-4af9-8977-5c2d752eb0d7")
		End Sub
		Public Shared Sub SaveProfile(message As String
										)
			_usageRecorder.RecordEvent("691f6c04-ecc6-4af9-8977-5c2d752eb0d7", message)
		End Sub
		Public Shared Sub SaveProfile(message As String,content As String
										)
			_usageRecorder.RecordEvent("691f6c04-ecc6-4af9-8977-5c2d752eb0d7", message,content)
		End Sub
	End Class
	''' <summary>
	''' The dialog's state spans the object's lifetime. Ok and Cancel below only record the button
	''' choice.
	''' </summary>
	Public Class IncludeDrawingsDialog
		Implements IDisposable

		Private _state As IDisposable

		Public Sub New()
			_state = _usageRecorder.EnterState("d1a8b1af-6fb8-42bd-8a55-913902258ca5", Nothing)
		End Sub

		Public Sub New(message As String)
			_state = _usageRecorder.EnterState("d1a8b1af-6fb8-42bd-8a55-913902258ca5", message)
		End Sub

		Private Sub Dispose() Implements IDisposable.Dispose
			_state.Dispose()
		End Sub
		''' <summary>
		''' Ok and Cancel use separate identifiers, and this Cancel is distinct from
		''' PropertiesMode.Cancel.
		''' </summary>
		Public Shared Sub Ok()
			_usageRecorder.RecordEvent("5eeb282d-7502-485c-90ab-bf2b0611f0f5")
		End Sub
		Public Shared Sub Ok(message As String
										)
			_usageRecorder.RecordEvent("5eeb282d-7502-485c-90ab-bf2b0611f0f5", message)
		End Sub
		Public Shared Sub Ok(message As String,content As String
										)
			_usageRecorder.RecordEvent("5eeb282d-7502-485c-90ab-bf2b0611f0f5", message,content)
		End Sub
		Public Shared Sub Cancel()
			_usageRecorder.RecordEvent("d6e7616e-8dfc-46ac-9ccb-023d094c9b68")
		End Sub
		Public Shared Sub Cancel(message As String
										)
			_usageRecorder.RecordEvent("d6e7616e-8dfc-46ac-9ccb-023d094c9b68", message)
		End Sub
		Public Shared Sub Cancel(message As String,content As String
										)
			_usageRecorder.RecordEvent("d6e7616e-8dfc-46ac-9ccb-023d094c9b68", message,content)
		End Sub
	End Class
	''' <summary>
	''' An event-free scope, separate from TableViewTab and the Table* attach and visibility states.
	''' </summary>
	Public Class TableUserInterface
		Implements IDisposable

		Private _state As IDisposable

		Public Sub New()
			_state = _usageRecorder.EnterState("93071abb-b8bf-4480-8e74-61e59ceb36c6", Nothing)
		End Sub

		Public Sub New(message As String)
			_state = _usageRecorder.EnterState("93071abb-b8bf-4480-8e74-61e59ceb36c6", message)
		End Sub

		Private Sub Dispose() Implements IDisposable.Dispose
			_state.Dispose()
		End Sub
	End Class
	''' <summary>
	''' SolidWorksAddIn, StandaloneApplication and CommandLineApplication are independent scopes.
	''' Nothing here stops two of them from being open at once.
	''' </summary>
	Public Class SolidWorksAddIn
		Implements IDisposable

		Private _state As IDisposable

		Public Sub New()
			_state = _usageRecorder.EnterState("57103740-7fb6-4469-bade-ae5f4996a35e", Nothing)
		End Sub

		Public Sub New(message As String)
			_state = _usageRecorder.EnterState("57103740-7fb6-4469-bade-ae5f4996a35e", message)
		End Sub

		Private Sub Dispose() Implements IDisposable.Dispose
			_state.Dispose()
		End Sub
	End Class
	''' <summary>
	''' The same constructor-and-Dispose structure under its own identifier. Constructing it has no
	''' effect on a SolidWorksAddIn object.
	''' </summary>
	Public Class StandaloneApplication
		Implements IDisposable

		Private _state As IDisposable

		Public Sub New()
			_state = _usageRecorder.EnterState("dfd03162-2109-4651-aee1-b2b43757036e", Nothing)
		End Sub

		Public Sub New(message As String)
			_state = _usageRecorder.EnterState("dfd03162-2109-4651-aee1-b2b43757036e", message)
		End Sub

		Private Sub Dispose() Implements IDisposable.Dispose
			_state.Dispose()
		End Sub
	End Class
	''' <summary>
	''' The last of the three entry-style scopes. Like the others, it is entered by New and ended
	''' only through IDisposable.
	''' </summary>
	Public Class CommandLineApplication
		Implements IDisposable

		Private _state As IDisposable

		Public Sub New()
			_state = _usageRecorder.EnterState("6ef189a0-24e9-462d-beb5-6418bf9f9929", Nothing)
		End Sub

		Public Sub New(message As String)
			_state = _usageRecorder.EnterState("6ef189a0-24e9-462d-beb5-6418bf9f9929", message)
		End Sub

		Private Sub Dispose() Implements IDisposable.Dispose
			_state.Dispose()
		End Sub
	End Class
	''' <summary>
	''' ActivityService, WorkflowActivity and ActivityServiceTask are unrelated to each other in
	''' this code. When nested with Using blocks, the inner scope's Dispose runs before the outer
	''' one's.
	''' </summary>
	Public Class ActivityService
		Implements IDisposable

		Private _state As IDisposable

		Public Sub New()
			_state = _usageRecorder.EnterState("d31e5c58-c3bc-4198-90c4-7f464a522d26", Nothing)
		End Sub

		Public Sub New(message As String)
			_state = _usageRecorder.EnterState("d31e5c58-c3bc-4198-90c4-7f464a522d26", message)
		End Sub

		Private Sub Dispose() Implements IDisposable.Dispose
			_state.Dispose()
		End Sub
	End Class
	''' <summary>
	''' An event-free scope with its own identifier. Any relation to ActivityService exists only in
	''' how callers nest them.
	''' </summary>
	Public Class WorkflowActivity
		Implements IDisposable

		Private _state As IDisposable

		Public Sub New()
			_state = _usageRecorder.EnterState("ecda9cce-7e33-4ce8-b7b3-5f3d99a21876", Nothing)
		End Sub

		Public Sub New(message As String)
			_state = _usageRecorder.EnterState("ecda9cce-7e33-4ce8-b7b3-5f3d99a21876", message)
		End Sub

		Private Sub Dispose() Implements IDisposable.Dispose
			_state.Dispose()
		End Sub
	End Class
	''' <summary>
	''' Entered and ended like the other scopes. Each object disposes only the token it received
	''' itself.
	''' </summary>
	Public Class ActivityServiceTask
		Implements IDisposable

		Private _state As IDisposable

		Public Sub New()
			_state = _usageRecorder.EnterState("df0b42b2-498f-4fa4-a0fa-9adfb3357b83", Nothing)
		End Sub

		Public Sub New(message As String)
			_state = _usageRecorder.EnterState("df0b42b2-498f-4fa4-a0fa-9adfb3357b83", message)
		End Sub

		Private Sub Dispose() Implements IDisposable.Dispose
			_state.Dispose()
		End Sub
	End Class
	''' <summary>
	''' A state scope with four events. ActivitySections and NoActivitySections have separate
	''' identifiers, so either outcome can be recorded apart.
	''' </summary>
	Public Class Profile
		Implements IDisposable

		Private _state As IDisposable

		Public Sub New()
			_state = _usageRecorder.EnterState("ddd3dfa6-beaa-48f0-969a-1bd7df8fd13a", Nothing)
		End Sub

		Public Sub New(message As String)
			_state = _usageRecorder.EnterState("ddd3dfa6-beaa-48f0-969a-1bd7df8fd13a", message)
		End Sub

		Private Sub Dispose() Implements IDisposable.Dispose
			_state.Dispose()
		End Sub
		''' <summary>
		''' A point event. It does not construct Profile, so it can be recorded with or without a
		''' Profile state open.
		''' </summary>
		Public Shared Sub ActivitySections()
			_usageRecorder.RecordEvent("340c1b1a-d0f4-4dc9-a0ff-2ee33d5e86a6")
		End Sub
		Public Shared Sub ActivitySections(message As String
										)
			_usageRecorder.RecordEvent("340c1b1a-d0f4-4dc9-a0ff-2ee33d5e86a6", message)
		End Sub
		Public Shared Sub ActivitySections(message As String,content As String
										)
			_usageRecorder.RecordEvent("340c1b1a-d0f4-4dc9-a0ff-2ee33d5e86a6", message,content)
		End Sub
		Public Shared Sub ActivityTypes()
			_usageRecorder.RecordEvent("7ccf3b19-f278-4476-8c73-958fff7cf5d2")
		End Sub
		Public Shared Sub ActivityTypes(message As String
										)
			_usageRecorder.RecordEvent("7ccf3b19-f278-4476-8c73-958fff7cf5d2", message)
		End Sub
		Public Shared Sub ActivityTypes(message As String,content As String
										)
			_usageRecorder.RecordEvent("7ccf3b19-f278-4476-8c73-958fff7cf5d2", message,content)
		End Sub
		Public Shared Sub ExecutedActivities()
			_usageRecorder.RecordEvent("0f8ac249-1f01-4ac0-a133-f136c5c862c4")
		End Sub
		Public Shared Sub ExecutedActivities(message As String
										)
			_usageRecorder.RecordEvent("0f8ac249-1f01-4ac0-a133-f136c5c862c4", message)
		End Sub
		Public Shared Sub ExecutedActivities(message As String,content As String
										)
			_usageRecorder.RecordEvent("0f8ac249-1f01-4ac0-a133-f136c5c862c4", message,content)
		End Sub
		''' <summary>
		''' Distinct from ActivitySections. Choosing which of the two to call is left entirely to
		''' the caller.
		''' </summary>
		Public Shared Sub NoActivitySections()
			_usageRecorder.RecordEvent("be34f7a0-5a08-4c35-b261-b36ab0925040")
		End Sub
		Public Shared Sub NoActivitySections(message As String
										)
			_usageRecorder.RecordEvent("be34f7a0-5a08-4c35-b261-b36ab0925040", message)
		End Sub
		Public Shared Sub NoActivitySections(message As String,content As String
										)
			_usageRecorder.RecordEvent("be34f7a0-5a08-4c35-b261-b36ab0925040", message,content)
		End Sub
	End Class
	''' <summary>
	''' The state for options. Its single event records a theme change, and the theme states
	''' themselves are the separate classes at the end.
	''' </summary>
	Public Class OptionsMode
		Implements IDisposable

		Private _state As IDisposable

		Public Sub New()
			_state = _usageRecorder.EnterState("22d608b5-8d65-45b2-8bb6-0d78c81e8823", Nothing)
		End Sub

		Public Sub New(message As String)
			_state = _usageRecorder.EnterState("22d608b5-8d65-45b2-8bb6-0d78c81e8823", message)
		End Sub

		Private Sub Dispose() Implements IDisposable.Dispose
			_state.Dispose()
		End Sub
		''' <summary>
		''' Records the change as an event only. To track the active theme as a state, the caller
		''' also constructs LightTheme, DarkTheme or ClassicTheme and disposes the previous one.
		''' </summary>
		Public Shared Sub ThemeWasChanged()
			_usageRecorder.RecordEvent("caf40ba4-cada-4152-82a3-b01aa6556372")
		End Sub
		Public Shared Sub ThemeWasChanged(message As String
										)
			_usageRecorder.RecordEvent("caf40ba4-cada-4152-82a3-b01aa6556372", message)
		End Sub
		Public Shared Sub ThemeWasChanged(message As String,content As String
										)
			_usageRecorder.RecordEvent("caf40ba4-cada-4152-82a3-b01aa6556372", message,content)
		End Sub
	End Class
	''' <summary>
	''' A dialog scope with outcome events. Success and Failure have separate identifiers, and
	''' neither one disposes the scope.
	''' </summary>
	Public Class SettingFileNameToSaveAsDialog
		Implements IDisposable

		Private _state As IDisposable

		Public Sub New()
			_state = _usageRecorder.EnterState("1a45a4e7-7431-4c95-9038-cb15517e40ee", Nothing)
		End Sub

		Public Sub New(message As String)
			_state = _usageRecorder.EnterState("1a45a4e7-7431-4c95-9038-cb15517e40ee", message)
		End Sub

		Private Sub Dispose() Implements IDisposable.Dispose
			_state.Dispose()
		End Sub
		Public Shared Sub Success()
			_usageRecorder.RecordEvent("baff2596-2f8b-4602-a98b-20a347eb569d")
		End Sub
		Public Shared Sub Success(message As String
										)
			_usageRecorder.RecordEvent("baff2596-2f8b-4602-a98b-20a347eb569d", message)
		End Sub
		Public Shared Sub Success(message As String,content As String
										)
			_usageRecorder.RecordEvent("baff2596-2f8b-4602-a98b-20a347eb569d", message,content)
		End Sub
		''' <summary>
		''' Recorded like Success but under its own identifier. Any failure detail reaches the
		''' recorder only through message or content.
		''' </summary>
		Public Shared Sub Failure()
			_usageRecorder.RecordEvent("df30d7bc-a734-466d-930e-e2beecdc3ca3")
		End Sub
		Public Shared Sub Failure(message As String
										)
			_usageRecorder.RecordEvent("df30d7bc-a734-466d-930e-e2beecdc3ca3", message)
		End Sub
		Public Shared Sub Failure(message As String,content As String
										)
			_usageRecorder.RecordEvent("df30d7bc-a734-466d-930e-e2beecdc3ca3", message,content)
		End Sub
		''' <summary>
		''' A point event that can be recorded before Success or Failure. No ordering between them
		''' is enforced here.
		''' </summary>
		Public Shared Sub GeneratingFileName()
			_usageRecorder.RecordEvent("96ae9971-6f73-4e62-a133-16b39918457d")
		End Sub
		Public Shared Sub GeneratingFileName(message As String
										)
			_usageRecorder.RecordEvent("96ae9971-6f73-4e62-a133-16b39918457d", message)
		End Sub
		Public Shared Sub GeneratingFileName(message As String,content As String
										)
			_usageRecorder.RecordEvent("96ae9971-6f73-4e62-a133-16b39918457d", message,content)
		End Sub
	End Class
	''' <summary>
	''' Each theme class enters its own state. Entering LightTheme does not end DarkTheme or
	''' ClassicTheme, so the caller disposes the old theme object.
	''' </summary>
	Public Class LightTheme
		Implements IDisposable

		Private _state As IDisposable

		Public Sub New()
			_state = _usageRecorder.EnterState("1f2153a0-470d-4adf-b030-bce0a28b31d4", Nothing)
		End Sub

		Public Sub New(message As String)
			_state = _usageRecorder.EnterState("1f2153a0-470d-4adf-b030-bce0a28b31d4", message)
		End Sub

		Private Sub Dispose() Implements IDisposable.Dispose
			_state.Dispose()
		End Sub
	End Class
	''' <summary>
	''' The same structure as LightTheme under a different identifier. Disposing this object ends
	''' only its own token.
	''' </summary>
	Public Class DarkTheme
		Implements IDisposable

		Private _state As IDisposable

		Public Sub New()
			_state = _usageRecorder.EnterState("f488887f-99fa-44ae-99b1-17f2422c9a3c", Nothing)
		End Sub

		Public Sub New(message As String)
			_state = _usageRecorder.EnterState("f488887f-99fa-44ae-99b1-17f2422c9a3c", message)
		End Sub

		Private Sub Dispose() Implements IDisposable.Dispose
			_state.Dispose()
		End Sub
	End Class
	''' <summary>
	''' The last theme scope. Like every class here, it is entered by construction and ended through
	''' IDisposable.
	''' </summary>
	Public Class ClassicTheme
		Implements IDisposable

		Private _state As IDisposable

		Public Sub New()
			_state = _usageRecorder.EnterState("b6f89e86-c521-46de-98e5-a498b1ddf996", Nothing)
		End Sub

		Public Sub New(message As String)
			_state = _usageRecorder.EnterState("b6f89e86-c521-46de-98e5-a498b1ddf996", message)
		End Sub

		Private Sub Dispose() Implements IDisposable.Dispose
			_state.Dispose()
		End Sub
	End Class
End Class
End Namespace
