''' <summary>
''' A dictionary of IParameterInfo objects by name. Implements IDisposable to dispose of
''' entries in the dictionary when being disposed.
''' </summary>
Public Class ParameterInfoDictionary : Implements IDisposable, IDictionary(Of String, IParameterInfo)

	''' <summary>
	''' Unlike FeatureDictionary, keys here compare case-sensitively.
	''' </summary>
	Private ReadOnly _dictionary As Dictionary(Of String, IParameterInfo) = New Dictionary(Of String, IParameterInfo)
	Private ReadOnly _ownerFeature As IFeature

	''' <summary>
	''' ownerFeature is consulted only when Item is read for a key that is missing.
	''' </summary>
	Public Sub New(ByVal ownerFeature As IFeature)
		Me._ownerFeature = ownerFeature
	End Sub

	''' <summary>
	''' Keyed by info.Name. A second info with the same name raises ArgumentException from the inner
	''' dictionary.
	''' </summary>
	Public Sub Add(info As IParameterInfo)
		If (info Is Nothing) Then
			Throw New ArgumentNullException("info")
		Else
			Me._dictionary.Add(info.Name, info)
		End If
	End Sub

	Public ReadOnly Property OwnerFeature As IFeature
		Get
			Return Me._ownerFeature
		End Get
	End Property

#Region "IDisposable Support"
	Private disposedValue As Boolean ' To detect redundant calls

	''' <summary>
	''' The dictionary owns its parameter infos: all are disposed and then cleared. disposedValue
	''' only stops a second disposal; the instance stays usable but empty.
	''' </summary>
	Protected Overridable Sub Dispose(disposing As Boolean)
		If Not Me.disposedValue Then
			If disposing Then
				' Dispose managed state (managed objects).
				For Each valueToDispose As IParameterInfo In Me.Values
					valueToDispose.Dispose()
				Next
				Me.Clear()
			End If
		End If
		Me.disposedValue = True
	End Sub

	' This code added by Visual Basic to correctly implement the disposable pattern.
	Public Sub Dispose() Implements IDisposable.Dispose
		' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
		Dispose(True)
		GC.SuppressFinalize(Me)
	End Sub
#End Region

#Region "IDictionary<,> implementation"

#Region "ICollection<KeyValuePair<String,IParameterInfo>> implementation"
	' ADD
	Public Sub Add(item As KeyValuePair(Of String, IParameterInfo)) _
	 Implements ICollection(Of KeyValuePair(Of String, IParameterInfo)).Add
		' Dictionary implements the pair-based ICollection members explicitly, so the inner
		' dictionary must be cast to reach them.
		CType(Me._dictionary, ICollection(Of KeyValuePair(Of String, IParameterInfo))).Add(item)
	End Sub

	' CONTAINS
	Public Function Contains(item As KeyValuePair(Of String, IParameterInfo)) As Boolean _
	  Implements ICollection(Of KeyValuePair(Of String, IParameterInfo)).Contains
		Return CType(Me._dictionary, ICollection(Of KeyValuePair(Of String, IParameterInfo))).Contains(item)
	End Function

	' CLEAR
	Public Sub Clear() _
	  Implements ICollection(Of KeyValuePair(Of String, IParameterInfo)).Clear
		Me._dictionary.Clear()
	End Sub

	' COPY TO
	Public Sub CopyTo(
	  array() As KeyValuePair(Of String, IParameterInfo), arrayIndex As Integer) _
	  Implements ICollection(Of KeyValuePair(Of String, IParameterInfo)).CopyTo
		CType(Me._dictionary, ICollection(Of KeyValuePair(Of String, IParameterInfo))).CopyTo(array, arrayIndex)
	End Sub

	' REMOVE
	Public Function Remove(item As KeyValuePair(Of String, IParameterInfo)) As Boolean _
	  Implements ICollection(Of KeyValuePair(Of String, IParameterInfo)).Remove
		Return CType(Me._dictionary, ICollection(Of KeyValuePair(Of String, IParameterInfo))).Remove(item)
	End Function

	' COUNT
	Public ReadOnly Property Count As Integer _
	  Implements ICollection(Of KeyValuePair(Of String, IParameterInfo)).Count
		Get
			Return CType(Me._dictionary, ICollection(Of KeyValuePair(Of String, IParameterInfo))).Count
		End Get
	End Property

	' IS READ ONLY
	Public ReadOnly Property IsReadOnly As Boolean _
	  Implements ICollection(Of KeyValuePair(Of String, IParameterInfo)).IsReadOnly
		Get
			' Always writable, even after disposal.
			Return False
		End Get
	End Property
