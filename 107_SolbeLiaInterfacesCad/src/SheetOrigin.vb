''' <summary>
''' Values combine bits, for example TopCenter 6 = BottomCenter 4 + TopLeft 2. BottomLeft is 0,
''' the default.
''' </summary>
<Flags()> Public Enum SheetOrigin
    'Horizontal left + lower
    BottomLeft = 0

    'Horizontal center + lower
    BottomCenter = 4

    'Horizontal right + lower
    BottomRight = 1

    'Horizontal left + middle
    MiddleLeft = 16

    'Horizontal center + middle
    MiddleCenter = 32

    'Horizontal right + middle
    MiddleRight = 48

    'Horizontal left + upper
    TopLeft = 2

    'Horizontal center + upper
    TopCenter = 6

    'Horizontal right + upper
    TopRight = 3

    Center = MiddleCenter
End Enum
