' Defines a tag component that locates a System Tree item. Its Name and Kind are read-only and
' hidden, and Name defaults to "dataTree". Its Data holds a path picked from a list that the
' CustomEnumProvider attribute fills by calling OnQueryDataTreePaths by name.
Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports Braretix.Shared.Properties

Namespace Configuration.IP
    ''' <summary>
    ''' Defines a tag allowing to find a specific System Tree item.
    ''' </summary>
    <Serializable()>
    <DisplayName("System Tree"), Global.Braretix.Shared.ObjectWrite.Xml.ObjectXmlWriter(GetType(ComponentXmlWriter))>
    Public Class LogicalTreeTag
        Inherits TagComponent
        Public Sub New()

        End Sub

        ''' <summary>
        ''' Creates a new instance of this class.
        ''' </summary>
        ''' <param name="info">The serialization store.</param>
        ''' <param name="context">The serialization context.</param>
        Public Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)
        End Sub

        ''' <summary>
        ''' Name and Kind are overridden only to apply these attributes; the values come from the
        ''' base class.
        ''' </summary>
        <DefaultValue("dataTree"), ReadOnlyProperty(True), Browsable(False)>
        Public Overrides ReadOnly Property Name As GenericProperty(Of String)
            Get
                Return MyBase.Name
            End Get
        End Property

        <ReadOnlyProperty(True), Browsable(False)>
        Public Overrides ReadOnly Property Kind As GenericProperty(Of TagKind)
            Get
                Return MyBase.Kind
            End Get
        End Property

        ''' <summary>
        ''' The string "OnQueryDataTreePaths" must match the private method name below, because the
        ''' provider finds the method by that name.
        ''' </summary>
        <DefaultValue(""), DisplayName("Path"), CustomEnumProvider("OnQueryDataTreePaths", False, False)>
        Public Overrides ReadOnly Property Data As GenericProperty(Of Object)
            Get
                Return MyBase.Data
            End Get
        End Property

        ''' <summary>
        ''' Walks up the owners to the nearest ResourceUsageInfo. It returns an empty list when
        ''' there is no owner, no resource manager or no LogicalTreeResource, and uses only the
        ''' first LogicalTreeResource found.
        ''' </summary>
        Private Function OnQueryDataTreePaths() As List(Of PropertyEnumMember)
            Dim paths = New List(Of PropertyEnumMember)()
            Dim usage = OwnedObjectExtensions.NearestOwner(Of ResourceUsageInfo)(Me)
            If usage IsNot Nothing AndAlso usage.ResourceManager IsNot Nothing Then
                Dim resources = usage.ResourceManager.GetResources(GetType(LogicalTreeResource), True)

                If resources.Count = 0 Then
                    Return paths
                End If
                Dim logicalResource = DirectCast(resources(0), LogicalTreeResource)
                For Each item In logicalResource.FlattenTreeFolderPaths()
                    ' Each flattened folder path becomes one member, built with 0 as its first
                    ' argument.
                    paths.Add(New PropertyEnumMember(0, item))
                Next
            End If
            Return paths
        End Function
    End Class
End Namespace
