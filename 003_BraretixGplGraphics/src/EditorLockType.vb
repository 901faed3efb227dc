''' <summary>
''' Bit flags; LockAll joins the three Lock flags but not Hide_BranchCode.
''' </summary>
Public Enum EditorLockType
    NoLock = 0

    LockShapeMove = 1 << 0
    LockShapeResize = 1 << 1

    LockLinkCreation = 1 << 2
    Hide_BranchCode = 1 << 3

    LockAll = LockShapeMove Or LockShapeResize Or LockLinkCreation
End Enum
