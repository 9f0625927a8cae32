''' <summary>
''' The activation state indicates the result of an Activated or Deactivated action. If there is no activation running, then returns a state of none.
''' </summary>
Public Enum ActivationState
    ''' <summary>
    ''' As the first member, None has the value 0 and is the default of an unassigned
    ''' ActivationState.
    ''' </summary>
    None
    ''' <summary>
    ''' The deactivation process ran with success.
    ''' </summary>
    Deactivated

    ''' <summary>
    ''' The activation process ran with success. A valid license file is available.
    ''' </summary>
    Activated

    ''' <summary>
    ''' A deactivation or an activation is running.
    ''' </summary>
    Busy
End Enum
