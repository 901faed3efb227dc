Namespace BcpProtocol.v3

#Region "Enumerations"

  ''' <summary> Doit rester en phase avec le enum du même nom de Diban. </summary>
  Public Enum BcpObjectType
    ''' <summary>
    ''' Members take values by position from 0, so they must keep the same order as Diban's enum.
    ''' </summary>
    Device
    Folder
    Network
  End Enum

  ''' <summary> Doit rester en phase avec le enum du même nom de Diban. </summary>
  Public Enum BcpServiceClass
    FieldBus
    Database
    DeviceMgmt
  End Enum

  ''' <summary> Doit rester en phase avec le enum du même nom de Diban. </summary>
  Public Enum BcpMemberDataType
    ''' <summary>
    ''' By position, ByteArray is 4 and BooleanArray is 9; inserting a member shifts every later
    ''' value.
    ''' </summary>
    [Integer]
    [String]
    [Boolean]
    [Enumeration]
    ByteArray
    EnumerationArray
    StringArray
    ByteArrayArray
    IntegerArray
    BooleanArray
  End Enum

  ''' <summary> Doit rester en phase avec le enum du même nom de Diban. </summary>
  Public Enum BcpServerType
    NiagaraAX
    SmartServer
  End Enum

  ''' <summary> Doit rester en phase avec le enum du même nom de Diban. </summary>
  Public Enum TransactionType
    Response
    Request
  End Enum

#End Region

End Namespace
