' Argument for HasPriorityTable: check by object type (0) or by object instance (1).
Namespace Configuration.Bacnet
Public Enum BacnetObjectPriorityTableCheckMethod
    CheckObjectType
    CheckObjectInstance
End Enum
End Namespace
