''' <summary>
''' The detail levels of ___PSDebug. A message is written when its level does not exceed the
''' configured one; Off (0) writes nothing, and the registry's DWORD is compared with > 0.
''' </summary>
Public Enum DebugMode
    Off = 0
    Normal = 1
    Informative = 2
    Verbose = 3
End Enum

''' <summary>
''' How ___PSDebug.Append moves the indent: Outdent before the line is written, Indent after it.
''' </summary>
Public Enum DebugIndent
    None
    Indent
    Outdent
    ResetIndent
End Enum
