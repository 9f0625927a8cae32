' Maps SOLIDWORKS user-preference setting names and values between the swconst preference enums
' and the Document Manager units enum by rewriting name prefixes. A swconst member starting "sw"
' and a Document Manager member starting "swDm" count as the same setting when the remaining text
' matches. The shared functions are independent, and -1 marks a value with no match.
Imports swConst = SolidWorks.Interop.swconst
Imports SwDocMgr = SolidWorks.Interop.swdocumentmgr

Public Class SettingNames
    Shared Function GetAllSettingNames() As IEnumerable(Of String)
        Dim sequence = {GetType(swConst.swUserPreferenceIntegerValue_e), GetType(swConst.swUserPreferenceToggle_e), GetType(swConst.swUserPreferenceDoubleValue_e), GetType(swConst.swUserPreferenceStringValue_e)}.SelectMany(Of String)(AddressOf [Enum].GetNames)
        ' Dropping the two-character prefix gives bare setting names; a name found in more than
        ' one enum stays in the list once per enum.
        Return sequence.Select(Function(s) s.Substring(2)).OrderBy(Function(s) s)
    End Function
    Shared Function ToSwDmSettingInteger(settingEnum As Integer) As Integer
        Dim settingname = CType(settingEnum, swConst.swUserPreferenceIntegerValue_e).ToString()
        ' For example, "swFoo" becomes "swDmFoo", so the match is by name only, not by numeric
        ' value.
        settingname = "swDm" + settingname.Substring(2)
        Dim swDmValue As SwDocMgr.swDmDocumentUnitsIntegerValue_e
        If Not [Enum].TryParse(Of SwDocMgr.swDmDocumentUnitsIntegerValue_e)(settingname, swDmValue) Then
            Return -1
        End If
        Return CInt(swDmValue)
    End Function

    Shared Function GetCompatibleSwApiSettings() As IEnumerable(Of Tuple(Of String, Integer))
        Dim swDmSettings = [Enum].GetNames(GetType(SwDocMgr.swDmDocumentUnitsIntegerValue_e))

        Dim sequence = swDmSettings.Select(Function(s) "sw" + s.Substring(4))

        ' Unmatched names yield (Nothing, -1) rather than being skipped, so there is one entry per
        ' Document Manager member.
        Return sequence.[Select](Of Tuple(Of String, Integer))(Function(name)
                                                                   Dim enumvalue As swConst.swUserPreferenceIntegerValue_e
                                                                   If Not [Enum].TryParse(name, enumvalue) Then
                                                                       Return New Tuple(Of String, Integer)(Nothing, -1)
                                                                   End If
                                                                   Return New Tuple(Of String, Integer)(name.Substring(2), CInt(enumvalue))
                                                               End Function)
    End Function

    Shared Function GetCompatibleDocMgrApiSettings() As IEnumerable(Of Tuple(Of String, Integer))
        Dim swDmSettings = [Enum].GetNames(GetType(SwDocMgr.swDmDocumentUnitsIntegerValue_e))

        Dim swSettings = swDmSettings.Select(Function(s) "sw" + s.Substring(4))

        Dim startValues = [Enum].GetValues(GetType(SwDocMgr.swDmDocumentUnitsIntegerValue_e)).Cast(Of Integer)()

        ' GetNames and GetValues list members in the same order, so Zip pairs each name with its
        ' own Document Manager value, with no check against swconst.
        Return swSettings.Zip(Of Integer, Tuple(Of String, Integer))(startValues, Function(name, value) New Tuple(Of String, Integer)(name.Substring(2), value))
    End Function
End Class
