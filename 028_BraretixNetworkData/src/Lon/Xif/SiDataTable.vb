Imports System.Text
Imports Braretix.Shared
Imports Braretix.Network.Data.Lon.Drf

Namespace Lon.Xif

    ''' <summary>
    ''' Holds the header values and per-variable alias bits of a device's SI data table and writes
    ''' them as a byte buffer. The layout is: bytes 0-1 hold the total length (big-endian), byte 2
    ''' the variable count, byte 3 the version, byte 4 the variable number MSB and byte 5 the
    ''' bindable message tag count. Two bytes per variable follow, then the self-documentation text,
    ''' then three end bytes.
    ''' </summary>
    Public Class SiDataTable


#Region "Constants"

#Region "SI Data Section"

#Region "Binding Flag"
        ''' <summary>
        ''' The mask value used to access to the boolean bit in the alias value
        ''' </summary>
        ''' <remarks></remarks>
        Private Const BindingMask As Byte = &H80
#End Region

#Region "Query Stats Flag"
        ''' <summary>
        ''' The mask value used to access to the boolean bit in the alias value
        ''' </summary>
        ''' <remarks></remarks>
        Private Const QueryStatsMask As Byte = &H40
#End Region

#Region "Alias Count"
        ''' <summary>
        ''' The mask value that is used to get the number for external references applicable to the NV
        ''' </summary>
        ''' <remarks></remarks>
        Private Const AliasCountMask As Byte = &H3F
#End Region

#Region "SI Data Constants"

        ''' <summary>
        ''' The offset value of the length section
        ''' </summary>
        ''' <remarks></remarks>
        Private Const LengthOffset As Long = 0
        ''' <summary>
        ''' The byte length size of the length section
        ''' </summary>
        ''' <remarks></remarks>
        Private Const LengthSize As Long = 2
        ''' <summary>
        ''' The offset value of the number of network variables section
        ''' </summary>
        ''' <remarks></remarks>
        Private Const NumberNetworkVariablesOffset As Long = LengthOffset + LengthSize
        ''' <summary>
        ''' The byte length size of the number of network variables section
        ''' </summary>
        ''' <remarks></remarks>
        Private Const NumberNetworkVariablesSize As Long = 1
        ''' <summary>
        ''' The offset value of the version section
        ''' </summary>
        ''' <remarks></remarks>
        Private Const VersionOffset As Long = NumberNetworkVariablesOffset + NumberNetworkVariablesSize
        ''' <summary>
        ''' The byte length size of the version section
        ''' </summary>
        ''' <remarks></remarks>
        Private Const VersionSize As Long = 1
        ''' <summary>
        ''' The offset value of the network variable number most significant bit section
        ''' </summary>
        ''' <remarks>Each and onoy network variable for the LonMark device must use a dfferent MSB andLSB value</remarks>
        Private Const NetworkVarableNumberMSBOffset As Long = VersionOffset + VersionSize
        ''' <summary>
        ''' The byte length size of the network variable number most significant bit section
        ''' </summary>
        ''' <remarks></remarks>
        Private Const NetworkVarableNumberMSBSize As Long = 1
        ''' <summary>
        ''' The offset value of the number of message tags association with the LonMark device
        ''' </summary>
        ''' <remarks></remarks>
        Private Const NumberMessageTagsOffset As Long = NetworkVarableNumberMSBOffset + NetworkVarableNumberMSBSize
        ''' <summary>
        ''' The byte length size of the number of message tags association with the LonMark device
        ''' </summary>
        ''' <remarks></remarks>
        Private Const NumberMessageTagsSize As Long = 1
        ''' <summary>
        ''' The offset value of the network variable descriptor
        ''' </summary>
        ''' <remarks></remarks>
        Private Const DescriptorOffset As Long = NumberMessageTagsOffset + NumberMessageTagsSize
        ''' <summary>
        ''' The byte length size of the network variable descriptor
        ''' </summary>
        ''' <remarks></remarks>
        Private Const DescriptorSize As Long = 1
        ''' <summary>
        ''' The offset value of the network variable type index of the snvt objects
        ''' </summary>
        ''' <remarks></remarks>
        Private Const SnvtTypeIndexOffset As Long = DescriptorOffset + DescriptorSize
        ''' <summary>
        ''' The byte length size of the network variable type index of the snvt objects
        ''' </summary>
        ''' <remarks></remarks>
        Private Const SnvtTypeIndexSize As Long = 1
        ''' <summary>
        ''' The offset value of the network variable alias 
        ''' </summary>
        ''' <remarks></remarks>
        Private Const AliasOffset As Long = SnvtTypeIndexOffset + SnvtTypeIndexSize
        ''' <summary>
        ''' The byte length size of the network variable alias
        ''' </summary>
        ''' <remarks></remarks>
        Private Const AliasSize As Long = 1
        ''' <summary>
        ''' The offset value of the host alias value
        ''' </summary>
        ''' <remarks></remarks>
        Private Const HostAliasOffset As Long = AliasOffset + AliasSize
        ''' <summary>
        ''' The byte length size of the network variable alias
        ''' </summary>
        ''' <remarks></remarks>
        Private Const HostAliasSize As Long = 2
        ''' <summary>
        ''' The byte length of the SNVT table length that is always a constant
        ''' </summary>
        ''' <remarks></remarks>
        Private Const SnvtTableLength As Long = HostAliasOffset + HostAliasSize

#End Region

#End Region

#End Region

#Region "Private Fields"
        ''' <summary>
        ''' Gets or sets the name of the xif that is the current device to 
        ''' which the SI Data Table applied
        ''' </summary>
        ''' <remarks></remarks>
        Private m_File As XifFile
        Private m_XifGenerator As XifBuilder
