' Keeps the device's state-text enumerations, serves them to enumeration editors through
' IEnumerationManager, stores them as XML in the EnumerationXml property, and flattens them into
' an entry table (Sat) and a string array (Strings) whenever configuration data is requested.
' Enumerations enter m_Enumerations through its Inserting and Inserted events, which assign
' numeric keys, renumber members and link each enumeration back to this manager.
' GetConfigurationData calls BuildStringTable, which first adds enumerations for boolean-format
' resources and then writes one table entry per enumeration. BackupState opens an edit that
' RestoreState or SaveState later closes; without a prior BackupState those two change nothing.
Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports System.Runtime.Serialization
Imports System.Xml

Imports Braretix.Shared
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Serialization
Imports Braretix.Shared.Serialization.Xml

Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.CustomEnumerations
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.Platforms.Bacnet

Namespace Configuration.Bacnet

    <Serializable(), DefaultResourceMode(ResourceMode.SingleIndex Or ResourceMode.SingleResource Or ResourceMode.SharingAllowed Or ResourceMode.InactiveAllowed),
     FixedResourceQuantity(1),
     ResourceConfigurationInfo("StateText")>
    Public Class StateTextResource
        Inherits BacnetResource
        Implements IEnumerationManager

#Region "Public constants"
        ''' <summary>
        ''' Also returned as the manager key, so resources and editors can find this manager by the
        ''' same short string.
        ''' </summary>
        Public Const Key As String = "ST"
#End Region

#Region "Private fields"
        ''' <summary>
        ''' Snapshot taken by BackupState; Nothing means no edit is open, so HasChanges returns
        ''' False and RestoreState and SaveState skip their work.
        ''' </summary>
        Private m_BackupEnumerations As EnumerationCollection = Nothing
        ''' <summary>
        ''' Declared WithEvents so the Inserting and Inserted handlers below run for every Add,
        ''' including after RestoreState swaps in another collection. The serialization constructor
        ''' leaves it unset; DeserializeProperty assigns it when it reaches EnumerationXml.
        ''' </summary>
        <NonSerialized()> Private WithEvents m_Enumerations As EnumerationCollection

        ''' <summary>
        ''' Created in both constructors, but nothing in this class adds to it.
        ''' </summary>
        <NonSerialized()> Private m_Groups As EnumerationGroupCollection
#End Region

