' Organises configuration properties into named groups and keeps single properties in a form that
' survives serialization. ConfigurationPropertyGroups holds the group list and a tree-node-to-name
' map, and it totals the item field counts of its groups. ConfigurationPropertyInfo wraps one
' DrfConfigurationProperty and also keeps its format name and value as strings. After
' deserialization those strings are the only state left, so SetResource must run before
' ValueProperty is used again. ConfigurationPropertyGroupInfo is a property node with its own
' child collection, and it resolves dotted paths one segment at a time, handing the rest of the
' path to the matching child.
Imports Braretix.Network.Data.Lon.Drf
Imports Braretix.Network.Data.Lon
Imports Braretix.Shared.Properties

Namespace Configuration.ShortStack
    Public Class ConfigurationPropertyGroups
        Public Sub New()
            m_NameMapping = New Dictionary(Of TreeNodeBase, String)()
        End Sub

        Private m_NameMapping As Dictionary(Of TreeNodeBase, String)
        Public ReadOnly Property NameMapping() As Dictionary(Of TreeNodeBase, String)
            Get
                Return m_NameMapping
            End Get
        End Property


        ''' <summary>
        ''' Adds up ItemFieldsCount over all groups, so groups with 3 and 5 give 8 and an empty list
        ''' gives 0. Each group's count only grows through its own UpdateItemFieldCount calls.
        ''' </summary>
        Public Function GetItemsCount() As Integer
            Dim count As Integer = 0
            For Each group As ConfigurationPropertyGroupInfo In Items
                count = count + group.ItemFieldsCount
            Next
            Return count
        End Function
        ''' <summary>
        ''' Created once and never replaced; callers add and remove groups directly through Items.
        ''' </summary>
        Private m_Items As List(Of ConfigurationPropertyGroupInfo) = New List(Of ConfigurationPropertyGroupInfo)()
        Public ReadOnly Property Items() As List(Of ConfigurationPropertyGroupInfo)
            Get
                Return m_Items
            End Get
        End Property
    End Class

    <Serializable>
    Public Class ConfigurationPropertyInfo
        Inherits Braretix.Shared.Serialization.SerializableObject


        ''' <summary>
        ''' Every field is excluded from default serialization, and GetObjectData and SetObjectData
        ''' persist the state explicitly under string keys instead.
        ''' </summary>
        <NonSerialized>
        Private m_ValueProperty As DrfConfigurationProperty

        <NonSerialized>
        Private m_Owner As Object

        <NonSerialized>
        Private m_Name As String

        <NonSerialized>
        Private m_Path As String

        <NonSerialized>
        Private m_DisplayName As String

        ''' <summary>
        ''' m_Value and m_Format hold the serialized value and the full format name; SetResource
        ''' rebuilds the value property from them after loading.
        ''' </summary>
        <NonSerialized>
        Private m_Value As String

        <NonSerialized>
        Private m_Format As String

        Public ReadOnly Property Owner() As Object
            Get
                Return Me.m_Owner
            End Get
        End Property

        Public ReadOnly Property ValueProperty() As DrfConfigurationProperty
            Get
                Return Me.m_ValueProperty
            End Get
        End Property

        Public ReadOnly Property Name() As String
            Get
                Return Me.m_Name
            End Get
        End Property

        Public ReadOnly Property Path() As String
            Get
                Return Me.m_Path
            End Get
        End Property

        Public ReadOnly Property DisplayName() As String
            Get
                Return Me.m_DisplayName
            End Get
        End Property

        Public Sub New(ByVal name As String, ByVal displayName As String, ByVal path As String, ByVal format As TypeFormatInfo, ByVal defaultValue As Double)
            MyBase.New()
            ' At construction this object owns the value property; SetResource later replaces it
            ' with one owned by the resource.
            Me.m_ValueProperty = New DrfConfigurationProperty(Me, displayName)
            Me.m_ValueProperty.Format = format
            Me.m_ValueProperty.Value = defaultValue
            ' Captures the default value in serialized form so m_Value matches the live property
            ' even if SetResource runs before any save.
            Me.m_Value = Me.m_ValueProperty.GetSerializedValue()
            Me.m_Format = format.FullFormatName
            Me.m_Name = name
            Me.m_Path = path
            Me.m_DisplayName = displayName
        End Sub

#Region "Serialization"

        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

        Protected Overrides Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.GetObjectData(info, context)
            info.AddValue("Name", m_Name)
            info.AddValue("DisplayName", m_DisplayName)
            info.AddValue("Path", m_Path)
            ' Format and value are read from the live value property rather than from m_Format and
            ' m_Value, so changes made through ValueProperty since construction are what gets
            ' written.
            info.AddValue("Format", Me.m_ValueProperty.Format.FullFormatName)
            info.AddValue("Value", Me.m_ValueProperty.GetSerializedValue())
        End Sub

        ''' <summary>
        ''' Restores only the strings; m_ValueProperty stays Nothing until SetResource rebuilds it.
        ''' </summary>
        Protected Overrides Sub SetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo)
            MyBase.SetObjectData(info)
            m_DisplayName = info.GetString("DisplayName")
            m_Name = info.GetString("Name")
            m_Path = info.GetString("Path")
            m_Format = info.GetString("Format")
            m_Value = info.GetString("Value")

        End Sub
        ''' <summary>
        ''' The owner is not persisted, so it has to be set again after loading.
        ''' </summary>
        Friend Sub SetOwner(ByVal owner As Object)
            Me.m_Owner = owner
        End Sub

        Friend Sub SetResource(ByVal resource As ShortStackGenericLonMarkObjectResource)
            Me.m_ValueProperty = New DrfConfigurationProperty(resource, Me.DisplayName)
            ' The format is assigned before the serialized value, so the value string is applied
            ' under the restored format.
            Me.m_ValueProperty.Format = New TypeFormatInfo(Me.m_Format)
            Me.m_ValueProperty.SetSerializedValue(Me.m_Value)
        End Sub


#End Region
    End Class

    <Serializable()>
    Public Class ConfigurationPropertyGroupInfo
        Inherits DrfConfigurationProperty


        Public Sub New(ByVal owner As Object, ByVal name As String)
            MyBase.New(owner, name)
        End Sub

        ''' <summary>
        ''' Creates a group with no owner.
        ''' </summary>
        Public Sub New(ByVal name As String)
            MyBase.New(Nothing, name)
        End Sub

        Private m_Properties As ObjectPropertyCollection(Of ObjectProperty) = New ObjectPropertyCollection(Of ObjectProperty)()

        ''' <summary>
        ''' Starts at 0 and changes only through UpdateItemFieldCount.
        ''' </summary>
        Private m_ItemFieldsCount As Integer = 0

        Public ReadOnly Property ItemFieldsCount() As Integer
            Get
                Return m_ItemFieldsCount
            End Get
        End Property

        Public Overrides ReadOnly Property Properties() As ObjectPropertyCollection(Of ObjectProperty)
            Get
                Return Me.m_Properties
            End Get
        End Property

        Public Overrides Function GetPropertyName(ByVal prop As ObjectProperty) As String
            ' Each entry in Properties must be an ObjectMember, otherwise the cast throws.
            Return DirectCast(prop, Braretix.Shared.Properties.ObjectMember).Name
        End Function


        Public Overrides ReadOnly Property HasChildren As Boolean
            Get
                ' Reports children even when Properties is empty.
                Return True
            End Get
        End Property

        Public Overrides Function GetPropertyFromPath(ByVal path As String) As ObjectProperty
            ' Empty segments are dropped, so "..Temp" gives one token. An empty path returns
            ' Nothing, and a path like "Temp.Max.Value" matches "Temp" case-insensitively and
            ' passes "Max.Value" to that child.
            Dim tokens() As String = path.Split(New Char() {"."c}, StringSplitOptions.RemoveEmptyEntries)
            If tokens.Length = 0 Then Return Nothing
            For Each obj As ObjectProperty In Me.Properties
                If String.Equals(Me.GetPropertyName(obj), tokens(0), StringComparison.InvariantCultureIgnoreCase) Then
                    If (tokens.Length = 1) Then
                        Return obj
                    Else
                        Return obj.GetPropertyFromPath(String.Join(".", tokens, 1, tokens.Length - 1))
                    End If
                End If
            Next
            ' Returns Nothing when no child name matches the first segment; the first matching
            ' child wins.
            Return Nothing
        End Function

        ''' <summary>
        ''' Adds to the running total instead of replacing it, so a negative argument lowers the
        ''' count.
        ''' </summary>
        Public Sub UpdateItemFieldCount(ByVal fields As Integer)
            m_ItemFieldsCount += fields
        End Sub
    End Class
End Namespace