#End Region

#Region "Public Properties"

#Region "Owner"
        ''' <summary>
        ''' Gets or sets the short stack device that owner the current instance
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property Owner As ShortStackDevBuilder

#End Region

#Region "SI Data Table Global Properties"

#Region "Length"
        ''' <summary>
        ''' Gets or sets the length of the SI Data Table
        ''' </summary>
        ''' <remarks></remarks>
        Public Property Length As Short

#End Region

#Region "Version"
        ''' <summary>
        ''' Gets or sets the version of the SNVT table
        ''' </summary>
        ''' <remarks></remarks>
        Public Property Version As Byte = 1
#End Region

#Region "Network Variable Number Most Significant Bit"
        ''' <summary>
        ''' Gets or sets the most significant bit of the Network Variable number
        ''' </summary>
        ''' <remarks>Each and only network variable for the LonMark device must use a different MSB and LSB value</remarks>
        Public Property NetworkVarableNumberMSB As Byte

#End Region

#Region "Number Network Variables"
        ''' <summary>
        ''' Gets or sets the number Network Variables
        ''' </summary>
        ''' <remarks></remarks>
        Public Property NumberNetworkVariables As Byte

#End Region

#End Region

#Region "SI Data Table Information"

#Region "Number Bindable Message Tags"
        ''' <summary>
        ''' Gets or sets the number of message tags associated with the LonMark device
        ''' </summary>
        ''' <remarks></remarks>
        Public Property NumberBindableMessageTags As Byte
#End Region

#End Region

#Region "SNVT Table Information"

#Region "SNVT Type Index"
        ''' <summary>
        ''' Gets or sets the network variable type index of the snvt objects
        ''' </summary>
        ''' <remarks></remarks>
        Public Property SnvtTypeIndex As Byte

#End Region

#Region "Network Variable Descriptor"
        ''' <summary>
        ''' One descriptor helper builds both the per-variable descriptor byte and the
        ''' self-documentation records, so both sections come from the same variable data.
        ''' </summary>
        Private m_Descriptor As NetworkVariableDescriptor = New NetworkVariableDescriptor

