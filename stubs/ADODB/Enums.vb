' Stands in for the COM data objects (ADODB), working over SQLite: the enum members the program
' names, with ADO's numbers. Cursor and lock types are accepted and ignored.

Public Enum CursorTypeEnum
    adOpenDynamic = 2
End Enum

Public Enum LockTypeEnum
    adLockUnspecified = -1
    adLockBatchOptimistic = 4
End Enum

Public Enum CursorLocationEnum
    adUseClient = 3
End Enum

Public Enum ObjectStateEnum
    adStateClosed = 0
    adStateOpen = 1
End Enum
