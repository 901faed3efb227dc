' Maps resource types to shared status network variables on a ShortStack device. The definitions
' come from an embedded XML resource: each element is turned into an info object through a type
' registry keyed by lowercased class name. An info object gives, for one resource type, a group
' size, a start index and format strings for the variable's name and type. The 1-based first and
' last index of a resource's group fill those strings. GetNetworkVariableStatusResource reuses a
' status resource whose type matches, or creates and activates one.
' DeactivateNetworkVariableStatusResource resets it to a generic name and type once its last
' association goes away.
Imports System
Imports System.Collections.Generic
Imports Braretix.Network.Data.Lon
Imports Braretix.Gpl.Model.Platforms.ShortStack
Imports Braretix.Shared.Xml
Imports System.Xml

Namespace Configuration.ShortStack

    Public Class ShortStackNetworkVariableStatusHelper

#Region " Constructor(s) "

        ''' <summary>
        ''' Runs once per process before first use. It creates the registry and registers the base
        ''' info type, so an element named ShortStackNetworkVariableStatusInfo, in any case,
        ''' resolves to it.
        ''' </summary>
        Shared Sub New()
            If _NvStatusInfoTypes Is Nothing Then
                _NvStatusInfoTypes = New Dictionary(Of String, Type)()
            End If

            RegisterInfo(GetType(ShortStackNetworkVariableStatusInfo))
        End Sub

#End Region

#Region " Variable(s) "

        Private Shared _NvStatusInfoTypes As Dictionary(Of String, Type)
        ''' <summary>
        ''' Process-wide cache of the embedded definitions, filled on first use by
        ''' LoadDefaultInfoTypes.
        ''' </summary>
        Private Shared _DefaultNvStatusInfo As List(Of ShortStackNetworkVariableStatusInfo)

        ''' <summary>
        ''' Points at the shared cache after LoadDefaultInfoTypes, so definitions added through this
        ''' instance also go into the shared list.
        ''' </summary>
        Private m_NvStatusInfo As List(Of ShortStackNetworkVariableStatusInfo)

#End Region

#Region " Public Methods "

        Public Sub LoadDefaultInfoTypes()
            ' The embedded XML is read and parsed only the first time. Later calls just point this
            ' instance at the cached list.
            If (_DefaultNvStatusInfo Is Nothing) Then
                Dim defaultContent As String
                Using stream As System.IO.Stream = System.Reflection.Assembly.GetExecutingAssembly.GetManifestResourceStream("Braretix.Gpl.Model.ShortStackNetworkVariableStatusResourceDefinitions.xml")
                    ' VB array bounds are inclusive, so Length - 1 gives a buffer of exactly
                    ' Length bytes.
                    Dim bytes(CInt(stream.Length - 1)) As Byte
                    stream.Read(bytes, 0, bytes.Length)
                    ' Decoded as ASCII.
                    defaultContent = System.Text.Encoding.ASCII.GetString(bytes)
                End Using
                _DefaultNvStatusInfo = New List(Of ShortStackNetworkVariableStatusInfo)()
                ' Must be set before LoadXmlDefinitions, which appends to m_NvStatusInfo; this way
                ' the parsed entries fill the shared cache.
                m_NvStatusInfo = _DefaultNvStatusInfo
                LoadXmlDefinitions(defaultContent)
            Else
                m_NvStatusInfo = _DefaultNvStatusInfo
            End If
        End Sub

        Public Sub LoadXmlDefinitions(infoXml As String)
            Dim doc As New XmlDocument()
            doc.LoadXml(infoXml)
            ' Every child of the root element is one definition. Its element name picks the info
            ' class, and that class's XmlNode constructor reads the attributes.
            Dim infosNodes As XmlNodeList = doc.SelectNodes("/NetworkVariableStatusDefinitions/*")

            For Each infoNode As XmlNode In infosNodes
                m_NvStatusInfo.Add(Activator.CreateInstance(GetNvStatusInfoFromName(infoNode.Name), infoNode))
            Next
        End Sub

        Public Shared Function GetNvStatusInfoFromName(infoName As String) As Type
            Dim returnValue As Type
            ' Matching ignores case: both the element name and the registered class names are
            ' lowercased.
            Dim sInfoName As String = infoName.ToLower()

            If (_NvStatusInfoTypes.ContainsKey(sInfoName)) Then
                returnValue = _NvStatusInfoTypes(sInfoName)
            Else
                Throw New NotImplementedException(String.Format("The network variable status info name '{0}' is not supported.", infoName))
            End If

            Return returnValue
        End Function

        Public Shared Sub RegisterInfo(infoType As Type)
            If Not (GetType(ShortStackNetworkVariableStatusInfo).IsAssignableFrom(infoType)) Then
                Throw New ArgumentException("The network status info must inherit from ShortStackNetworkVariableStatusInfo.", "infoType")
            Else
                Dim sResourceName As String = infoType.Name.ToLower()

                ' Registering a type whose lowercased name already exists replaces the earlier
                ' entry instead of throwing.
                If (_NvStatusInfoTypes.ContainsKey(sResourceName)) Then
                    _NvStatusInfoTypes.Remove(sResourceName)
                End If

                _NvStatusInfoTypes.Add(sResourceName, infoType)
            End If
        End Sub

        Public Function GetNetworkVariableStatusResource(resourceToAssociate As ResourceUsageInfo) As ShortStackNetworkVariableStatusResource
            Dim statusResource As ShortStackNetworkVariableStatusResource = FindNetworkVariableStatusResource(resourceToAssociate)

            If statusResource Is Nothing Then
                Dim nvoStartIndex As Integer = GetNetworkVariableStatusInfo(resourceToAssociate.GetType).NvoStatusStartIndex
                ' The definition's start index is 1-based, so subtracting 1 gives the index passed
                ' to CreateNextResource. For example, a start index of 1 passes 0.
                statusResource = CType(resourceToAssociate.Project.ResourceManager.CreateNextResource(GetType(ShortStackNetworkVariableStatusResource), Nothing, String.Empty, False, Nothing, nvoStartIndex - 1), ShortStackNetworkVariableStatusResource)
                statusResource.NetworkName.Value = GetNetworkVariableName(resourceToAssociate)
                statusResource.Type = GetNetworkVariableType(resourceToAssociate)
                statusResource.Save()
                ' Name and type are saved before the resource is switched active.
                statusResource.Active = True
            End If

            Return statusResource
        End Function

        Private Function FindNetworkVariableStatusResource(associatedResource As ResourceUsageInfo) As ShortStackNetworkVariableStatusResource
            Dim nvType As TypeFormatInfo = GetNetworkVariableType(associatedResource)
            Dim returnValue As ShortStackNetworkVariableStatusResource = Nothing

            For Each resource As ShortStackNetworkVariableStatusResource In associatedResource.Project.ResourceManager.GetResources(GetType(ShortStackNetworkVariableStatusResource))
                ' Matches on format name only. If several resources match, the last one in the
                ' loop wins.
                If (resource.Type.FormatName = nvType.FormatName) Then
                    returnValue = resource
                    ' The stored type is replaced with the freshly built one, so it picks up the
                    ' current program id and file scope.
                    returnValue.Type = nvType
                End If
            Next

            Return returnValue
        End Function

        Public Sub DeactivateNetworkVariableStatusResource(associatedResource As ResourceUsageInfo)
            ' Only ShortStack platforms in non-temporary projects are affected.
            If Not (TypeOf associatedResource.DevicePlatform Is ShortStackPlatform) OrElse TypeOf associatedResource.Project Is TemporaryProject Then Return

            Dim statusResource As ShortStackNetworkVariableStatusResource = FindNetworkVariableStatusResource(associatedResource)

            If Not statusResource Is Nothing Then
                Dim associationToRemove As ResourceRelationship = statusResource.ResourceManager.GetRelation(associatedResource, statusResource)
                Dim allAssociations As List(Of ResourceRelationship) = statusResource.ResourceManager.GetRelationsAsTarget(statusResource)

                ' The reset happens only when the association being removed is the only one left.
                ' A resource still shared with other sensors stays active.
                If allAssociations.Count <= 1 AndAlso allAssociations.Contains(associationToRemove) Then
                    ' Index is 0-based and the name is 1-based with two digits: index 2 becomes
                    ' nvoStatus03.
                    statusResource.NetworkName.Value = $"nvoStatus{statusResource.Index + 1:00}"
                    statusResource.Type = New TypeFormatInfo("SNVT_count_inc_f")
                    statusResource.SetType()
                    statusResource.Save()
                    statusResource.Active = False
                End If
            End If
        End Sub

        Public Function GetNetworkVariableStatusInfo(resourceType As Type) As ShortStackNetworkVariableStatusInfo
            ' Makes sure the definitions are loaded. Returns Nothing when no definition lists
            ' resourceType; the callers below dereference the result, so every type they pass
            ' needs a definition.
            LoadDefaultInfoTypes()

            For Each statusInfo As ShortStackNetworkVariableStatusInfo In m_NvStatusInfo
                If (resourceType Is statusInfo.Type) Then
                    Return statusInfo
                End If
            Next

            Return Nothing
        End Function

        Public Function GetNetworkVariableName(resourceType As Type, resourceIndex As Integer) As String
            Dim statusInfo As ShortStackNetworkVariableStatusInfo = GetNetworkVariableStatusInfo(resourceType)
            Dim minIdx As Integer = GetMinIndex(statusInfo, resourceIndex)
            Dim maxIdx As Integer = GetMaxIndex(statusInfo, resourceIndex)

            ' The definition's name string receives {0} = first and {1} = last 1-based index of
            ' the group.
            Return String.Format(statusInfo.NetworkVariableName, minIdx, maxIdx)
        End Function

        Public Function GetNetworkVariableName(associatedResource As ResourceUsageInfo) As String
            Return GetNetworkVariableName(associatedResource.GetType(), associatedResource.Index)
        End Function

        Public Function GetNetworkVariableType(associatedResource As ResourceUsageInfo) As TypeFormatInfo
            Dim statusInfo As ShortStackNetworkVariableStatusInfo = GetNetworkVariableStatusInfo(associatedResource.GetType())
            Dim minIdx As Integer = GetMinIndex(statusInfo, associatedResource.Index)
            Dim maxIdx As Integer = GetMaxIndex(statusInfo, associatedResource.Index)
            Return New TypeFormatInfo(String.Format(statusInfo.NetworkVariableFormat, minIdx, maxIdx), Drf.FileScope.First, associatedResource.DevicePlatform.Device.GetService(Of ILonService)().ProgramId)
        End Function

#End Region

#Region " Private Methods "

        Private Function GetMinIndex(resourceInfo As ShortStackNetworkVariableStatusInfo, resourceIndex As Integer) As Integer
            ' First 1-based index of the group. With a group size of 4, index 5 gives (5 \ 4) * 4
            ' + 1 = 5, and index 0 gives 1.
            Return ((resourceIndex \ resourceInfo.NumberOfResourcesPerGroup) * resourceInfo.NumberOfResourcesPerGroup) + 1
        End Function

        Private Function GetMaxIndex(resourceInfo As ShortStackNetworkVariableStatusInfo, resourceIndex As Integer) As Integer
            ' Last 1-based index of the group. With a group size of 4, index 5 gives 4 + 4 = 8,
            ' and index 3 gives 4.
            Return (resourceIndex \ resourceInfo.NumberOfResourcesPerGroup) * resourceInfo.NumberOfResourcesPerGroup + resourceInfo.NumberOfResourcesPerGroup
        End Function

#End Region
    End Class

    ''' <summary>
    ''' One parsed definition. It links a resource type to its status variable's start index, group
    ''' size, and name and format strings.
    ''' </summary>
    Public Class ShortStackNetworkVariableStatusInfo

#Region " Constructor(s) "

        ''' <summary>
        ''' Private, so instances come only from the XmlNode constructor, which
        ''' Activator.CreateInstance selects.
        ''' </summary>
        Private Sub New()
        End Sub

        Public Sub New(node As XmlNode)
            ' The type attribute is a class name inside this namespace. Type.GetType with a name
            ' that is not assembly-qualified returns Nothing if the class is not found.
            Dim typeName As String = "Braretix.Gpl.Model.Configuration.ShortStack." & XmlTools.GetAttributeValue("type", node)
            m_Type = System.Type.GetType(typeName)
            ' Missing attributes default to 1 for the start index and for the group size.
            m_NvoStatusStartIndex = XmlTools.GetAttributeValue("nvoStatusStartIndex", node, 1)
            m_NumberOfResourcesPerGroup = XmlTools.GetAttributeValue("numberPerGroup", node, 1)
            m_NetworkVariableName = XmlTools.GetAttributeValue("networkVariable", node)
            m_NetworkVariableFormat = XmlTools.GetAttributeValue("format", node)
        End Sub

#End Region

#Region " Variable(s) "

        Private m_Type As Type
        Private m_NvoStatusStartIndex As Integer
        Private m_NumberOfResourcesPerGroup As Integer
        Private m_NetworkVariableName As String
        Private m_NetworkVariableFormat As String

#End Region

#Region " Public Properties "

        Public ReadOnly Property Type As Type
            Get
                Return m_Type
            End Get
        End Property

        Public ReadOnly Property NvoStatusStartIndex As Integer
            Get
                Return m_NvoStatusStartIndex
            End Get
        End Property

        Public ReadOnly Property NumberOfResourcesPerGroup As Integer
            Get
                Return m_NumberOfResourcesPerGroup
            End Get
        End Property

        Public ReadOnly Property NetworkVariableName As String
            Get
                Return m_NetworkVariableName
            End Get
        End Property

        Public ReadOnly Property NetworkVariableFormat As String
            Get
                Return m_NetworkVariableFormat
            End Get
        End Property

#End Region

    End Class

End Namespace