#Region "Binding"

        ''' <summary>
        ''' Gets or sets the value that ignore binding assignment
        ''' </summary>
        ''' <remarks></remarks>
        Public Property Binding() As Boolean
            Get
                ' Reads bit 0x80 of Alias.
                Return GetAlias(BindingMask)
            End Get
            Set(ByVal value As Boolean)
                SetAlias(value, BindingMask)
            End Set
        End Property
#End Region

#Region "Query Status"
        ''' <summary>
        ''' Gets or sets the value that allows an application program to be queried for status
        ''' </summary>
        ''' <remarks></remarks>
        Public Property QueryStats() As Boolean
            Get
                ' Reads bit 0x40 of Alias. Setting it leaves the other bits as they were.
                Return GetAlias(QueryStatsMask)
            End Get
            Set(ByVal value As Boolean)
                SetAlias(value, QueryStatsMask)
            End Set
        End Property
#End Region

#Region "Alias Count"
        ''' <summary>
        ''' Gets or sets the number external references of the network variable
        ''' </summary>
        ''' <remarks>When this value is 00, no network variable alias will use to this network variable</remarks>
        Public Property AliasCount As Byte
            Get
                ' Only the low six bits are kept, so the count ranges from 0 to 63.
                Return [Alias] And AliasCountMask
            End Get
            Set(ByVal value As Byte)
                ' Keeps the two flag bits and drops any value bits above the sixth. Example: Alias
                ' 0xC5 and value 70 (0x46) give 0xC6, so the stored count is 6, not 70.
                [Alias] = ([Alias] And Not AliasCountMask) Or (value And AliasCountMask)
            End Set
        End Property
#End Region

#Region "Alias"
        Private m_Alias As Byte

        ''' <summary>
        ''' Packs Binding (0x80), QueryStats (0x40) and AliasCount (0x3F) into one byte. Writing
        ''' this directly replaces all three at once.
        ''' </summary>
        Public Property [Alias]() As Byte
            Get
                Return m_Alias
            End Get
            Set(ByVal value As Byte)
                m_Alias = value
            End Set
        End Property
#End Region

#End Region

#Region "Host Alias"
        ''' <summary>
        ''' Gets or sets  a unique value to identify each network variable generated.
        ''' </summary>
        ''' <remarks>If the device is not used network Variable Alias must be specific the system will generate
        ''' the the values between 0 and 8192</remarks>
        Public Property HostAlias As UShort

#End Region

#End Region


#End Region

#Region "Constructors"
        ''' <summary>
        ''' Creates a new instance of the LonMark Object
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub New(ByVal owner As ShortStackDevBuilder)

            ''Defines who is the owner of the SI Data Table
            Me.Owner = owner
            ' The counts are read once here. Byte 2 of the buffer keeps this count, while the
            ' buffer size and the self-documentation lines are later computed from the owner's
            ' current count.
            Me.InitializeData()
        End Sub

#End Region

#Region "Private Methods"
        ''' <summary>
        ''' Sets the value that related to the default alias flag 
        ''' </summary>
        ''' <param name="enabled">The value that will asigned to the flag</param>
        ''' <param name="maskValue"> The and masked value used to remove the flag bit when the value is not enable</param>
        ''' <remarks></remarks>
        Private Sub SetAlias(ByVal enabled As Boolean, ByVal maskValue As Byte)
            ' The field is updated in place, so only the masked bits change.
            SetFlag(m_Alias, enabled, maskValue)
        End Sub

        ''' <summary>
        ''' Gets the value that related to the flag
        ''' </summary>
        ''' <param name="maskValue"> The and masked value used to get the flag bit value</param>
        ''' <returns>the boolean value that represent the flag value</returns>
        ''' <remarks></remarks>
        Private Function GetAlias(ByVal maskValue) As Boolean
            Return GetFlag([Alias], maskValue)
        End Function

        ''' <summary>
        ''' Sets or clears only the bits in maskValue and leaves every other bit as it was.
        ''' </summary>
        Private Sub SetFlag(ByRef value As Byte, ByVal enabled As Boolean, maskValue As Byte)
            If (enabled) Then
                value = value Or maskValue
            Else
                value = value And (Not maskValue)
            End If
        End Sub


        Private Function GetFlag(ByVal value As Byte, maskValue As Byte) As Boolean
            ' True when any masked bit is set. With the single-bit masks used here, that means
            ' that bit.
            Return (value And maskValue) > 0
        End Function

