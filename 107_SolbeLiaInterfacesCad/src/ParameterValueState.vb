''' <summary>
''' First member is zero, so unassigned fields default to Uninitialized.
''' </summary>
Public Enum ParameterValueState
Uninitialized
UpToDate
ChangedByUser
Invalid 'The value is no longer valid but some forms still may want to display it. ex: recalculated values that are driven by other changing parameters - such as rebar length 
''' <summary>
''' The name the classic edit modes give a value the user set and did not commit yet.
''' </summary>
LocalValue = ChangedByUser
End Enum
