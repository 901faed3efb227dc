Imports Braretix.Shared.Tools

Namespace Lon.Drf
''' <summary>
''' Represents an enumeration node.
''' </summary>
Public Class EnumTreeNode
  Inherits TreeNodeBase
  Implements IScalable
  Implements Braretix.Shared.Properties.IEnumMemberProvider
  Implements Braretix.Shared.Properties.ILimitedValue

#Region "Private Fields"

  Private m_TypeLimits As Limit
  Private m_EnumName As String
  Private m_Scope As FileScope
  Private m_Index As Integer
  ''' <summary>
  ''' Member cache keyed by raw member index. LoadMembers and the enumeration constructor fill it
  ''' together with m_MemberList, but AddMember fills only this dictionary.
  ''' </summary>
  Private m_Members As New Dictionary(Of Integer, EnumMemberInfo)
  ''' <summary>
  ''' Ordered copy of the members as DrfManager or the given enumeration returned them.
  ''' AssignMinimumValue picks from it by position.
  ''' </summary>
  Private m_MemberList As New List(Of EnumMemberInfo)
  Private m_ValidateNumericValues As Boolean = True
  Private m_Scale As ScaleInfo

#End Region

#Region "Public Properties"

  ''' <summary>
  ''' Gets the type limits on the current <see cref="EnumTreeNode"/> instance.
  ''' </summary>
  Public ReadOnly Property TypeLimits As Limit
    Get
      Return m_TypeLimits
    End Get
  End Property

  ''' <summary>
  ''' Gets the scope in which the current <see cref="EnumTreeNode"/> resides.
  ''' </summary>
  Public ReadOnly Property Scope As FileScope
    Get
      Return m_Scope
    End Get
  End Property

  ''' <summary>
  ''' Gets the enumeration index.
  ''' </summary>
  Public ReadOnly Property Index As Integer
    Get
      Return m_Index
    End Get
  End Property

  ''' <summary>
  ''' Gets the name of the enumeration.
  ''' </summary>
  Public Overloads ReadOnly Property EnumName As String
    Get
      ' When members are cached, the name comes from the first one. Otherwise loading the members
      ' sets m_EnumName as a side effect. An enumeration with no members goes back to the file on
      ' every read.
      If m_Members.Count > 0 Then
        For Each member As KeyValuePair(Of Integer, EnumMemberInfo) In m_Members
          m_EnumName = member.Value.EnumName
          Exit For
        Next
      Else
        LoadMembers()
      End If
      Return m_EnumName
    End Get
  End Property

  ''' <summary>
  ''' Gets the collection of enumeration members.
  ''' </summary>
  Public ReadOnly Property Members As Dictionary(Of Integer, EnumMemberInfo)
    Get
      ' Lazy load. The test is on Count, so an empty enumeration calls LoadMembers on every
      ' access.
      If m_Members.Count = 0 Then
        LoadMembers()
      End If
      Return m_Members
    End Get
  End Property

  ''' <summary>
  ''' Gets or sets the numeric value of the node. Use this property to avoid <see cref="EnumTreeNode"/> interpreting numeric strings as the names of enumeration members.
  ''' </summary>
  Public Property NumericValue As Double
    Get
      PerformInitialRefreshValue()
      ' Raw integer from NodeInfo.Size bytes at ByteOffset, then scaled with rounding. See
      ' ApplyScaleToValue for a worked example.
      Dim valueIndex As Double = BinaryConverter.ToInt64(RawValueHolder.GetBytes(Me.ByteOffset, NodeInfo.Size), 0, NodeInfo.Size, Endianness.BigEndian)
      valueIndex = ApplyScaleToValue(valueIndex, True)
      Return valueIndex
    End Get
    Set(value As Double)
      SetValue(value)
    End Set
  End Property

  ''' <summary>
  ''' Gets or sets the numeric value of the node, without applying any scale.
  ''' </summary>
  Public Property NonScaledNumericValue As Integer
    Get
      PerformInitialRefreshValue()
      ' The Int64 read is narrowed to Integer on return, and no scale is applied.
      Return BinaryConverter.ToInt64(RawValueHolder.GetBytes(Me.ByteOffset, NodeInfo.Size), 0, NodeInfo.Size, Endianness.BigEndian)
    End Get
    Set(value As Integer)
      SetValue(value)
    End Set
  End Property

  ''' <summary>
  ''' Gets a value that indicates whether the current <see cref="TreeNodeBase"/> node is a node structure.
  ''' </summary>
  Public Overrides ReadOnly Property IsStructure As Boolean
    Get
      Return False
    End Get
  End Property

  ''' <summary>
  ''' Gets the enumeration information for the current node.
  ''' </summary>
  Public ReadOnly Property Enumeration() As EnumerationInfo
    Get
      Return DrfManager.GetEnumerationInfo(Me.Scope, Me.NodeInfo.ProgramId, Me.Index)
    End Get
  End Property

  ''' <summary>
  ''' Gets or sets a value that indicates whether numeric values should be validated against the enumeration. If set to true, this property ensures that numeric values have a corresponding member in the enumeration list.
  ''' </summary>
  Public Property ValidateNumericValues As Boolean
    Get
      Return m_ValidateNumericValues
    End Get
    Set(value As Boolean)
      m_ValidateNumericValues = value
    End Set
  End Property

  ''' <summary>
  ''' Gets or sets the scale information of the <see cref="EnumTreeNode"/>, if any.
  ''' </summary>
  Public Property Scale As ScaleInfo
    Get
      Return m_Scale
    End Get
    Set(value As ScaleInfo)
      m_Scale = value
    End Set
  End Property

  ''' <summary>
  ''' Gets the <see cref="Type"/> of values contained in the current <see cref="EnumTreeNode"/>.
  ''' </summary>
  Public Overrides ReadOnly Property ValueType As Type
    Get
      Return GetType(Single)
    End Get
  End Property

#End Region

#Region "Constructors"

  ''' <summary>
  ''' Creates a new instance of the <see cref="EnumTreeNode"/> class.
  ''' </summary>
  ''' <param name="parent">The parent node which contains the current node.</param>
  ''' <param name="nodeInfo">The general information about the node (not DRF-specific information)</param>
  ''' <param name="minimum">The minimum numeric value for the node.</param>
  ''' <param name="maximum">The maximum numeric value for the node.</param>
  ''' <param name="scope">The <see cref="FileScope"/> in which the new node will reside.</param>
  ''' <param name="index">The index of the enumeration.</param>
  Public Sub New(parent As TreeNodeBase, nodeInfo As NodeInfo, minimum As Integer, maximum As Integer, scope As FileScope, index As Integer)
    MyBase.New(parent, nodeInfo)

    ' Type limits are owned by this node and are read-only, so every setter on them throws
    ' InvalidOperationException.
    m_TypeLimits = New Limit(minimum, maximum, True, Me)
    m_Scope = scope
    m_Index = index
  End Sub

  ''' <summary>
  ''' Creates a new instance of the <see cref="EnumTreeNode"/> class.
  ''' </summary>
  ''' <param name="parent">The parent node which contains the current node.</param>
  ''' <param name="nodeInfo">The general information about the node (not DRF-specific information)</param>
  ''' <param name="minimum">The minimum numeric value for the node.</param>
  ''' <param name="maximum">The maximum numeric value for the node.</param>
  ''' <param name="enumeration">The enumeration to use when populating the current node.</param>
  Public Sub New(parent As TreeNodeBase, nodeInfo As NodeInfo, minimum As Integer, maximum As Integer, enumeration As EnumerationInfo)
    MyBase.New(parent, nodeInfo)

    ' This constructor leaves scope and index at their defaults. If the given enumeration is
    ' Nothing or has no members, a later Members read calls LoadMembers with those defaults.
    m_TypeLimits = New Limit(minimum, maximum, True, Me)

    m_Members = New Dictionary(Of Integer, EnumMemberInfo)
    If enumeration IsNot Nothing Then
      For Each member As KeyValuePair(Of Integer, EnumMemberInfo) In enumeration.Members
        m_Members.Add(member.Key, member.Value)
        m_MemberList.Add(member.Value)
      Next
    End If
  End Sub