#End Region

#Region "Import / Export"

#Region "GetSiDataBuffer"
        ''' <summary>
        ''' Gets a byte array buffer that represents the SI Data Table
        ''' </summary>
        ''' <param name="items"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetSiDataBuffer(ByVal items As Dictionary(Of String, List(Of NetworkVariable))) As Byte()

            ''Defines the Self-Documentation Section
            Dim lines() As String = GetSelfDocumentationString()
            Dim index As Integer

            ''Defines the Self-Documentation length
            Me.Length = GetSiDataLength(lines)

            ''Defines the SI Data Table Byte Section
            Dim SiDataBuffer(Me.Length - 1) As Byte

            ' Header bytes follow the offset constants: byte 2 is the count, 3 the version, 4 the
            ' MSB and 5 the tag count. Bytes 0-1 are filled afterwards.
            SiDataBuffer(3) = Version

            SiDataBuffer(2) = Me.NumberNetworkVariables
            SiDataBuffer(4) = Me.NetworkVarableNumberMSB
            SiDataBuffer(5) = Me.NumberBindableMessageTags

            ''Defines the first two section
            Array.Copy(Braretix.Shared.Tools.BinaryConverter.GetBytes(Me.Length, Braretix.Shared.Tools.Endianness.BigEndian), 0, SiDataBuffer, 0, 2)

            ''Defines the network variable definition record
            index = 6
            ' The room for these records and the self-documentation lines are both sized from
            ' Owner. Items must therefore hold exactly Owner.GetNetworkVariableCount variables, in
            ' the same order as Owner.NetworkVariables. A different count shifts the text or runs
            ' past the end of the array.
            For Each key In items.Keys
                For Each item In items(key)
                    ' ConvertSIData treats bit 0x80 of this byte as marking a variable with a
                    ' self-documentation record, and pairs those variables with the records in
                    ' order.
                    SiDataBuffer(index) = Me.m_Descriptor.GetNvDescriptor(item)

                    ' Only standard types carry their index. Every other scope is written as 0.
                    SiDataBuffer(index + 1) = IIf(item.TypeScope = FileScope.Standard, item.TypeIndex, 0)
                    index += 2
                Next
            Next

            ''Defines the device-Descriptor
            For Each value In lines

                ' Each UniversalChar becomes a 0 byte, and the one ending the device text is where
                ' ConvertSIData stops. Every line must be non-empty, since an empty one converts
                ' to Nothing and the copy then fails.
                Dim tmp As Byte() = Tools.ConvertStringToByteArray(value, Tools.UniversalChar)

                Array.Copy(tmp, 0, SiDataBuffer, index, tmp.Length)
                index += tmp.Length
            Next


            ' These are the three end bytes reserved by GetSiDataLength. The last and the
            ' third-to-last are set to 0x7F, and the middle one stays 0.
            SiDataBuffer(SiDataBuffer.Length - 1) = &H7F
            SiDataBuffer(SiDataBuffer.Length - 3) = &H7F

            Return SiDataBuffer
        End Function

        Private Function GetSelfDocBuffer(ByVal value As String) As Byte()
            Return Tools.ConvertStringToByteArray(value, Tools.UniversalChar)
        End Function

#End Region

