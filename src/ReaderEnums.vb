''' <summary>
''' Reader types and modes; the names are the strings the configuration and the keep-alive use.
''' </summary>
Public Enum ReaderTypes
    Unknown
    Elite
    Octal
    Lite
End Enum

Public Enum ReaderModes
    All
    FS
    LS
    FS_LS
End Enum