#End Region

#Region "Public Methods"

  ''' <summary>
  ''' Assigns value to the leaf with the first member.
  ''' </summary>
  Public Sub AssignMinimumValue()
    ' Members is read first so that the lazy load runs before m_MemberList is indexed. A first
    ' member with index -1 is skipped in favour of the second.
    If (Members.Count > 1) AndAlso (m_MemberList(0).MemberIndex = -1) Then
      AssignValueLeaf(m_MemberList(1).MemberIndex)
    ElseIf Members.Count > 0 Then
      AssignValueLeaf(m_MemberList(0).MemberIndex)
    End If
  End Sub

#End Region

#Region "Private Methods"

  ''' <summary>
  ''' Fetches the members within the converted type limits, cut to Integer, and replaces both
  ''' caches.
  ''' </summary>
  Private Sub LoadMembers()
    'Loading the enumeration members from the file
    Dim memberDictionary = DrfManager.GetEnumerationMembersByIndex(m_Scope, NodeInfo.ProgramId, m_Index, CInt(m_TypeLimits.Minimum), CInt(m_TypeLimits.Maximum), m_EnumName)
    'Clearing the list of member to fill in
    m_Members.Clear()
    m_MemberList.Clear()
    'Filling in the list of members (used for readonly usage)
    For Each member As KeyValuePair(Of Integer, EnumMemberInfo) In memberDictionary
      ' The dictionary and list are filled together in the manager's order. m_EnumName ends up
      ' holding the last member's enumeration name.
      m_Members.Add(member.Key, member.Value)
      m_MemberList.Add(member.Value)
      'Load the enum name
      m_EnumName = member.Value.EnumName
    Next
  End Sub

  ''' <summary>
  ''' Clones the current <see cref="EnumTreeNode"/> instance and all its descendants and returns the cloned instance.
  ''' </summary>
  ''' <param name="owner">The <see cref="TreeNodeBase"/> that will own the newly cloned instance.</param>
  ''' <returns>A clone of the current <see cref="TreeNodeBase"/> instance.</returns>
  Friend Overrides Function InternalClone(owner As TreeNodeBase) As TreeNodeBase
    ' Base values are passed because the clone stores them as base. Passing the converted
    ' Minimum/Maximum would make its owner's format convert them a second time.
    Dim nodeClone As New EnumTreeNode(owner, NodeInfo, CInt(m_TypeLimits.MinimumBase), CInt(m_TypeLimits.MaximumBase), m_Scope, m_Index)
    ' The clone shares these instances, so a member added through either node appears in both.
    nodeClone.m_Members = m_Members 'Share the cache
    nodeClone.m_MemberList = m_MemberList 'Share the cache
    nodeClone.m_EnumName = m_EnumName 'Share the cache
    ' The order matters. Properties are copied before a first-member value is assigned, and that
    ' value is saved before the holder is marked uninitialized.
    CopyProperties(nodeClone)
    nodeClone.AssignMinimumValue()
    nodeClone.RawValueHolder.Save()
    'We want to mark our node as uninitialized so that we'll read value from file in case we want to use another data set than what's in the FRZ
    nodeClone.RawValueHolder.MarkAsUninitialized()
    Return nodeClone
  End Function

  ''' <summary>
  ''' Gets a new <see cref="Object"/> based on the values stored in <see cref="TreeNodeBase.RawValueHolder"/>.
  ''' </summary>
  ''' <returns>A new <see cref="Object"/> based on the values stored in <see cref="TreeNodeBase.RawValueHolder"/>.</returns>
  Protected Overrides Function GetValueFromStoredRawValue() As Object

    ' Members are keyed by the unscaled raw value, so the lookup happens before scaling. The
    ' result is a member name String when the raw value matches, otherwise a scaled Double.
    Dim valueIndex As Double = BinaryConverter.ToInt64(RawValueHolder.GetBytes(Me.ByteOffset, NodeInfo.Size), 0, NodeInfo.Size, Endianness.BigEndian)

    If Members.ContainsKey(CType(valueIndex, Integer)) Then
      Return Members.Item(CType(valueIndex, Integer)).MemberName
    End If

    valueIndex = ApplyScaleToValue(valueIndex, True)

    Return valueIndex
  End Function

  ''' <summary>
  ''' Gets the raw value from the specified value.
  ''' </summary>
  ''' <param name="value">A <see cref="String"/> containing the name of the enumeration member or a <see cref="Double"/> with the numeric value to set.</param>
  ''' <returns>The value in its raw byte form.</returns>
  Protected Overrides Function GetRawValueFromValue(value As Object) As Byte()
    Dim valueToSet As Double
    Dim valueToConvert(NodeInfo.Size - 1) As Byte

    ' Numeric text is always taken as a number, even when a member has that text as its name. An
    ' unknown name gives Integer.MinValue.
    If Double.TryParse(CStr(value), valueToSet) = False Then
      valueToSet = GetIndexForEnumValue(CStr(value))
    End If

    ' CInt rounds the reverse-scaled value to the nearest whole number, with halves going to even.
    Dim valueIndex As Integer = CInt(ApplyReverseScaleToValue(valueToSet))

    'Check for negative number to creates the twos-complement number
    If valueIndex < 0 Then
      ' Two's complement: for Size 1, -2 becomes 256 - 2 = 254, which is written as 0xFE.
      Dim hexaValue = CType(Math.Pow(256, NodeInfo.Size), Long)
      valueToConvert = BinaryConverter.GetBytes(hexaValue + valueIndex, NodeInfo.Size, Endianness.BigEndian)
    Else
      valueToConvert = BinaryConverter.GetBytes(CType(valueIndex, Long), NodeInfo.Size, Endianness.BigEndian)
    End If

    Return valueToConvert
  End Function

  ''' <summary>
  ''' Case-insensitive invariant match on MemberName. The first match in dictionary order wins, and
  ''' Integer.MinValue means no member matched.
  ''' </summary>
  Private Function GetIndexForEnumValue(value As String) As Integer
    For Each member As KeyValuePair(Of Integer, EnumMemberInfo) In Members
      If String.Equals(member.Value.MemberName, value, StringComparison.InvariantCultureIgnoreCase) Then
        Return member.Key
      End If
    Next

    Return Integer.MinValue
  End Function

  ''' <summary>
  ''' Forward scale is (raw + C) * A, optionally made whole, then multiplied by 10^B. The Long
  ''' conversion rounds with halves to even; it does not cut off. Example: raw 5, C 1, A 3, B -1
  ''' gives 6 * 3 = 18, then 1.8. Without a scale the value is returned unchanged.
  ''' </summary>
  Protected Function ApplyScaleToValue(value As Double, truncate As Boolean) As Double
    If Scale Is Nothing Then Return value
    Dim buffer = value

    buffer += Scale.ScaleC
    buffer *= Scale.ScaleA

    If truncate Then
      buffer = CType(buffer, Long)
    End If

    buffer *= Math.Pow(10, Scale.ScaleB)

    Return buffer
  End Function

  ''' <summary>
  ''' Inverse of ApplyScaleToValue, without rounding: value / (A * 10^B) - C. Example: 1.8 / 0.3 - 1
  ''' = 5.
  ''' </summary>
  Protected Function ApplyReverseScaleToValue(value As Double) As Double
    If Scale Is Nothing Then Return value

    Dim denominator = Scale.ScaleA * Math.Pow(10, Scale.ScaleB)

    Return -Scale.ScaleC + (value / denominator)
  End Function

  ''' <summary>
  ''' Validates if the value stored in the specified <see cref="RawValueHolder"/> is valid or not for the current type of items.
  ''' </summary>
  ''' <param name="rawValue">The <see cref="RawValueHolder"/> containing the value to validate.</param>
  ''' <param name="startByteIndex">The start position in the <see cref="RawValueHolder"/> in which to read the value.</param>
  ''' <exception cref="FieldValueOutOfRangeException">Thrown if the value is out of range.</exception>
  Protected Overrides Sub ValidateRawValue(rawValue As RawValueHolder, startByteIndex As Integer)
    ' The holder's bytes begin at startByteIndex, so the node's offset is made relative to it. An
    ' empty read counts as zero.
    Dim bytes = rawValue.GetBytes(ByteOffset - startByteIndex, NodeInfo.Size)
    Dim valueIndex As Double

    If bytes.Length = 0 Then
      valueIndex = 0
    Else
      valueIndex = BinaryConverter.ToInt64(bytes, 0, NodeInfo.Size, Endianness.BigEndian)
    End If

    ' Values in the upper half of the 256^Size range are read as two's-complement negatives. For
    ' Size 1, 200 becomes 200 - 256 = -56. This test runs on the raw value, before scaling.
    Dim isNegativeNumber = valueIndex >= Math.Pow(256, NodeInfo.Size) / 2
    If isNegativeNumber Then
      valueIndex = -(Math.Pow(256, NodeInfo.Size) - valueIndex)
    End If

    valueIndex = ApplyScaleToValue(valueIndex, True)

    ValidateEnumerationValueIndex(valueIndex)
  End Sub

  Protected Overrides Sub ValidateValue(value As Object)
    Dim valueIndex As Double
    ' Numeric text is checked as an index exactly as given, without reverse scaling. Any other
    ' text must match a member name, or the call throws.
    Dim isNumericValue = Double.TryParse(value, valueIndex)

    If isNumericValue = False Then
      valueIndex = GetIndexForEnumValue(value)
      If GetIndexForEnumValue(value) = Integer.MinValue Then
        If String.IsNullOrEmpty(Name) Then
          Throw New FieldValueOutOfRangeException(Me, Me.Value, valueIndex, "The value " & value & " is not recognized in the enumeration " & EnumName & ".")
        Else
          Throw New FieldValueOutOfRangeException(Me, Me.Value, valueIndex, "The value " & value & " is not recognized in the enumeration " & EnumName & " for the node """ & Me.Name & """.")
        End If
      End If
    End If

    ValidateEnumerationValueIndex(valueIndex)
  End Sub

  Private Sub ValidateEnumerationValueIndex(valueIndex As Double)
    ' With validation on, the value must be a member key. With it off, anything within the scaled
    ' signed range of NodeInfo.Size bytes passes. Size 1 gives -128 to 127, or -12.8 to 12.7 with
    ' A 1, B -1, C 0.
    If m_ValidateNumericValues = True Then
      If Members.ContainsKey(valueIndex) = False Then
        If String.IsNullOrEmpty(Name) Then
          Throw New FieldValueOutOfRangeException(Me, NumericValue, valueIndex, "The value " & valueIndex & " is not recognized in the enumeration " & EnumName & ".")
        Else
          Throw New FieldValueOutOfRangeException(Me, NumericValue, valueIndex, "The value " & valueIndex & " is not recognized in the enumeration " & EnumName & " for the node """ & Me.Name & """.")
        End If
      End If
    Else
      Dim maximumValue = CType(Math.Pow(256, NodeInfo.Size) / 2 - 1, Double)
      Dim minimunValue = CType(-(Math.Pow(256, NodeInfo.Size) / 2), Double)

      maximumValue = ApplyScaleToValue(maximumValue, True)
      minimunValue = ApplyScaleToValue(minimunValue, True)

      If valueIndex < minimunValue OrElse valueIndex > maximumValue Then
        Throw New FieldValueOutOfRangeException(Me, Value, valueIndex, "The value " & valueIndex & " is not between " & minimunValue & " and " & maximumValue & ".")
      End If
    End If
  End Sub

  ''' <summary>
  ''' Adds a member to the list of members.
  ''' </summary>
  ''' <param name="member">The member to add.</param>
  Public Sub AddMember(member As EnumMemberInfo)
    ' Reading Members may first load the members from file, so duplicates of loaded indices are
    ' caught too. The new member goes into the dictionary only, not into m_MemberList.
    If Me.Members.ContainsKey(member.MemberIndex) = True Then Throw New ArgumentException("The member index already exists in the list.", "member")
    member.EnumIndex = Me.Index
    member.EnumName = Me.EnumName
    Me.Members.Add(member.MemberIndex, member)
  End Sub

#End Region
#Region "Interface implementations"

  Private ReadOnly Property IScalable_Scale As ScaleInfo Implements IScalable.Scale
    Get
      Return Me.Scale
    End Get
  End Property

  Private Property IEnumMemberProvider_NumericValue As Double Implements Braretix.Shared.Properties.IEnumMemberProvider.NumericValue
    Get
      Return Me.NumericValue
    End Get
    Set(value As Double)
      Me.NumericValue = value
    End Set
  End Property

  Private Function GetMembers() As List(Of Braretix.Shared.Properties.PropertyEnumMember) Implements Braretix.Shared.Properties.IEnumMemberProvider.GetMembers
    Dim result As New List(Of Braretix.Shared.Properties.PropertyEnumMember)
    For Each member In Me.Members.Values()
      ' FriendlyMemberName is what gets displayed, while MemberIndex is the value that gets set.
      result.Add(New Braretix.Shared.Properties.PropertyEnumMember(member.MemberIndex, member.FriendlyMemberName))
    Next

    Return result
  End Function

  ''' <summary>
  ''' Gets or sets the minimum value value for the enumeration. Enumerations use their indexes, not the value itself.
  ''' </summary>
  Private Property MinimumValue As Double Implements Braretix.Shared.Properties.ILimitedValue.MinimumValue
    Get
      ' Reports the converted type limit. Writes are dropped because type limits are read-only.
      Return Me.TypeLimits.Minimum
    End Get
    Set(value As Double)
      'Ignored, readonly
    End Set
  End Property

  ''' <summary>
  ''' Gets or sets the maximum value value for the enumeration. Enumerations use their indexes, not the value itself.
  ''' </summary>
  Private Property MaximumValue As Double Implements Braretix.Shared.Properties.ILimitedValue.MaximumValue
    Get
      Return Me.TypeLimits.Maximum
    End Get
    Set(value As Double)
      'Ignored, readonly
    End Set
  End Property

#End Region

End Class
End Namespace