#Region "InitializeData"
        ''' <summary>
        ''' Initializes the values of some properties of the SNVTs Table
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub InitializeData()
            ''We initialize the general data of the Si Data Table 

            Me.NumberNetworkVariables = Me.Owner.GetNetworkVariableCount
            ' Read through the owner's XIF file. Owner must already be set, which the constructor
            ' does before this call.
            Me.NumberBindableMessageTags = Me.Owner.XifManager.XifFile.GetBindableMessageTagsNumber
        End Sub
#End Region

#Region "GetSelfDocumentationString"

        ''' <summary>
        ''' Gets the self-documentation that 
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function GetSelfDocumentationString() As String()
            ' Holds one slot more than the variable count: slot 0 is the device text, and slots 1
            ' to n hold one line per variable. Owner.NetworkVariables must hold exactly that many
            ' variables. Otherwise the index overflows, or Nothing entries remain that
            ' GetSiDataLength cannot measure.
            Dim lines(Owner.GetNetworkVariableCount) As String
            Dim index As Integer = 1

            ''Defines the self-documentation section of the LonMark Object

            lines(0) = Owner.XifManager.XifBuilder.GetLonMarkObjectDefinition(False) & CStr(Tools.UniversalChar)

            For Each group In Owner.NetworkVariables.Keys
                For Each item In Owner.NetworkVariables(group)

                    ' Lines follow Owner.NetworkVariables order, and the descriptor records in
                    ' GetSiDataBuffer must follow the same order.
                    lines(index) = Me.m_Descriptor.GetExtensionRecords(item)
                    index += 1

                Next
            Next

            Return lines
        End Function

#End Region

#Region "GetSiDataLength"
        ''' <summary>
        ''' Gets the total length of the SI Data Table
        ''' </summary>
        ''' <param name="selfData"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function GetSiDataLength(ByVal selfData() As String) As Integer

            ''Defines the SNVT table length,the self-documentation section and the end records
            Dim length As Integer = Owner.GetNetworkVariableCount * 2 + DescriptorOffset
            ' Counts one byte per character, matching ConvertStringToByteArray. Example: 4
            ' variables and 50 characters of self-documentation give 6 + 4 * 2 + 50 + 3 = 67
            ' bytes.
            For index As Integer = 0 To selfData.Length - 1
                length += selfData(index).Length
            Next

            ''adds the end records length
            Return length + 3
        End Function

