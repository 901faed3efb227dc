Imports System.Text.RegularExpressions
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Shared.Xml
Imports System.Collections.Generic
Imports System.Xml

Namespace Platforms.Common.DeviceTemplates
    ''' <summary>
    ''' Represents the MemoryMap component.
    ''' </summary>
    Public Class MemoryMapComponent
        Inherits DeviceTemplateComponent

#Region " Attributes "

        ''' <summary>
        ''' Keys are lower-cased entry names, so lookups through GetEntry ignore case.
        ''' </summary>
        Private m_Entries As New Dictionary(Of String, MemoryMapEntry)

#End Region

#Region " Properties "

        ''' <summary>
        ''' Gets the list of entries.
        ''' </summary>
        Public ReadOnly Property Entries() As Dictionary(Of String, MemoryMapEntry)
            Get
                Return m_Entries
            End Get
        End Property

#End Region

#Region " Initialization "

        ''' <summary>
        ''' Creates a new <see cref="MemoryMapComponent"></see> from the given XML element.
        ''' </summary>
        Public Sub New(node As XmlNode, template As DeviceTemplate)
            MyBase.New(node, template)

            ' Every child element becomes an entry in document order. The order matters because an
            ' "auto" offset is computed from the entry just before it.
            Dim xmlEntries As XmlNodeList = node.SelectNodes("child::*")
            Dim previousEntry As MemoryMapEntry = Nothing

            For Each xmlEntry As XmlNode In xmlEntries
                Dim newEntry = New MemoryMapEntry(xmlEntry, previousEntry, template)
                previousEntry = newEntry

                ' ToLower uses the current culture. Two elements whose names differ only in case
                ' make Add throw ArgumentException.
                Me.m_Entries.Add(newEntry.Name.ToLower(), newEntry)
            Next
        End Sub

        ''' <summary>
        ''' Returns Nothing when no entry has that name. A name of Nothing throws
        ''' NullReferenceException.
        ''' </summary>
        Public Function GetEntry(name As String) As MemoryMapEntry
            If Me.m_Entries.ContainsKey(name.ToLower()) Then
                Return Me.m_Entries(name.ToLower())
            End If

            Return Nothing
        End Function

