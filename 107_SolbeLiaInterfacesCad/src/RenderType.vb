''' <summary>
''' Render styles Cartoon (0) and Contour (1).
''' </summary>
Public Enum RenderType
    Cartoon = 0
    Contour = 1
End Enum
