' Extension functions that set or clear bits of a PdmCheckInFileFlags value in place and also
' return the result.
Imports SolbeLia.Interfaces.Application

Friend Module PdmCheckInFileFlagsExtensions


    <System.Runtime.CompilerServices.Extension()>
    Public Function AddValue(ByRef flagProperties As PdmCheckInFileFlags, ByRef flagProperty As PdmCheckInFileFlags) As PdmCheckInFileFlags
        ' ByRef changes the caller's variable as well, e.g. 0b01 Or 0b10 gives 0b11.
        flagProperties = flagProperties Or flagProperty

        Return flagProperties Or flagProperty

    End Function

    <System.Runtime.CompilerServices.Extension()>
    Public Function RemoveValue(ByRef flagProperties As PdmCheckInFileFlags, ByRef flagProperty As PdmCheckInFileFlags) As PdmCheckInFileFlags
        ' And Not clears only the given bits, e.g. 0b11 with 0b01 removed leaves 0b10.
        flagProperties = flagProperties And Not flagProperty

        Return flagProperties And Not flagProperty
    End Function
End Module