#End Region
    End Class

    ''' <summary>
    ''' Represents an entry within a MemoryMap component.
    ''' </summary>
    Public Class MemoryMapEntry
        Private m_Name As String
        Private m_FileId As Integer
        Private m_Offset As Integer
        Private m_ElementLength As Integer
        Private m_Length As Integer
        Private m_IncludeInSynchronization As Boolean
        Private m_IncludeInFullSynchronization As Boolean
        Private m_OffsetBefore As Integer
        Private m_Quantity As Integer
        Private m_MinimumVersion As Version
        Private m_Requirements As New List(Of String)

        ''' <summary>
        ''' Gets the name of the corresponding MemoryMapComponent entry.
        ''' </summary>
        ''' <remarks>The name is also the name of the corresponding <see cref="AdvancedConfigurableResource"></see> component.</remarks>
        Public ReadOnly Property Name() As String
            Get
                Return m_Name
            End Get
        End Property

        ''' <summary>
        ''' Gets the ID of the file containing the data corresponding to the entry.
        ''' </summary>
        Public ReadOnly Property FileId() As Integer
            Get
                Return m_FileId
            End Get
        End Property

        ''' <summary>
        ''' Gets the offset of the data within the file corresponding to the FileId.
        ''' </summary>
        ''' <remarks>The offset corresponds to the start of the full entry, not just the first element in the entry.</remarks>
        Public ReadOnly Property FileOffset() As Integer
            Get
                Return Me.m_Offset
            End Get
        End Property

        ''' <summary>
        ''' Gets the total length of the entry.
        ''' </summary>
        Public ReadOnly Property TotalLength() As Integer
            Get
                Return Me.m_Length
            End Get
        End Property

        ''' <summary>
        ''' Gets a value indicating whether the entry is included in the event-based synchronization sequence.
        ''' </summary>
        Public ReadOnly Property IncludeInSynchronization() As Boolean
            Get
                Return m_IncludeInSynchronization
            End Get
        End Property

        ''' <summary>
        ''' Gets a value indicating whether the entry is included in the full synchronization sequence.
        ''' </summary>
        Public ReadOnly Property IncludeInFullSynchronization() As Boolean
            Get
                Return m_IncludeInFullSynchronization
            End Get
        End Property

        ''' <summary>
        ''' Gets the length of the delta-sync alignment between the start of the entry and the previous entry.
        ''' </summary>
        Public ReadOnly Property OffsetBefore() As Integer
            Get
                Return m_OffsetBefore
            End Get
        End Property

        Public ReadOnly Property ElementLength() As Integer
            Get
                Return m_ElementLength
            End Get
        End Property

        ''' <summary>
        ''' Gets the number of elements in the map entry.
        ''' </summary>
        Public ReadOnly Property Quantity() As Integer
            Get
                Return m_Quantity
            End Get
        End Property

        Public ReadOnly Property MinimumVersion() As Version
            Get
                Return m_MinimumVersion
            End Get
        End Property

        Public ReadOnly Property Requirements() As List(Of String)
            Get
                Return m_Requirements
            End Get
        End Property

        ''' <summary>
        ''' Creates a new <see cref="MemoryMapEntry"></see> with the specified information.
        ''' </summary>
        ''' <param name="name">[in] Name of the entry.</param>
        ''' <param name="fileId">[in] Identifier of the file containing the entry's data.</param>
        ''' <param name="offset">[in] Offset of the entry's data within the specified file.</param>
        ''' <param name="size">[in] Size of the entry's data.</param>
        Public Sub New(name As String, fileId As Integer, offset As Integer, size As Integer)
            m_Name = name
            m_FileId = fileId
            m_Offset = offset
            m_Length = size
        End Sub

        ''' <summary>
        ''' Creates a new <see cref="MemoryMapEntry"></see> from the XML node.
        ''' </summary>
        Public Sub New(node As XmlNode, previousEntry As MemoryMapEntry, template As DeviceTemplate)
            ' The element name is the entry name. CreateResource matches it against ComponentName.
            m_Name = node.Name
            m_FileId = XmlTools.GetAttributeValue("fileId", node, 0)
            ' OffsetBefore is only stored. It does not take part in the offset calculation below.
            m_OffsetBefore = XmlTools.GetAttributeValue("offsetBefore", node, 0)

            Dim offsetValue As String = XmlTools.GetAttributeValue("offset", node, "0")
            ' With "auto", the first entry starts at 0 and each later one starts where the
            ' previous ends, regardless of the previous entry's fileId. Example: previous offset
            ' 16 with length 8 gives 24.
            If offsetValue.Equals("auto", StringComparison.InvariantCultureIgnoreCase) Then
                If previousEntry Is Nothing Then
                    m_Offset = 0
                Else
                    m_Offset = previousEntry.FileOffset + previousEntry.TotalLength
                End If
            Else
                ' Implicit String-to-Integer conversion; non-numeric text throws
                ' InvalidCastException.
                m_Offset = offsetValue
            End If

            Dim lengthValue As String = XmlTools.GetAttributeValue("length", node, "0")
            If lengthValue.Contains("*") Then
                ' "Q*L" gives Quantity Q and length Q times L. Example: "4*8" gives Quantity 4,
                ' TotalLength 32, ElementLength 8. The regex is unanchored, so text after the
                ' matched digits is ignored.
                Dim match As Match = Regex.Match(lengthValue, "\s*(?<Quantity>\d+)?\s*\*\s*(?<Length>\d+)")

                If match.Success AndAlso Not String.IsNullOrEmpty(match.Groups("Quantity").Value) Then
                    m_Quantity = match.Groups("Quantity").Value
                    m_Length = Me.m_Quantity * match.Groups("Length").Value
                ElseIf match.Success Then
                    ' "*L" takes the quantity from the template's maximum for this component name.
                    ' Example: maximum 6 and "*8" give TotalLength 48.
                    m_Quantity = template.GetComponentMaximumQuantity(Name)
                    m_Length = Me.m_Quantity * match.Groups("Length").Value
                Else
                    m_Length = 0
                End If

                If match.Success Then m_ElementLength = match.Groups("Length").Value
            Else
                ' Without "*", Quantity stays 0 and the single element spans the whole length.
                m_Length = lengthValue
                m_ElementLength = m_Length
            End If

            Dim includeInSync As String = XmlTools.GetAttributeValue("sync", node, "false")
            ' Only "true", after trimming and ignoring case, sets either flag. Any other text
            ' leaves it False.
            If String.Equals(includeInSync.Trim(), "true", StringComparison.InvariantCultureIgnoreCase) Then
                m_IncludeInSynchronization = True
            End If
            includeInSync = XmlTools.GetAttributeValue("fullSync", node, "false")
            If String.Equals(includeInSync.Trim(), "true", StringComparison.InvariantCultureIgnoreCase) Then
                m_IncludeInFullSynchronization = True
            End If

            Dim minVerstr As String = XmlTools.GetAttributeValue("minVersion", node, "0.0")
            ' Version needs at least major.minor. A value such as "2" throws ArgumentException.
            m_MinimumVersion = New Version(minVerstr)

            Dim requirements As String = XmlTools.GetAttributeValue("requirements", node, [String].Empty)
            ' Entries are comma-separated and trimmed, and blank ones are dropped. So "a, ,b"
            ' yields "a" and "b".
            Dim reqArray As String() = requirements.Split(",".ToCharArray(), StringSplitOptions.RemoveEmptyEntries)
            For Each requirement As String In reqArray
                If requirement.Trim().Length > 0 Then m_Requirements.Add(requirement.Trim())
            Next
        End Sub

        Public Function CreateResource(platform As Platform) As AdvancedConfigurableResource
            ' -1 is passed as the index when no specific instance is wanted.
            Return CreateResource(platform, -1)
        End Function

        ''' <summary>
        ''' Uses the first resource type whose ResourceConfigurationInfoAttribute ComponentName
        ''' equals Name, ignoring case, and returns Nothing if none does. The type needs a
        ''' constructor taking the index, or Activator throws MissingMethodException.
        ''' </summary>
        Public Function CreateResource(platform As Platform, index As Integer) As AdvancedConfigurableResource
            For Each resourceType As Type In platform.GetAllResourceTypes()
                If resourceType.IsDefined(GetType(ResourceConfigurationInfoAttribute), True) AndAlso
                   String.Equals(DirectCast(resourceType.GetCustomAttributes(GetType(ResourceConfigurationInfoAttribute), True)(0), ResourceConfigurationInfoAttribute).ComponentName, Me.Name, StringComparison.InvariantCultureIgnoreCase) Then
                    Dim resource As AdvancedConfigurableResource = Activator.CreateInstance(resourceType, index)

                    Return resource
                End If
            Next

            Return Nothing
        End Function
    End Class
End Namespace
