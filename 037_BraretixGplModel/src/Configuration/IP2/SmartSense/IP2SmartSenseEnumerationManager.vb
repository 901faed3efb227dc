Imports System.Collections.ObjectModel
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense
Imports Braretix.Gpl.Model.CustomEnumerations
Imports Braretix.Gpl.Model.Platforms

Namespace Configuration.IP2.SmartSense
    ''' <summary>
    ''' Encapsulates all the operations related to the SmartSense Extensions enumerations.
    ''' </summary>
    <Serializable>
    <PlatformInheritedSurrogate>
    Public Class IP2SmartSenseEnumerationManager
        Inherits SmartSenseEnumerationManager

        ''' <summary>
        ''' Index ranges, all bounds inclusive: 0–99 are reserved for system enumerations and
        ''' 100–4096 are for user enumerations.
        ''' </summary>
        Public Const ReservedSystemEnumerationMinimumIndex As Integer = 0
        Public Const ReservedSystemEnumerationMaximumIndex As Integer = 99
        Public Const UserEnumerationMinimumIndex As Integer = 100
        Public Const UserEnumerationMaximumIndex As Integer = 4096

        ''' <summary>
        ''' Dictionary of the indexes of the system enumerations.
        ''' </summary>
        Private Shared _ReservedSystemEnumerations As New Dictionary(Of Integer, String)

        ''' <summary>
        ''' Gets the indexes of the system enumerations.
        ''' </summary>
        Private Shared ReadOnly Property ReservedSystemEnumerations As ReadOnlyDictionary(Of Integer, String)
            Get
                ' Each access wraps the shared dictionary in a new read-only view, so callers
                ' cannot change the reserved table.
                Return New ReadOnlyDictionary(Of Integer, String)(_ReservedSystemEnumerations)
            End Get
        End Property

        ''' <summary>
        ''' Runs once before the type is first used. If there are more than 100 system enumerations,
        ''' it throws, and the type becomes unusable with a TypeInitializationException.
        ''' </summary>
        Shared Sub New()
            InitializeReservedSystemEnumerations()
        End Sub

        Public Sub New(commonResource As SmartSenseCommonResource)
            MyBase.New(commonResource)
        End Sub

        Public Sub New(commonResource As SmartSenseCommonResource, enumerationManager As SmartSenseEnumerationManager)
            MyBase.New(commonResource, enumerationManager)
        End Sub

        ''' <summary>
        ''' Clone constructor.
        ''' </summary>
        Protected Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

        ''' <summary>
        ''' The base class is given 100 as its minimum index, which is the start of the user range.
        ''' </summary>
        Protected Overrides Function GetEnumerationMinimumIndex() As Integer
            Return UserEnumerationMinimumIndex
        End Function

        ''' <summary>
        ''' A system key returns its fixed reserved index, matched case-insensitively in the current
        ''' culture; any other key gets the base's next free index. This is Overloads, not
        ''' Overrides, so calls made through the base type do not reach it.
        ''' </summary>
        Protected Overloads Function GetNextAvailableEnumerationIndex(fullKey As String) As Integer
            'Return index of system enumeration is system enumeration
            If IsSystemEnumeration(fullKey) Then
                For Each enumeration In ReservedSystemEnumerations
                    If String.Equals(enumeration.Value, fullKey, StringComparison.CurrentCultureIgnoreCase) Then
                        Return enumeration.Key
                    End If
                Next
                ' Reached when IsSystemEnumeration accepts a key that the reserved table does not
                ' contain.
                Throw New ApplicationException($"Unable to get the index of the system enumeration full key '{fullKey}'")
            Else
                Return MyBase.GetNextAvailableEnumerationIndex()
            End If

        End Function

        ''' <summary>
        ''' Adds an enumeration with the specified fullkey.
        ''' </summary>
        ''' <param name="fullKey">The Fullkey of the enumeration to add.</param>
        Public Overrides Sub AddEnumeration(fullKey As String)
            MyBase.AddEnumeration(GetNextAvailableEnumerationIndex(fullKey), fullKey)
        End Sub

        ''' <summary>
        ''' Adds a new enumeration to the list of enumerations.
        ''' </summary>
        ''' <param name="enumeration">The enumeration to add</param>
        ''' <param name="acquireNextEnumerationIndex">If true, the index of the SmartSense enumeration is defined with the account of the smart sense extensions
        ''' otherwise uses the enumeration index as the index for the new enumeration.
        ''' Default value is True.</param>
        Public Overrides Sub AddEnumeration(enumeration As SmartSenseEnumeration, acquireNextEnumerationIndex As Boolean)
            ' With acquisition, any index already on the enumeration is overwritten. Without it,
            ' an existing enumeration at the same index is replaced, so each index holds at most
            ' one entry.
            If acquireNextEnumerationIndex Then
                enumeration.ChangeIndex(GetNextAvailableEnumerationIndex(enumeration.FullKey))
                MyBase.Enumerations.Add(enumeration)
            Else
                Dim previous = MyBase.GetEnumeration(enumeration.Index)
                If previous IsNot Nothing Then
                    MyBase.Enumerations.Remove(previous)
                End If

                MyBase.Enumerations.Add(enumeration)
            End If
        End Sub

        ''' <summary>
        ''' Initializes or reset the system enumerations array.
        ''' </summary>
        Private Shared Sub InitializeReservedSystemEnumerations()
            ' An enumeration's position in the group becomes its index. For example, 100 entries
            ' fill 0–99, and a 101st entry throws.
            Dim enumerationManager As EnumerationCollection = GetGeneralEnumerationManagerSmartSenseGroupEnumerations()
            For i As Integer = 0 To enumerationManager.Count - 1
                If i <= ReservedSystemEnumerationMaximumIndex Then
                    _ReservedSystemEnumerations.Add(i, enumerationManager(i).FullKey)
                Else
                    Throw New NoMoreSmartSenseEnumerationAvailableException($"No more reserved system enumeration available. Maximum is {UserEnumerationMinimumIndex}.")
                End If
            Next
        End Sub

        ''' <summary>
        ''' Registers the system enumerations to this instance.
        ''' </summary>
        Protected Overrides Sub RegisterSystemEnumerations()

            ' Add the smart sense package enumerations
            For Each enumeration In ReservedSystemEnumerations
                ' System enumerations are added at their reserved indexes, bypassing the
                ' next-index lookup.
                Me.RegisterSystemEnumeration(enumeration.Key, enumeration.Value)
            Next
        End Sub


        ''' <summary>
        ''' Adds a system enumeration to the instance.
        ''' </summary>
        Private Sub RegisterSystemEnumeration(index As Integer, fullKey As String)
            MyBase.AddEnumeration(index, fullKey)
        End Sub

    End Class

End Namespace
