' Stand-in for the ADODB recordset library: the enum values the code names.
Public Enum CursorTypeEnum
    adOpenStatic = 3
End Enum

Public Enum LockTypeEnum
    adLockReadOnly = 1
End Enum