#Region "Public properties"
        Public ReadOnly Property Enumerations As EnumerationCollection Implements IEnumerationContainer.Enumerations
            Get
                Return m_Enumerations
            End Get
        End Property
        Public ReadOnly Property Groups As EnumerationGroupCollection Implements IEnumerationContainer.Groups
            Get
                Return m_Groups
            End Get
        End Property

        Private ReadOnly Property IsReadOnlyEnumerationManager As Boolean Implements IEnumerationManager.IsReadOnly
            Get
                Return False
            End Get
        End Property
        Private ReadOnly Property ManagerName As String Implements IEnumerationManager.ManagerName
            Get
                Return "State Text Enumerations"
            End Get
        End Property
        Private ReadOnly Property ManagerKey As String Implements IEnumerationManager.ManagerKey
            Get
                Return StateTextResource.Key
            End Get
        End Property
        Private ReadOnly Property SupportsEnumerationGroups As Boolean Implements IEnumerationManager.SupportsGroups
            Get
                Return False
            End Get
        End Property
        Private ReadOnly Property AreRangeMembersSupported As Boolean Implements IEnumerationManager.SupportsRangeMembers
            Get
                Return False
            End Get
        End Property
        ''' <summary>
        ''' Member values run from 1 to 255, matching the 1-based renumbering in
        ''' OnEnumerationsInserting and the 8-bit NumberOfStrings field of each table entry.
        ''' </summary>
        Private ReadOnly Property ManagerMinValue As Double Implements IEnumerationManager.MinValue
            Get
                Return 1
            End Get
        End Property
        Private ReadOnly Property ManagerMaxValue As Double Implements IEnumerationManager.MaxValue
            Get
                Return 255
            End Get
        End Property
        ''' <summary>
        ''' Matches the 16-character size given to each element of Strings and to each string
        ''' BuildStringTable creates.
        ''' </summary>
        Private ReadOnly Property MaximumEnumerationMemberLength As Integer Implements IEnumerationManager.MaximumMemberNameLength
            Get
                Return 16
            End Get
        End Property
        ''' <summary>
        ''' OnEnumerationsInserting enforces this by renumbering members 1, 2, 3 by position.
        ''' </summary>
        Private ReadOnly Property IsConsecutiveValuesRequired As Boolean Implements IEnumerationManager.MemberValuesMustBeConsecutive
            Get
                Return True
            End Get
        End Property

        Public ReadOnly Property Sat As DynamicArrayProperty(Of StateTextSatEntryProperty)
            Get
                Return DirectCast(Me.Properties("Sat"), DynamicArrayProperty(Of StateTextSatEntryProperty))
            End Get
        End Property
        Public ReadOnly Property Strings As DynamicArrayProperty(Of StringProperty)
            Get
                Return DirectCast(Me.Properties("Strings"), DynamicArrayProperty(Of StringProperty))
            End Get
        End Property

        <SearchableProperty(False)>
        Public ReadOnly Property EnumerationXml As StringProperty
            Get
                Return DirectCast(Me.Properties("EnumerationXml"), StringProperty)
            End Get
        End Property

        Public ReadOnly Property GeneratesEnumerationKeys As Boolean Implements IEnumerationManager.GeneratesEnumerationKeys
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Compares the concatenated per-enumeration serialization XML of the snapshot and the live
        ''' list; any added, removed, reordered or edited enumeration changes the string and makes
        ''' this True.
        ''' </summary>
        Public ReadOnly Property HasChanges As Boolean Implements IEnumerationManager.HasChanges
            Get
                If Me.m_BackupEnumerations Is Nothing Then Return False

                ' Compare original and current enumerations
                Dim originalXml As String = (String.Concat(From en In Me.m_BackupEnumerations Select en.GetSerializationXml()))
                Dim currentXml As String = (String.Concat(From en In Me.m_Enumerations Select en.GetSerializationXml()))

                Return (currentXml <> originalXml)
            End Get
        End Property
#End Region

#Region "Construction"
        ''' <summary>
        ''' Assigning the WithEvents field here hooks the insertion handlers before any enumeration
        ''' can be added.
        ''' </summary>
        Public Sub New(index As Integer)
            MyBase.New(index)

            ' Lists
            Me.m_Groups = New EnumerationGroupCollection()
            Me.m_Enumerations = New EnumerationCollection()
        End Sub
        ''' <summary>
        ''' Only the groups are created here; the enumeration list comes from EnumerationXml during
        ''' property deserialization.
        ''' </summary>
        Protected Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)

            ' Lists
            Me.m_Groups = New EnumerationGroupCollection()
        End Sub
#End Region

