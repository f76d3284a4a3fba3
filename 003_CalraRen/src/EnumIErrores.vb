''' <summary>
''' Levels for WriteBackendLog; the values are the numeric levels other callers pass (0 for an
''' OK line, 3 for an error).
''' </summary>
Public Enum EnumIErrores
    MsgInfo = 0
    MsgError = 3
End Enum
