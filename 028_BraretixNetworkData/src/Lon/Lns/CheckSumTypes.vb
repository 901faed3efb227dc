Namespace Lon.Lns

''' <summary>
''' Type for Version of the 
''' </summary>
''' <remarks></remarks>
Friend Enum SnvtDescriptorTableLength
    ''' <summary>
    ''' Several members share the value 1, so converting 1 back to a name is ambiguous. Compare
    ''' values, not names.
    ''' </summary>
    SnvtId = 1
    SnvtIdTable = 2
    Version = 1
    TableNumber = 1
    OrigineAddress = 2
    SnvtTableHeaderLength = 5
End Enum

''' <summary>
''' Type for Version of the 
''' </summary>
''' <remarks></remarks>
Friend Enum SnvtDescriptorTableOffset
    Version = 3
    TableNumber = 2
    Origine = 11
    SnvtIdCaseVersionZero = 6 ' SNVT_Id[6]
    SnvtIdCaseVersionOne = 7 ' case Version = 1 : SNVT_Version[3], SNVT_Table_number[2], SNVT_oppset_Address[11]... 'SNVT_Id[... 7 +2 *Table_number]
End Enum
End Namespace
