Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Shared.Tools

Namespace CustomEnumerations

  Public Enum EnumLookupMethod
    ''' <summary>
    ''' Search by value: Normal scenario. Find a dynamic enum coresponding to the list of members
    ''' </summary>
    [ByMemberValue]
    ''' <summary>
    ''' Search by member Number: Used while retreiving the members from the server. Find a dynamic enum coresponding to the list of members
    ''' </summary>
    [ByMemberNumber]
    ''' <summary>
    ''' Implicit values: ByMemberValue is 0, ByMemberNumber is 1, ByMemberIndex is 2.
    ''' </summary>
    ByMemberIndex
    ''' <summary>
    ''' Lookups the enumeration editor shows as columns: the member's own value or range, its index, its number from 1.
    ''' </summary>
    Undefined
    Index
    [Default]
  End Enum

  Public Interface INotifyEnumerationsChanged

    ''' <summary>
    ''' Added, changed and removed enumerations each raise a separate event carrying
    ''' EnumerationEventArgs.
    ''' </summary>
    Event EnumerationAdded(sender As Object, e As EnumerationEventArgs)
    Event EnumerationChanged(sender As Object, e As EnumerationEventArgs)
    Event EnumerationRemoved(sender As Object, e As EnumerationEventArgs)

  End Interface

  Public Interface IEnumerationManager
    Inherits IEnumerationContainer

    ReadOnly Property IsReadOnly As Boolean
    ReadOnly Property ManagerName As String
    ReadOnly Property ManagerKey As String
    ReadOnly Property SupportsGroups As Boolean
    ReadOnly Property SupportsRangeMembers As Boolean
    ReadOnly Property MinValue As Double
    ReadOnly Property MaxValue As Double
    ReadOnly Property MemberValuesMustBeConsecutive As Boolean
    ReadOnly Property GeneratesEnumerationKeys As Boolean
    ReadOnly Property HasChanges As Boolean
    ReadOnly Property MaximumMemberNameLength As Integer

    ''' <summary>
    ''' Keys come from GenerateEnumerationKey and are looked up with GetEnumerationFromKey.
    ''' </summary>
    Function GenerateEnumerationKey() As String
    Function GetEnumerationFromKey(key As String) As Enumeration

    Function GetEnumerationFromName(name As String) As Enumeration
    Function GetEnumerationFromMembers(members As List(Of EnumMemberLookupInfo), exactMembers As Boolean) As Enumeration


    ''' <summary>
    ''' State handling is split into three calls: BackupState, RestoreState and SaveState.
    ''' </summary>
    Sub BackupState()
    Sub RestoreState()
    Sub SaveState()

  End Interface

  Public Interface IEnumerationsUser
    Function GetUsedEnumerations() As List(Of Enumeration)
  End Interface

  ''' <summary>
  ''' Mark Enumeration Members
  ''' </summary>
  Public Interface IEnumerationMember

    Property TextValue As String

    ''' <summary>
    ''' Check if the value is handled by the member
    ''' </summary>
    Function ContainsValue(value As Double) As Boolean
    ''' <summary>
    ''' Pairs with ContainsValue to give a text form of the range of values a member handles.
    ''' </summary>
    Function GetTextValueRange() As String

  End Interface

End Namespace