#End Region

#Region "IDictionary(Of String, IParameterInfo) implementation"
	' ADDITION
	Public Sub Add(key As String, value As IParameterInfo) _
	  Implements IDictionary(Of String, IParameterInfo).Add
		Me._dictionary.Add(key, value)
	End Sub

	' CONTAINS KEY
	Public Function ContainsKey(key As String) As Boolean _
	  Implements IDictionary(Of String, IParameterInfo).ContainsKey
		Return Me._dictionary.ContainsKey(key)
	End Function

	' ITEM
	''' <summary>
	''' 1. If the parameter already exists in this dictionary simply return it
	''' , which applies for majority of the cases except when we read list of parameters
	''' from external file and do not want to add those parameters to the feature because
	''' they are not part of that specific COM Object.
	''' 2. If the parameter info does not yet exists, ask the owner feature to create
	''' the parameter and add it to this dictionary. This applies for majority of 
	''' cases when the parameters are read and defined in code and not from
	''' external files representing the data since the parameter info needs to be
	''' preconstructed in that case.
	''' 3. If owner feature does not allow creating the parameter throw an exception.
	''' </summary>
	Public Property Item(key As String) As IParameterInfo _
	  Implements IDictionary(Of String, IParameterInfo).Item
		Get

			' Reading Item can grow the dictionary: an unknown key makes the owner create and
			' store a new entry. Use ContainsKey or TryGetValue to probe without that side effect.
			If Me._dictionary.ContainsKey(key) Then
				Return Me._dictionary(key)
			ElseIf Me._ownerFeature.AllowsNewParameters Then
				Dim withNewParamInfo As [IParameterInfo] = Me._ownerFeature.CreateParameterInfo(key)
				' Stored under the created info's Name, not under key. If they differ, the next
				' read of key creates another info. If that Name is already present, Add raises
				' ArgumentException.
				_dictionary.Add(withNewParamInfo.Name, withNewParamInfo)
				Return withNewParamInfo
			Else
				' Reached only when the key is missing and the owner refuses new parameters.
				Throw New KeyNotFoundException($"Parameter {key} not found and feature {Me._ownerFeature.Name} does not allow creating new parameters.")
			End If

		End Get
		Set(value As IParameterInfo)
			' Adds or overwrites under key without checking that value.Name matches it, unlike
			' Add(info).
			Me._dictionary(key) = value
		End Set
	End Property

	' KEYS
	Public ReadOnly Property Keys As ICollection(Of String) _
	  Implements IDictionary(Of String, IParameterInfo).Keys
		Get
			Return Me._dictionary.Keys
		End Get
	End Property

	' REMOVE KEY
	Public Function Remove(key As String) As Boolean _
	  Implements IDictionary(Of String, IParameterInfo).Remove
		Return Me._dictionary.Remove(key)
	End Function

	' TRY GET
	Public Function TryGetValue(
	  key As String,
	  ByRef value As IParameterInfo) As Boolean _
	  Implements IDictionary(Of String, IParameterInfo).TryGetValue
		' Never creates entries, unlike the Item getter.
		Return Me._dictionary.TryGetValue(key, value)
	End Function

	' VALUES
	Public ReadOnly Property Values As ICollection(Of IParameterInfo) _
	  Implements IDictionary(Of String, IParameterInfo).Values
		Get
			Return Me._dictionary.Values
		End Get
	End Property
#End Region

#Region "IEnumerable<KeyValuePair<String,IParameterInfo>> implementation"
	Public Function GetEnumerator() As IEnumerator(Of KeyValuePair(Of String, IParameterInfo)) _
	  Implements IEnumerable(Of KeyValuePair(Of String, IParameterInfo)).GetEnumerator
		Return Me._dictionary.GetEnumerator
	End Function
#End Region

#Region "IEnumerable implementation"
	Private Function IEnumerable_GetEnumerator() As Collections.IEnumerator _
	  Implements Collections.IEnumerable.GetEnumerator
		Return CType(Me._dictionary, Collections.IEnumerable).GetEnumerator()
	End Function
#End Region

#End Region

End Class