#End Region

        ''' <summary>
        ''' Turns a buffer laid out by GetSiDataBuffer into a readable report. The array must hold
        ''' at least the length declared in bytes 0-1. Variables with descriptor bit 0x80 are listed
        ''' first with their records, then the rest, so the report order can differ from the buffer
        ''' order.
        ''' </summary>
        Public Shared Function ConvertSIData(ByVal value() As Byte) As String

            Dim numberNN As Integer = value(2)
            Dim i As Integer


            Dim modifiedSnvt, standardSnvt As List(Of Byte())
            Dim text As String = String.Empty
            Dim position As Integer

            standardSnvt = New List(Of Byte())
            modifiedSnvt = New List(Of Byte())

            ''Defines the size of Network variable table 
            text &= String.Format("{2} {0}{1}", value(0) * 256 + value(1), Environment.NewLine, Tools.GetStringWithFixedLength(28, "The Data Bytes Number:", " "c))
            text &= String.Format("{2} {0}{1}", value(2), Environment.NewLine, Tools.GetStringWithFixedLength(28, "Network Variable Number:", " "c))
            text &= String.Format("{2} {0}{1}", value(3), Environment.NewLine, Tools.GetStringWithFixedLength(28, "Snvt Table Version:", " "c))
            text &= String.Format("{2} {0}{1}", value(4), Environment.NewLine, Tools.GetStringWithFixedLength(28, "Msb_num_net_vars:", " "c))
            text &= String.Format("{2} {0}{1}", value(5), Environment.NewLine, Tools.GetStringWithFixedLength(28, "Bindable Message Tag Count:", " "c))

            ''Retreives the Network Variable description records
            For index = 6 To numberNN * 2 + 6 - 1 Step 2
                ' Bit 0x80 separates variables that have self-documentation records from those
                ' that have none.
                If ((value(index) And &H80) > 0) Then
                    modifiedSnvt.Add(New Byte() {value(index), value(index + 1)})
                Else
                    standardSnvt.Add(New Byte() {value(index), value(index + 1)})
                End If
            Next

            ''Select the device self documentation
            Dim str As String = String.Empty
            Dim selfDocumentationStart As Integer = 0
            ' The device text runs from just after the variable records up to the first 0 byte
            ' within the declared length. If no 0 byte is found, selfDocumentationStart stays 0.
            For index = numberNN * 2 + 6 To value(0) * 256 + value(1) - 1
                If value(index) = 0 Then
                    selfDocumentationStart = index + 1
                    Exit For
                Else
                    ' Chr maps each byte back through the ANSI code page, reversing the Asc call
                    ' in ConvertStringToByteArray.
                    str &= Chr(value(index))
                End If
            Next

            ''Add the self documentation to the text 
            text &= String.Format("{2} {0}{1}", str, Environment.NewLine, Tools.GetStringWithFixedLength(28, "Device Self-Documentation:", " "c))

            ''Adds the standard Network variable description records to the list
            If (modifiedSnvt.Count > 0) Then
                ' Records for the flagged variables are read starting at the byte after the device
                ' text terminator.
                position = selfDocumentationStart
                For i = 0 To modifiedSnvt.Count - 1
                    Dim descriptor As String = NetworkVariableDescriptor.DisplayDescriptor(modifiedSnvt(i)(0))
                    Dim flagValue As String = String.Format("(0x{0})", modifiedSnvt(i)(0).ToString("X2"))
                    ' The type index is shown in decimal, while the flags byte is shown in hex.
                    Dim typeIndex As String = modifiedSnvt(i)(1)
                    ' DisplayRecords must return at least three entries: the name, the contents
                    ' and the values.
                    Dim records() As String = NetworkVariableDescriptor.DisplayRecords(value, position)

                    text &= String.Format("{1}{2} {0}{1}", records(0), Environment.NewLine, Tools.GetStringWithFixedLength(28, "Network Variable:", " "c))
                    text &= String.Format("{2} {0}{1}", typeIndex, Environment.NewLine, Tools.GetStringWithFixedLength(28, "    TypeIndex:", " "c))
                    text &= String.Format("{2} {0}{1}", descriptor, Environment.NewLine, Tools.GetStringWithFixedLength(28, String.Format("    Flags{0}:", flagValue), " "c))
                    text &= String.Format("{2} {0}{1}", records(1), Environment.NewLine, Tools.GetStringWithFixedLength(28, "    Records Contains:", " "c))
                    text &= String.Format("{2} {0}{1}", records(2), Environment.NewLine, Tools.GetStringWithFixedLength(28, "    Records Values:", " "c))
                Next
            End If

            Dim snvtData As String
            For Each data As Byte() In standardSnvt
                Dim descriptor As String = NetworkVariableDescriptor.DisplayDescriptor(data(0))
                Dim typeIndex As String = data(1)
                Dim flagValue As String = String.Format("(0x{0})", data(0).ToString("X2"))

                ' Variables without the 0x80 bit have no record in the buffer, so no name can be
                ' shown.
                snvtData = "(No name recorded)"
                text &= String.Format("{1}{2} {0}{1}", snvtData, Environment.NewLine, Tools.GetStringWithFixedLength(28, "Network Variable:", " "c))
                text &= String.Format("{2} {0}{1}", typeIndex, Environment.NewLine, Tools.GetStringWithFixedLength(28, "    TypeIndex:", " "c))
                text &= String.Format("{2} {0}{1}", descriptor, Environment.NewLine, Tools.GetStringWithFixedLength(28, String.Format("    Flags{0}:", flagValue), " "c))
            Next

            Return text
        End Function
#End Region
    End Class
End Namespace
