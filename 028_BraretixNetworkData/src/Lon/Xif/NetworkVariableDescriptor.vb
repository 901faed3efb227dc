' Builds and decodes a network variable's descriptor byte and its extension-record block. Two
' private bytes, m_Descriptor and m_ExtensionRecords, hold the flags, and the Boolean properties
' read or write single bits of them through GetFlag and SetFlag. GetNvDescriptor and
' GetExtensionRecords both call InitialzeData first, so both bytes are rebuilt from whichever
' NetworkVariable was passed last. GetExtensionRecords turns the extension byte and its optional
' fields into a string, with each field followed by Tools.UniversalChar. The shared
' DisplayDescriptor and DisplayRecords work in reverse, turning raw bytes back into readable
' labels.
Namespace Lon.Xif
Public Class NetworkVariableDescriptor
    ''' <summary>
    ''' Bit masks for the descriptor byte, from bit 7 (ExtensionRecord) down to bit 0
    ''' (IsConfigurationProperty); DisplayDescriptor tests the same bit values as literals.
    ''' </summary>
    Private Const ExtensionRecordMask As Byte = &H80
    Private Const SynchronizedMask As Byte = &H40
    Private Const PolledMask As Byte = &H20
    Private Const UpdateOfflineMask As Byte = &H10
    Private Const ServiceTypeConfigurableMask As Byte = &H8
    Private Const PriorityConfigurableMask As Byte = &H4
    Private Const AuthenticationConfigurableMask As Byte = &H2
    Private Const IsConfigurationPropertyMask As Byte = &H1

    ''' <summary>
    ''' Masks for the extension byte: the upper four bits flag optional fields and the lower four
    ''' bits hold the array size.
    ''' </summary>
    Private Const MaximumRateMask As Byte = &H80
    Private Const AverageRateMask As Byte = &H40
    Private Const NetworkVariableNameMask As Byte = &H20
    Private Const SelfDocumentationMask As Byte = &H10
    ''' <summary>
    ''' Only four bits are kept, so an array size above 15 loses its high bits, e.g. 17 And &amp;HF
    ''' = 1.
    ''' </summary>
    Private Const ArraySizeMask As Byte = &HF


    ''' <summary>
    ''' Set by InitialzeData; GetExtensionRecords reads rates, name and self-documentation from it,
    ''' so it must be assigned before serialising.
    ''' </summary>
    Private m_Owner As NetworkVariable

    Public Property Owner() As NetworkVariable
        Get
            Return m_Owner
        End Get
        Set(ByVal value As NetworkVariable)
            m_Owner = value
        End Set
    End Property

    ''' <summary>
    ''' Kept private; callers get it only through GetNvDescriptor, which rebuilds it first.
    ''' </summary>
    Private m_Descriptor As Byte

    Private Property Descriptor() As Byte
        Get
            Return m_Descriptor
        End Get
        Set(ByVal value As Byte)
            m_Descriptor = value
        End Set
    End Property
    Private m_ExtensionRecords As Byte

    Public Property ExtensionRecords() As Byte
        Get
            Return m_ExtensionRecords
        End Get
        Set(ByVal value As Byte)
            m_ExtensionRecords = value
        End Set
    End Property
    Public Property ExtensionRecord() As Boolean
        Get
            Return GetDescriptor(ExtensionRecordMask)
        End Get
        Set(ByVal value As Boolean)
            SetDescriptor(value, ExtensionRecordMask)
        End Set
    End Property


    Public Property Synchronized() As Boolean
        Get
            Return GetDescriptor(SynchronizedMask)
        End Get
        Set(ByVal value As Boolean)
            SetDescriptor(value, SynchronizedMask)
        End Set
    End Property

    Public Property Polled() As Boolean
        Get
            Return GetDescriptor(PolledMask)
        End Get
        Set(ByVal value As Boolean)
            SetDescriptor(value, PolledMask)
        End Set
    End Property

    Public Property UpdateOffline() As Boolean
        Get
            Return GetDescriptor(UpdateOfflineMask)
        End Get
        Set(ByVal value As Boolean)
            SetDescriptor(value, UpdateOfflineMask)
        End Set
    End Property

    Public Property ServiceTypeConfigurable() As Boolean
        Get
            Return GetDescriptor(ServiceTypeConfigurableMask)
        End Get
        Set(ByVal value As Boolean)
            SetDescriptor(value, ServiceTypeConfigurableMask)
        End Set
    End Property

    Public Property PriorityConfigurable() As Boolean
        Get
            Return GetDescriptor(PriorityConfigurableMask)
        End Get
        Set(ByVal value As Boolean)
            SetDescriptor(value, PriorityConfigurableMask)
        End Set
    End Property

    Public Property AuthenticationConfigurable() As Boolean
        Get
            Return GetDescriptor(AuthenticationConfigurableMask)
        End Get
        Set(ByVal value As Boolean)
            SetDescriptor(value, AuthenticationConfigurableMask)
        End Set
    End Property

    Public Property IsConfigurationProperty() As Boolean
        Get
            Return GetDescriptor(IsConfigurationPropertyMask)
        End Get
        Set(ByVal value As Boolean)
            SetDescriptor(value, IsConfigurationPropertyMask)
        End Set
    End Property

    Public Property MaximumRate() As Boolean
        Get
            Return GetExtensionRecords(MaximumRateMask)
        End Get
        Set(ByVal value As Boolean)
            SetExtensionRecords(value, MaximumRateMask)
        End Set
    End Property

    Public Property AverageRate() As Boolean
        Get
            Return GetExtensionRecords(AverageRateMask)
        End Get
        Set(ByVal value As Boolean)
            SetExtensionRecords(value, AverageRateMask)
        End Set
    End Property

    Public Property NetworkVariableName() As Boolean
        Get
            Return GetExtensionRecords(NetworkVariableNameMask)
        End Get
        Set(ByVal value As Boolean)
            SetExtensionRecords(value, NetworkVariableNameMask)
        End Set
    End Property

    Public Property SelfDocumentation() As Boolean
        Get
            Return GetExtensionRecords(SelfDocumentationMask)
        End Get
        Set(ByVal value As Boolean)
            SetExtensionRecords(value, SelfDocumentationMask)
        End Set
    End Property

    ''' <summary>
    ''' The setter keeps the upper four flag bits, e.g. ExtensionRecords = &amp;HF3 and value 5
    ''' gives (&amp;HF3 And &amp;HF0) Or 5 = &amp;HF5.
    ''' </summary>
    Public Property ArraySize() As Byte
        Get
            Return ExtensionRecords And ArraySizeMask
        End Get
        Set(ByVal value As Byte)
            ExtensionRecords = (ExtensionRecords And Not ArraySizeMask) Or (value And ArraySizeMask)
        End Set
    End Property

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Clears the descriptor and then copies each flag from the owner, so no bit from a previous
    ''' variable survives. MaximumRate and AverageRate are flagged only when the owner's rate is
    ''' positive. NetworkVariableName and SelfDocumentation are always flagged.
    ''' </summary>
    Private Sub InitialzeData(ByVal nv As NetworkVariable)
        Me.Owner = nv
        Me.Descriptor = 0
        Me.AuthenticationConfigurable = Me.Owner.UseAuthenticationChangeable
        Me.IsConfigurationProperty = Me.Owner.IsConfigurationProperty
        Me.PriorityConfigurable = Me.Owner.UsePriorityChangeable
        Me.Polled = Me.Owner.Polled
        Me.ExtensionRecord = True
        Me.ServiceTypeConfigurable = Me.Owner.ServiceTypeChangeable
        Me.UpdateOffline = Me.Owner.OfflineFlag
        Me.Synchronized = Me.Owner.Synchronized

        ' The extension byte is reset to 0 before its fields are rebuilt from the owner.
        Me.ExtensionRecords = 0
        If Me.ExtensionRecord = False Then Exit Sub
        Me.MaximumRate = Me.Owner.MaxRate > 0
        Me.AverageRate = Me.Owner.AverageRate > 0

        Me.NetworkVariableName = True
        Me.SelfDocumentation = True
        Me.ArraySize = Me.Owner.ArrayNumber
    End Sub

    Private Sub SetExtensionRecords(ByVal enabled As Boolean, ByVal maskValue As Byte)
        SetFlag(m_ExtensionRecords, enabled, maskValue)
    End Sub

    ''' <summary>
    ''' The mask arrives as Object and is converted with CByte before testing.
    ''' </summary>
    Private Function GetExtensionRecords(ByVal maskValue As Object) As Boolean
        Return GetFlag(Me.ExtensionRecords, CByte(maskValue))
    End Function


    Private Sub SetDescriptor(ByVal enabled As Boolean, ByVal maskValue As Byte)
        SetFlag(m_Descriptor, enabled, maskValue)
    End Sub

    Private Function GetDescriptor(ByVal maskValue As Object) As Boolean
        Return GetFlag(Me.Descriptor, CByte(maskValue))
    End Function

    ''' <summary>
    ''' value is ByRef so the change lands in the backing field itself, e.g. &amp;H05 with mask
    ''' &amp;H04 disabled becomes &amp;H01.
    ''' </summary>
    Private Sub SetFlag(ByRef value As Byte, ByVal enabled As Boolean, ByVal maskValue As Byte)
        If (enabled) Then
            value = value Or maskValue
        Else
            value = value And Not (maskValue)
        End If
    End Sub

    ''' <summary>
    ''' Any nonzero result of the And counts as set.
    ''' </summary>
    Private Function GetFlag(ByVal value As Byte, ByVal maskValue As Byte) As Boolean
        Return (value And maskValue) > 0
    End Function

    ''' <summary>
    ''' Output layout: the extension byte as one character, then the max rate character, the average
    ''' rate character, the programmatic name and the self-documentation text, each present only
    ''' when its flag is set and each followed by Tools.UniversalChar.
    ''' </summary>
    Public Function GetExtensionRecords(ByVal nv As NetworkVariable) As String
        InitialzeData(nv)

        If Me.ExtensionRecord = False Then Return String.Empty

        Dim value As String = Chr(Me.ExtensionRecords)
        If Me.MaximumRate Then
            value = value & Chr(Me.Owner.MaxRate) & Tools.UniversalChar
        End If

        If Me.AverageRate Then
            value = value & Chr(Me.Owner.AverageRate) & Tools.UniversalChar
        End If

        If Me.NetworkVariableName Then
            value = value & Me.Owner.ProgrammaticName & Tools.UniversalChar
        End If

        If Me.SelfDocumentation Then
            value = value & GetCpSelfDocString(Me.Owner.GetSelfDocumentationText(False)) & Tools.UniversalChar

        End If

        Return value
    End Function

    ''' <summary>
    ''' Replaces each "\x" escape followed by two hex digits with that character. For example,
    ''' "a\x41b" splits into "a" and "41b", and the second piece becomes Chr(&amp;H41) &amp; "b",
    ''' giving "aAb". The first piece comes before any escape, so the loop starts at 1. Each later
    ''' piece needs at least two characters or Substring throws.
    ''' </summary>
    Private Function GetCpSelfDocString(ByVal value As String) As String
        If value.Contains("\x") Then
            Dim values() As String = value.Replace("\x", "ª").Split(New Char() {"ª"c})
            For cpt As Integer = 1 To values.Length - 1
                values(cpt) = Chr(CByte("&H" + values(cpt).Substring(0, 2))) + values(cpt).Substring(2)
            Next
            Return String.Join("", values)
        End If

        Return value

    End Function

    ''' <summary>
    ''' Rebuilds from nv before returning, so the result never reflects an earlier variable.
    ''' </summary>
    Public Function GetNvDescriptor(ByVal nv As NetworkVariable) As Byte
        InitialzeData(nv)
        Return Me.Descriptor
    End Function

    ''' <summary>
    ''' Lists set flag names from bit 7 down, comma-separated; 0 gives an empty string. For example,
    ''' &amp;HA1 (bits 7, 5 and 0) gives "ExtensionRecord, Polled, IsConfigurationProperty".
    ''' </summary>
    Public Shared Function DisplayDescriptor(ByVal value As Byte) As String
        Dim msg As String = String.Empty
        Dim separator As String = String.Empty
        If value And &H80 Then
            msg = msg & separator & "ExtensionRecord"
            separator = ", "
        End If

        If value And &H40 Then
            msg = msg & separator & "Synchronized"
            separator = ", "
        End If

        If value And &H20 Then
            msg = msg & separator & "Polled"
            separator = ", "
        End If

        If value And &H10 Then
            msg = msg & separator & "UpdateOffline"
            separator = ", "
        End If

        If value And &H8 Then
            msg = msg & separator & "ServiceTypeConfigurable"
            separator = ", "
        End If

        If value And &H4 Then
            msg = msg & separator & "PriorityConfigurable"
            separator = ", "
        End If

        If value And &H2 Then
            msg = msg & separator & "AuthenticationConfigurable"
            separator = ", "
        End If

        If value And &H1 Then
            msg = msg & separator & "IsConfigurationProperty"
            separator = ", "
        End If

        Return msg
    End Function


    ''' <summary>
    ''' Decodes one extension record starting at value(offset) and returns {programmaticName,
    ''' labels, details}. offset is advanced past everything consumed, so a caller can decode the
    ''' next record.
    ''' </summary>
    Public Shared Function DisplayRecords(ByVal value() As Byte, ByRef offset As Integer) As String()

        Dim msg As String = String.Empty
        Dim separator As String = String.Empty
        Dim details As String = String.Empty
        ' Cursor over the field bytes that follow the extension byte.
        Dim nocpt As Integer = offset + 1
        Dim programmaticName As String = String.Empty
        If value(offset) And &H80 Then
            msg = msg & separator & "MaximumRate"
            details = details & Tools.GetStringWithFixedLength("MaximumRate".Length, CStr(value(nocpt)), " "c)
            ' Skips the rate byte and the one byte after it.
            nocpt = nocpt + 2
            separator = ", "
        End If

        If value(offset) And &H40 Then
            msg = msg & separator & "AverageRate"
            details = details & separator & Tools.GetStringWithFixedLength("AverageRate".Length, CStr(value(nocpt)), " "c)
            nocpt = nocpt + 2
            separator = ", "
        End If

        ' The name is read up to a zero byte and returned as element 0, not added to the label
        ' text. The zero byte is then skipped.
        If value(offset) And &H20 Then
            While value(nocpt) <> 0
                programmaticName = programmaticName & Chr(value(nocpt))
                nocpt = nocpt + 1
            End While
            nocpt = nocpt + 1
        End If

        If value(offset) And &H10 Then
            Dim selfdoc As String = String.Empty
            While value(nocpt) <> 0
                selfdoc = selfdoc & Chr(value(nocpt))
                nocpt = nocpt + 1
            End While

            ' Text beginning with "&" is re-escaped by GetCpSelfDocumentation before display.
            If selfdoc.StartsWith("&") Then
                selfdoc = GetCpSelfDocumentation(selfdoc)
            End If

            ' Label and value are padded to the same width so the two output lines align. For
            ' example, with 30 characters of text, "SelfDocumentation" (17 characters) is padded
            ' to 30.
            msg = msg & separator & Tools.GetStringWithFixedLength(Math.Max("SelfDocumentation".Length, selfdoc.Length), "SelfDocumentation", " "c)
            details = details & separator & Tools.GetStringWithFixedLength(Math.Max("SelfDocumentation".Length, selfdoc.Length), selfdoc, " "c)

            nocpt = nocpt + 1
            separator = ", "
        End If

        ' Sizes 0 and 1 are not listed; only a masked size of 2 to 15 appears.
        If (value(offset) And &HF) > 1 Then
            msg = msg & separator & "ArraySize"
            details = details & separator & Tools.GetStringWithFixedLength("ArraySize".Length, CStr(value(offset) And &HF), " "c)
            separator = ", "
        End If

        ' Points at the first byte after this record.
        offset = nocpt
        Return New String() {programmaticName, msg, details}
    End Function

    ''' <summary>
    ''' Splits on commas and rewrites the third field as its first character plus "\x" and the
    ''' two-digit hex code of its second character. Asc reads only the first character of the
    ''' substring, so later characters are dropped, e.g. "&amp;1,2,AB" gives "&amp;1,2,A\x42". The
    ''' text needs at least three fields, and the third field needs two characters.
    ''' </summary>
    Private Shared Function GetCpSelfDocumentation(ByVal value As String) As String
        Dim values() As String = value.Split(New Char() {","c})
        Dim lastValue As String = values(2)
        values(2) = String.Format("{0}\x{1}", lastValue.Substring(0, 1), Asc(lastValue.Substring(1)).ToString("X2"))
        Return String.Join(",", values)
    End Function

End Class
End Namespace