#Region "IConfigurableObject implementation"
        ''' <summary>
        ''' Sat and Strings are not serialized because BuildStringTable clears and regenerates them
        ''' on every GetConfigurationData; EnumerationXml is left out of the binary stream and holds
        ''' the enumerations as UTF-8 XML instead.
        ''' </summary>
        Protected Overrides Sub InitializeProperties()
            MyBase.Properties.Add(New DynamicArrayProperty(Of StateTextSatEntryProperty)(Me, "Sat", 0, 64))
            MyBase.Properties.Add(New DynamicArrayProperty(Of StringProperty)(Me, "Strings", 0, 256, 16))
            MyBase.Properties.Add(New StringProperty(Me, "EnumerationXml"))

            Me.Sat.CanBeSerialized = False
            Me.Strings.CanBeSerialized = False

            Me.EnumerationXml.IncludeInBinaryStream = False
            Me.EnumerationXml.Encoding = CharacterEncoding.UTF8

            ' Set standard name
            Me.Name = "State Text Enumerations"
        End Sub
#End Region

#Region "CustomEnumerations.IEnumerationManager implementation"
        Public Function GenerateEnumerationKey() As String Implements IEnumerationManager.GenerateEnumerationKey
            Return String.Empty
        End Function
        Public Function GetEnumerationFromKey(key As String) As Enumeration Implements IEnumerationManager.GetEnumerationFromKey
            Return Me.m_Enumerations(key)
        End Function
        Public Function GetEnumerationFromName(name As String) As Enumeration Implements IEnumerationManager.GetEnumerationFromName
            Return Me.m_Enumerations.GetEnumerationFromName(name)
        End Function
        Public Function GetEnumerationFromMembers(members As List(Of EnumMemberLookupInfo), exactMembers As Boolean) As Enumeration Implements IEnumerationManager.GetEnumerationFromMembers
            Return Me.m_Enumerations.GetEnumerationFromMembers(members, exactMembers)
        End Function
#End Region

#Region "Public methods"
        ''' <summary>
        ''' The table is rebuilt first so the base class packs data that reflects the current
        ''' enumerations.
        ''' </summary>
        Public Overrides Function GetConfigurationData() As IResourceConfigurationData
            ' Automatically create the enumerations list
            Me.BuildStringTable()

            Return MyBase.GetConfigurationData()
        End Function

        ''' <summary>
        ''' Without a device platform both limits stay at Integer.MaxValue, so every enumeration and
        ''' string is written. Example with a string limit of 4: enumeration A with 2 members gets
        ''' offset 0 and count 2; B with 3 members gets offset 2 and count Min(3, 4-2) = 2, so only
        ''' its first two strings are stored; a later C gets offset 4 and count 0.
        ''' </summary>
        Private Sub BuildStringTable()
            Me.Sat.Clear()
            Me.Strings.Clear()

            Dim satMaximumCount As Integer = Integer.MaxValue
            Dim stringsMaximumCount As Integer = Integer.MaxValue
            If MyBase.DevicePlatform IsNot Nothing Then
                satMaximumCount = CType(MyBase.DevicePlatform, BacnetPlatform).DeviceTemplate.GetComponentMaximumQuantity("StateTextEnumerations")
                stringsMaximumCount = CType(MyBase.DevicePlatform, BacnetPlatform).DeviceTemplate.GetComponentMaximumQuantity("StateTextStrings")
            End If

            ' Runs first so that enumerations created for boolean-format resources are included in
            ' the table built below.
            Me.CreateEnumsForBinaryObjects()

            For Each en As Enumeration In Me.m_Enumerations
                ' Reaching the entry limit ends the whole build, so later enumerations get neither
                ' an entry nor strings.
                If (Me.Sat.Elements.Count >= satMaximumCount) Then Return

                Dim satEntry As New StateTextSatEntryProperty(Me.Sat, "Entry #" & Me.Sat.Elements.Count)
                ' Computed before any of this enumeration's strings are added, using the same
                ' limit as the inner loop, so it equals the number of strings the loop actually
                ' copies.
                satEntry.NumberOfStrings.Value = Math.Min(en.Members.Count, Math.Max(0, stringsMaximumCount - Me.Strings.Elements.Count))
                satEntry.StringOffset.Value = Me.Strings.Elements.Count
                ' Keys are numeric strings assigned by OnEnumerationsInserting, so the conversion
                ' succeeds for enumerations added through the collection.
                satEntry.EnumerationId.Value = CDbl(en.Key)
                Me.Sat.Add(satEntry)

                For Each member As IEnumerationMember In en.Members
                    ' Stops copying strings at the device limit; the entry records only the strings
                    ' that fit.
                    If (Me.Strings.Elements.Count >= stringsMaximumCount) Then Exit For

                    Dim strProp As New StringProperty(Me.Strings, "String #" & Me.Strings.Elements.Count, 16)
                    strProp.Value = member.TextValue
                    Me.Strings.Add(strProp)
                Next
            Next
        End Sub
        ''' <summary>
        ''' Gives each enumeration-capable resource whose format is boolean a two-member enumeration
        ''' named after its texts, reusing one by name when it exists so resources with identical
        ''' texts share it. Each resource returned is cast to BacnetResource by the loop, so a
        ''' resource of another type throws InvalidCastException.
        ''' </summary>
        Public Sub CreateEnumsForBinaryObjects()
            Dim enResources As List(Of IEnumerationResource) = Me.ResourceManager.GetResources(Of IEnumerationResource)(True)

            Dim needsInit As Boolean
            For Each enRes As BacnetResource In enResources

                ' If it has BooleanFormat, generate a enumaration for it
                ' Except if it's Active/Inactive
                If (TypeOf enRes.ResourceFormat Is BooleanFormat) Then
                    Dim enFormat As BooleanFormat = DirectCast(enRes.ResourceFormat, BooleanFormat)
                    Dim enName As String = String.Format("{0} / {1}", enFormat.TrueText, enFormat.FalseText)
                    ' Example: TrueText "On" and FalseText "Off" give "On / Off"; "Active /
                    ' Inactive" in any letter case is skipped and the resource keeps its current
                    ' enumeration.
                    If (enName.ToLower() <> "active / inactive") Then

                        Dim objEn As Enumeration = Me.m_Enumerations.GetEnumerationFromName(enName)
                        If (objEn Is Nothing) Then
                            objEn = New Enumeration(enName)
                            ' The false text gets value 1 and the true text 2; the insertion
                            ' handler renumbers by position, which yields the same values for this
                            ' order.
                            objEn.Members.Add(New FixedValueEnumerationMember(enFormat.FalseText, 1))
                            objEn.Members.Add(New FixedValueEnumerationMember(enFormat.TrueText, 2))
                            ' Adding fires OnEnumerationsInserting, which assigns the key and can
                            ' throw ArgumentException at the device limit; that exception leaves
                            ' this method and GetConfigurationData.
                            Me.m_Enumerations.Add(objEn)

                            needsInit = True
                        End If

                        DirectCast(enRes, IEnumerationResource).Enumeration = objEn
                    End If
                End If

            Next

            ' Only newly created enumerations trigger a background device reconfiguration, and
            ' only when the platform supports background operations.
            If needsInit AndAlso MyBase.DevicePlatform IsNot Nothing AndAlso MyBase.DevicePlatform.SupportsBackgroundOperations Then
                Me.ConfigureDeviceAsync(MyBase.DevicePlatform)
            End If
        End Sub

        ''' <summary>
        ''' The clone is what RestoreState reinstates and what HasChanges and SaveState compare
        ''' against.
        ''' </summary>
        Public Sub BackupState() Implements IEnumerationManager.BackupState
            ' Backup all enumerations
            Me.m_BackupEnumerations = Me.m_Enumerations.Clone()
        End Sub
        ''' <summary>
        ''' The snapshot object itself becomes the live list, and the WithEvents assignment moves
        ''' the insertion handlers to it; clearing the backup makes a second call do nothing.
        ''' </summary>
        Public Sub RestoreState() Implements IEnumerationManager.RestoreState
            If (Me.m_BackupEnumerations IsNot Nothing) Then
                ' Restore enumerations
                Me.m_Enumerations = Me.m_BackupEnumerations
                ' Reset backup
                Me.m_BackupEnumerations = Nothing
            End If
        End Sub
        ''' <summary>
        ''' Saves and reconfigures the device only when the full XML of the live list differs from
        ''' the snapshot's; the backup is cleared in every case, closing the edit.
        ''' </summary>
        Public Sub SaveState() Implements IEnumerationManager.SaveState
            If (Me.m_BackupEnumerations IsNot Nothing) AndAlso Not (Me.GetEnumerationsXml(Me.m_Enumerations) = Me.GetEnumerationsXml(Me.m_BackupEnumerations)) Then
                Me.Save()
                Me.ConfigureDeviceAsync(MyBase.DevicePlatform)
            End If

            Me.m_BackupEnumerations = Nothing
        End Sub
#End Region

#Region "Overridden methods"
        ''' <summary>
        ''' EnumerationXml is written from the live enumerations rather than its stored value,
        ''' wrapped with a relative file path, so serialized output is current even if InternalSave
        ''' has not run.
        ''' </summary>
        Protected Overrides Sub SerializeProperty(prop As ObjectProperty, info As SerializationInfo)
            If (prop Is Me.EnumerationXml) Then
                info.AddValue(Me.EnumerationXml.Name, New OuterableObject("Config\Bacnet\StateText.xml", Me.GetEnumerationsXml(Me.m_Enumerations)))
            Else
                MyBase.SerializeProperty(prop, info)
            End If
        End Sub
        ''' <summary>
        ''' The base call fills EnumerationXml.Value first, which is then parsed into a fresh list;
        ''' an empty value yields an empty list, while malformed XML makes LoadXml throw.
        ''' </summary>
        Protected Overrides Sub DeserializeProperty(prop As ObjectProperty, info As SerializationInfo)
            MyBase.DeserializeProperty(prop, info)

            If (prop Is Me.EnumerationXml) Then
                If Not String.IsNullOrEmpty(Me.EnumerationXml.Value) Then
                    ' Reload enumerations
                    Dim xmlDoc As New XmlDocument()
                    xmlDoc.LoadXml(Me.EnumerationXml.Value)

                    Me.m_Enumerations = New EnumerationCollection()
                    For Each enumerationNode As XmlNode In xmlDoc.SelectNodes("/Enumerations/Enumeration")
                        ' Each Add passes through OnEnumerationsInserting, which keeps a non-empty
                        ' stored key only while Deserializing is True.
                        Me.m_Enumerations.Add(New Enumeration(enumerationNode, False))
                    Next
                Else
                    Me.m_Enumerations = New EnumerationCollection()
                End If
            End If
        End Sub
        ''' <summary>
        ''' Refreshes EnumerationXml from the live list before the base save persists the
        ''' properties.
        ''' </summary>
        Protected Overrides Sub InternalSave()
            Me.EnumerationXml.Value = Me.GetEnumerationsXml(Me.m_Enumerations)

            MyBase.InternalSave()
        End Sub

        ''' <summary>
        ''' Writes an indented document with an Enumerations root and each enumeration's own XML
        ''' inside it; DeserializeProperty reads it back via the path /Enumerations/Enumeration. The
        ''' string is read after the XML writer is disposed, so the closing root element has been
        ''' flushed into it.
        ''' </summary>
        Private Function GetEnumerationsXml(enumerations As EnumerationCollection) As String
            Dim sb As String
            Using sw As New System.IO.StringWriter()
                Using xmlDoc As New System.Xml.XmlTextWriter(sw)
                    xmlDoc.Formatting = System.Xml.Formatting.Indented
                    xmlDoc.WriteStartElement("Enumerations")
                    For Each enumeration As Enumeration In enumerations
                        enumeration.WriteXml(xmlDoc)
                    Next
                    xmlDoc.WriteEndElement()
                End Using
                sb = sw.ToString()
            End Using
            Return sb
        End Function
