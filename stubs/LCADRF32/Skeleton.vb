Namespace LCADRF32Lib
Public Class LdrfTypes
End Class
Public Class LdrfTypesClass
Inherits LdrfTypes
End Class
Public Class LdrfTypeTree
End Class
Public Class LdrfTypeTreeClass
Inherits LdrfTypeTree
End Class
Public Class LdrfMiscFns1Class
End Class
End Namespace
