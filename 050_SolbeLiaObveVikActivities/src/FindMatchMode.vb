''' <summary>
''' Four match modes with fixed integer values 0 through 3.
''' </summary>
Public Enum FindMatchMode As Integer
    Equals = 0
    Contains = 1
    StartsWith = 2
    EndsWith = 3
End Enum