#End Region

#Region "Private methods"
        ''' <summary>
        ''' Assigns the smallest non-negative integer key not yet used, unless an enumeration with a
        ''' key is being loaded during deserialization. Existing keys must parse as integers or CInt
        ''' throws.
        ''' </summary>
        Private Sub OnEnumerationsInserting(sender As Object, e As CancelPowerListEventArgs(Of Enumeration)) Handles m_Enumerations.Inserting
            If String.IsNullOrEmpty(e.Element.Key) OrElse Not Me.Deserializing Then
                ' Find key for enumeration
                Dim keys(Me.m_Enumerations.Count - 1) As Integer
                For i As Integer = 0 To Me.m_Enumerations.Count - 1
                    keys(i) = CInt(Me.m_Enumerations(i).Key)
                Next

                ' Example: keys 3, 0, 1 sort to 0, 1, 3; newKey matches 0 and 1, then differs from
                ' 3 at value 2, so the new key is "2". With no gaps the result is the count, e.g.
                ' keys 0, 1 give "2".
                System.Array.Sort(keys)

                Dim newKey As Integer = 0
                For i As Integer = 0 To keys.Length - 1
                    If (newKey <> keys(i)) Then Exit For
                    newKey += 1
                Next
                e.Element.Key = CStr(newKey)

                ' Walks backwards so RemoveAt does not shift members not yet visited; only
                ' fixed-value members survive, which the cast in the next loop relies on.
                For i As Integer = e.Element.Members.Count - 1 To 0 Step -1
                    If (TypeOf e.Element.Members(i) IsNot FixedValueEnumerationMember) Then
                        e.Element.Members.RemoveAt(i)
                    End If
                Next

                ' Validate numeric values
                For i As Integer = 0 To e.Element.Members.Count - 1
                    ' Values follow position, e.g. members Off and On become 1 and 2, keeping them
                    ' consecutive from the manager's minimum of 1.
                    CType(e.Element.Members(i), FixedValueEnumerationMember).NumericValue = i + 1
                Next

                ' Check maximum enumeration count
                If (Me.DevicePlatform IsNot Nothing) Then
                    Dim maxEnumerationCount As Integer = CType(Me.DevicePlatform, BacnetPlatform).DeviceTemplate.GetComponentMaximumQuantity("StateTextEnumerations")
                    ' Count does not yet include the element being inserted, so with a limit of 10
                    ' the eleventh is rejected when Count is 10; the element's key and members
                    ' have already been changed by then.
                    If (Me.m_Enumerations.Count >= maxEnumerationCount) Then
                        Throw New ArgumentException(String.Format("The maximum number of enumerations ({0}) has been reached.", maxEnumerationCount))
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Gives each inserted enumeration a back-reference to this manager.
        ''' </summary>
        Private Sub OnEnumerationInserted(sender As Object, e As PowerListEventArgs(Of Enumeration)) Handles m_Enumerations.Inserted
            e.Element.SetManager(Me)
        End Sub
