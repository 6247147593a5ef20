' Distinguishes two node kinds, Folder and File, with values 0 and 1.
Namespace FileSend.FileSysNode
Public Enum TransType
    Folder
    File
End Enum

End Namespace