#End Region

    End Class

    ''' <summary>
    ''' One entry of the state-text table that BuildStringTable fills: the enumeration's key, the
    ''' index of its first string in Strings and how many strings follow from there.
    ''' </summary>
    Public Class StateTextSatEntryProperty
        Inherits StructureProperty

#Region "Public properties"
        Public ReadOnly Property EnumerationId As ScalarProperty
            Get
                Return DirectCast(Me.GetElement("EnumerationId"), ScalarProperty)
            End Get
        End Property
        Public ReadOnly Property StringOffset As ScalarProperty
            Get
                Return DirectCast(Me.GetElement("StringOffset"), ScalarProperty)
            End Get
        End Property
        Public ReadOnly Property NumberOfStrings As ScalarProperty
            Get
                Return DirectCast(Me.GetElement("NumberOfStrings"), ScalarProperty)
            End Get
        End Property
#End Region

#Region "Construction"
        Public Sub New(owner As Object, name As String)
            MyBase.New(owner, name)

            ' The offset is 16-bit and the count 8-bit, so a single enumeration can list at most
            ' 255 strings, matching the manager's maximum member value.
            MyBase.AddNewElement(New ScalarProperty(Me, "EnumerationId", ScalarPropertyType.UnsignedInteger16Bits))
            MyBase.AddNewElement(New ScalarProperty(Me, "StringOffset", ScalarPropertyType.UnsignedInteger16Bits))
            MyBase.AddNewElement(New ScalarProperty(Me, "NumberOfStrings", ScalarPropertyType.UnsignedInteger8Bits))
        End Sub
#End Region

    End Class

End Namespace
