' Defines a serializable component whose values are ObjectProperty instances kept in a lazily
' created member list, not plain CLR properties. InitializeProperties fills that list in both
' constructors. Binary serialization, XML reading and writing, cloning, type-descriptor exposure
' and save/cancel/validate all walk the ObjectProperty members in list order. A validators-enabled
' flag starts False and is switched on only at the end of normal construction, after
' deserialization completes, or at the end of a copy, so property setters skip validation while
' values are being loaded. The IObjectPropertyContainer notify methods turn change notifications
' into the container's events.
#Region " Imports "

Imports System.Runtime.Serialization
Imports System.ComponentModel
Imports Braretix.Shared.Xml
Imports System.Xml.Serialization
Imports System.Reflection
Imports Braretix.Shared.Serialization
Imports System.IO
Imports System.Text
Imports System.Xml

#End Region

Namespace Properties

    ''' <summary>
    ''' Binary serialization goes through GetObjectData and SetObjectData below; the two attributes
    ''' bind XML object reading and writing to ComponentXmlReader and ComponentXmlWriter.
    ''' </summary>
    <Serializable()> _
    <ObjectRead.Xml.ObjectXmlReader(GetType(ComponentXmlReader)), ObjectWrite.Xml.ObjectXmlWriter(GetType(ComponentXmlWriter))>
    Public Class Component
        Inherits SerializableObject
        Implements IObjectPropertyContainer
        Implements ICustomTypeDescriptor
        Implements ICloneable
        Implements IBatchUpdatable
        Implements IPropertyValidationHandler
        Implements IOwnedObject, Braretix.Shared.ObjectRead.IReadableObject, Braretix.Shared.ObjectWrite.IWritableObject

        ''' <summary>
        ''' Not serialized, so a deserialized component has no owner until SetOwner is called again.
        ''' </summary>
        <NonSerialized()>
        Private m_Owner As Object

        ''' <summary>
        ''' The object owning this component; Nothing unless it was set by SetOwner or a derived
        ''' class knows it.
        ''' </summary>
        Protected Overridable ReadOnly Property IOwnedObject_Owner As Object Implements IOwnedObject.Owner
            Get
                Return m_Owner
            End Get
        End Property

        ''' <summary>
        ''' The object owning this component, as set by SetOwner.
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property Owner As Object
            Get
                Return m_Owner
            End Get
        End Property

        ''' <summary>
        ''' Stores the new owner and calls OnOwnerChanged only when the reference differs, passing
        ''' the previous owner captured before the assignment; setting the same owner again, or
        ''' Nothing when there was none, calls no hook.
        ''' </summary>
        Public Sub SetOwner(ByVal owner As Object)
            Dim oldOwner As Object = m_Owner
            m_Owner = owner
            If oldOwner IsNot owner Then OnOwnerChanged(oldOwner, owner)
        End Sub

        ''' <summary>
        ''' Called by SetOwner when the owner changes.
        ''' </summary>
        Protected Overridable Sub OnOwnerChanged(ByVal oldOwner As Object, ByVal newOwner As Object)
        End Sub

#Region " ICustomTypeDescriptor "

        ''' <summary>
        ''' Checks the backing field rather than Members so that asking does not create the
        ''' collection; returns True as soon as one member is an ObjectProperty, so members of other
        ''' kinds alone give False.
        ''' </summary>
        Public ReadOnly Property HasChildren As Boolean Implements IObjectPropertyContainer.HasChildren
            Get
                If Me.m_Members Is Nothing Then Return False

                For Each member In Me.Members
                    If TypeOf (member) Is ObjectProperty Then Return True
                Next

                Return False
            End Get
        End Property

        ''' <summary>
        ''' Builds a new collection on every call holding only the ObjectProperty members in member
        ''' order, so each loop over Properties below works on a snapshot taken when the loop
        ''' starts; adding to the result does not change the component, which is what AddProperty
        ''' and RemoveProperty are for.
        ''' </summary>
        Public ReadOnly Property Properties As ObjectPropertyCollection(Of ObjectProperty) Implements IObjectPropertyContainer.Properties
            Get
                Dim result As New ObjectPropertyCollection(Of ObjectProperty)

                For Each member In Me.Members
                    If TypeOf (member) Is ObjectProperty Then result.Add(CType(member, ObjectProperty))
                Next

                Return result
            End Get
        End Property

#End Region

#Region " Properties "

        ''' <summary>
        ''' Exposes the Name property's value as a plain string for the container interface; both
        ''' directions go through the Name GenericProperty, so they depend on InitializeProperties
        ''' having added it.
        ''' </summary>
        Private Property IObjectPropertyContainer_Name As String Implements IObjectPropertyContainer.Name
            Get
                Return Me.Name.Value
            End Get
            Set(ByVal value As String)
                Me.Name.Value = value
            End Set
        End Property

        ''' <summary>
        ''' Created on first access; its order is the order used by serialization, XML and property
        ''' grids.
        ''' </summary>
        Public ReadOnly Property Members As ObjectMemberCollection
            Get
                If Me.m_Members Is Nothing Then Me.m_Members = New ObjectMemberCollection

                Return Me.m_Members
            End Get
        End Property

        ''' <summary>
        ''' Not serialized: property values travel one by one through GetObjectData, and the
        ''' deserialization constructor rebuilds the members through InitializeProperties.
        ''' </summary>
        <NonSerialized()> _
        Private m_Members As ObjectMemberCollection

        <Category("Design")> _
        <Description("The name of the object.")> _
        <ParenthesizePropertyName(True)> _
        Public Overridable ReadOnly Property Name As GenericProperty(Of String)
            Get
                ' Looks up the member named "Name" added by InitializeProperties; a derived
                ' override that adds "Name" with another property type makes this DirectCast
                ' throw.
                Return DirectCast(Me.Properties("Name"), GenericProperty(Of String))
            End Get
        End Property

        ''' <summary>
        ''' True between BeginUpdate and EndUpdate; the field is not serialized, so a deserialized
        ''' component starts outside any batch.
        ''' </summary>
        Public ReadOnly Property InUpdate As Boolean Implements IBatchUpdatable.InUpdate
            Get
                Return Me.m_InUpdate
            End Get
        End Property

        <NonSerialized()> _
        Private m_InUpdate As Boolean

        ''' <summary>
        ''' Resolver used by the parameterless ToXml and ReadFromXml overloads; Nothing here, and
        ''' derived classes override it to supply their own.
        ''' </summary>
        Protected Overridable ReadOnly Property DefaultXmlTypeNameResolver As XmlTypeNameResolver
            Get
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' Starts False, so validation is off while InitializeProperties adds properties and
        ''' throughout deserialization; the public constructor, OnDeserializationProcessCompleted
        ''' and EndCopyFrom switch it on.
        ''' </summary>
        <NonSerialized()> _
        Private m_PropertyValidatorsEnabled As Boolean
        ''' <summary>
        ''' Gets whether the property validators are enabled. This property may be overriden
        ''' by derived classes to enable or disable the execution of the validators during
        ''' different phases of the component's life cycle.
        ''' </summary>
        Public Overridable Property PropertyValidatorsEnabled As Boolean Implements IPropertyValidationHandler.PropertyValidatorsEnabled
            Get
                Return Me.m_PropertyValidatorsEnabled
            End Get
            Set(value As Boolean)
                Me.m_PropertyValidatorsEnabled = value
            End Set
        End Property

        <NonSerialized()> _
        Private m_InDeserializationProcess As Boolean
        ''' <summary>
        ''' Gets whether the component is being deserialized. This property will be True after
        ''' the deserialization constructor has been called for the component and until the
        ''' component has been completely deserialized (when OnDeserializationProcessCompleted
        ''' has been called).
        ''' </summary>
        Protected ReadOnly Property InDeserializationProcess As Boolean
            Get
                Return Me.m_InDeserializationProcess
            End Get
        End Property

#End Region

#Region " Events "

        Public Event PropertyValueChanging As IObjectPropertyContainer.PropertyValueChangingEventHandler Implements IObjectPropertyContainer.PropertyValueChanging
        Public Event PropertyChanged As IObjectPropertyContainer.PropertyChangedEventHandler Implements IObjectPropertyContainer.PropertyChanged
        Public Event PropertyChangeCancelled As IObjectPropertyContainer.PropertyChangeCancelledEventHandler Implements IObjectPropertyContainer.PropertyChangeCancelled
        Public Event BatchUpdateStarted(ByVal sender As Object, ByVal e As EventArgs) Implements IBatchUpdatable.BatchUpdateStarted
        Public Event BatchUpdateFinished(ByVal sender As Object, ByVal e As EventArgs) Implements IBatchUpdatable.BatchUpdateFinished

#End Region

#Region " Constructors "

        ''' <summary>
        ''' Delegates with an empty name, which the other constructor treats as no name, leaving
        ''' Name at its initial value.
        ''' </summary>
        Public Sub New()
            Me.New(String.Empty)
        End Sub

        Public Sub New(ByVal name As String)
            MyBase.New()

            ' Initiallize the properties, etc.
            Me.InitializeProperties()

            ' Sets up the name.
            If Not String.IsNullOrEmpty(name) Then
                ' Saving right after assigning commits the name as the property's saved value
                ' rather than leaving it pending.
                Me.Name.Value = name
                Me.Name.Save()
            End If

            ' Enable the validators in the component.
            Me.m_PropertyValidatorsEnabled = True
        End Sub

        ''' <summary>
        ''' Deserialization constructor: values are not read here but through SetObjectData, and the
        ''' validators are left off.
        ''' </summary>
        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)

            ' Set before InitializeProperties so overrides and property code running during it
            ' already see InDeserializationProcess as True.
            Me.m_InDeserializationProcess = True

            ' Initiallize the properties, etc.
            Me.InitializeProperties()

            ' With a DeserializationStreamingContext, OnDeserializationProcessCompleted runs once
            ' the whole graph is done; with any other context nothing in this class clears
            ' InDeserializationProcess or enables the validators.
            If TypeOf (context.Context) Is DeserializationStreamingContext Then
                CType(context.Context, DeserializationStreamingContext).RegisterDeserializationProcessCompletedCallback(AddressOf Me.OnDeserializationProcessCompleted)
            End If
        End Sub

#End Region

#Region " Serialization Methods "

        ''' <summary>
        ''' Order matters: list properties are saved first while validators are still off, then the
        ''' component leaves the deserialization state and validation is enabled.
        ''' </summary>
        Protected Overridable Sub OnDeserializationProcessCompleted(ByVal context As DeserializationStreamingContext)
            ' Saves the properties of type List(Of T).
            Me.SaveListPropertiesAfterDeserialization()

            Me.m_InDeserializationProcess = False

            ' Enable the validators in the component.
            Me.m_PropertyValidatorsEnabled = True
        End Sub

        ''' <summary>
        ''' Saves each property whose value type implements the non-generic IList, for example
        ''' List(Of Integer) or an array type, while String does not match, so the list contents
        ''' present at the end of deserialization are committed.
        ''' </summary>
        Private Sub SaveListPropertiesAfterDeserialization()
            For Each prop As ObjectProperty In Me.Properties
                If GetType(IList).IsAssignableFrom(prop.ValueType) Then prop.Save()
            Next
        End Sub

#End Region

#Region " Initialization Methods "

        ''' <summary>
        ''' Called from both constructors, so overrides run before the derived constructor's own
        ''' body; the order properties are added in becomes the member order, and overrides should
        ''' call the base to keep the Name property.
        ''' </summary>
        Protected Overridable Sub InitializeProperties()
            ' Adds the properties.
            Me.AddProperty(New GenericProperty(Of String)(Me, "Name"))
        End Sub

#End Region

#Region " GetObjectData/SetObjectData "

        ''' <summary>
        ''' Writes every property that passes ShouldSerializeProperty after the base data;
        ''' SetObjectData applies the same filter so both sides handle the same set of properties.
        ''' </summary>
        Protected Overrides Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.GetObjectData(info, context)

            ' Save the objects.
            For Each prop As ObjectProperty In Me.Properties
                If Not Me.ShouldSerializeProperty(prop) Then Continue For

                Me.SerializeProperty(prop, info)
            Next
        End Sub

        ''' <summary>
        ''' Reads back only the properties GetObjectData wrote, using the same filter and member
        ''' order.
        ''' </summary>
        Protected Overrides Sub SetObjectData(ByVal info As SerializationInfo)
            MyBase.SetObjectData(info)

            ' Get the objects.
            For Each prop As ObjectProperty In Me.Properties
                If Not Me.ShouldSerializeProperty(prop) Then Continue For

                Me.DeserializeProperty(prop, info)
            Next
        End Sub

        ''' <summary>
        ''' SerializeProperty and DeserializeProperty are the per-property override points; by
        ''' default each property writes or reads its own entries in info.
        ''' </summary>
        Protected Overridable Sub SerializeProperty(ByVal prop As ObjectProperty, ByVal info As SerializationInfo)
            prop.Serialize(info)
        End Sub

        Protected Overridable Sub DeserializeProperty(ByVal prop As ObjectProperty, ByVal info As SerializationInfo)
            prop.Deserialize(info)
        End Sub

        ''' <summary>
        ''' A property is serialized unless it carries a SerializablePropertyAttribute whose
        ''' Serializable is False; no attribute at all means serialized.
        ''' </summary>
        Protected Overridable Function ShouldSerializeProperty(ByVal prop As ObjectProperty) As Boolean
            Dim attr As SerializablePropertyAttribute = prop.GetAttribute(Of SerializablePropertyAttribute)(True)

            If attr Is Nothing OrElse attr.Serializable Then Return True

            Return False
        End Function

#End Region

#Region " ICustomTypeDescriptor Members "

        ''' <summary>
        ''' AddProperty, InsertProperty, IndexOfProperty and RemoveProperty edit the member list
        ''' directly, which changes the order used by serialization, XML and property grids.
        ''' </summary>
        Public Sub AddProperty(ByVal prop As ObjectProperty)
            Me.Members.Add(prop)
        End Sub

        Public Sub InsertProperty(index As Integer, ByVal prop As ObjectProperty)
            Me.Members.Insert(index, prop)
        End Sub

        Public Function IndexOfProperty(ByVal prop As ObjectProperty) As Integer
            Return Me.Members.IndexOf(prop)
        End Function

        Public Sub RemoveProperty(ByVal prop As ObjectProperty)
            Me.Members.Remove(prop)
        End Sub

        ''' <summary>
        ''' Moves a property of this component to a position in the member order; a position past
        ''' the end puts it last.
        ''' </summary>
        Protected Sub MovePropertyToIndex(ByVal prop As ObjectProperty, ByVal index As Integer)
            ' Removal comes first so the clamp uses the shortened count, and a property not in the
            ' list is not added. Example: with 5 members, moving the second to index 10 removes it
            ' (4 left) and inserts it at Min(10, 4) = 4, the last slot.
            If Not Me.Members.Remove(prop) Then Return
            Me.Members.Insert(Math.Min(index, Me.Members.Count), prop)
        End Sub

        ''' <summary>
        ''' The position after the last member, where a moved property goes last.
        ''' </summary>
        Protected Function GetNextAvailablePropertyIndex() As Integer
            ' With 5 members this returns 5; passing it to MovePropertyToIndex for one of those
            ' members still works, because after removal the count is 4 and the index is clamped
            ' to 4.
            Return Me.Members.Count
        End Function

        ''' <summary>
        ''' Each descriptor method here passes noCustomTypeDesc = True so TypeDescriptor reads the
        ''' class's own metadata instead of calling back into this ICustomTypeDescriptor
        ''' implementation, which would recurse.
        ''' </summary>
        Private Overloads Function GetAttributes() As System.ComponentModel.AttributeCollection Implements System.ComponentModel.ICustomTypeDescriptor.GetAttributes
            Return TypeDescriptor.GetAttributes(Me, True)
        End Function

        Private Overloads Function GetClassName() As String Implements System.ComponentModel.ICustomTypeDescriptor.GetClassName
            Return TypeDescriptor.GetClassName(Me, True)
        End Function

        Private Overloads Function GetComponentName() As String Implements System.ComponentModel.ICustomTypeDescriptor.GetComponentName
            Return TypeDescriptor.GetComponentName(Me, True)
        End Function

        Private Overloads Function GetConverter() As System.ComponentModel.TypeConverter Implements System.ComponentModel.ICustomTypeDescriptor.GetConverter
            Return System.ComponentModel.TypeDescriptor.GetConverter(Me, True)
        End Function

        Private Overloads Function GetDefaultEvent() As System.ComponentModel.EventDescriptor Implements System.ComponentModel.ICustomTypeDescriptor.GetDefaultEvent
            Return TypeDescriptor.GetDefaultEvent(Me, True)
        End Function

        Private Overloads Function GetDefaultProperty() As System.ComponentModel.PropertyDescriptor Implements System.ComponentModel.ICustomTypeDescriptor.GetDefaultProperty
            Return TypeDescriptor.GetDefaultProperty(Me, True)
        End Function

        Private Overloads Function GetEditor(ByVal editorBaseType As System.Type) As Object Implements System.ComponentModel.ICustomTypeDescriptor.GetEditor
            Return TypeDescriptor.GetEditor(Me, editorBaseType, True)
        End Function

        Private Overloads Function GetEvents() As System.ComponentModel.EventDescriptorCollection Implements System.ComponentModel.ICustomTypeDescriptor.GetEvents
            Return TypeDescriptor.GetEvents(Me, True)
        End Function

        Private Overloads Function GetEvents(ByVal attributes() As System.Attribute) As System.ComponentModel.EventDescriptorCollection Implements System.ComponentModel.ICustomTypeDescriptor.GetEvents
            Return TypeDescriptor.GetEvents(Me, attributes, True)
        End Function

        Private Overloads Function GetProperties() As System.ComponentModel.PropertyDescriptorCollection Implements System.ComponentModel.ICustomTypeDescriptor.GetProperties
            ' Forwards through the interface with an empty attribute array, so both overloads
            ' return the same descriptors.
            Return DirectCast(Me, ICustomTypeDescriptor).GetProperties(New Attribute(-1) {})
        End Function

        Private Overloads Function GetProperties(ByVal attributes() As System.Attribute) As System.ComponentModel.PropertyDescriptorCollection Implements System.ComponentModel.ICustomTypeDescriptor.GetProperties
            ' One ObjectPropertyDescriptor per ObjectProperty, in member order, so designers and
            ' property grids show the dynamic properties rather than the class's CLR properties.
            Dim descriptors As New List(Of PropertyDescriptor)

            For Each prop In Me.Properties
                descriptors.Add(New ObjectPropertyDescriptor(prop))
            Next

            Return New PropertyDescriptorCollection(descriptors.ToArray)
        End Function

        ''' <summary>
        ''' Every descriptor from GetProperties reads and writes this component itself.
        ''' </summary>
        Private Function GetPropertyOwner(ByVal pd As System.ComponentModel.PropertyDescriptor) As Object Implements System.ComponentModel.ICustomTypeDescriptor.GetPropertyOwner
            Return Me
        End Function

        Private Function ICloneable_Clone() As Object Implements System.ICloneable.Clone
            Return Me.Clone()
        End Function

        ''' <summary>
        ''' Activator.CreateInstance needs a public parameterless constructor on the runtime type,
        ''' so every derived class that is cloned must have one; the new instance runs its normal
        ''' constructor before CopyTo overwrites its values.
        ''' </summary>
        Public Overridable Function Clone() As Component
            ' Creates a new instance of the component using reflexion.
            Dim impl As Component = DirectCast(Activator.CreateInstance([GetType]()), Component)

            Me.CopyTo(impl)

            Return impl
        End Function

        ''' <summary>
        ''' Copies into target by property name: BeginCopyFrom turns the target's validators off,
        ''' values are copied unvalidated, then ValidateProperties checks them all at once. Target
        ''' properties that are missing, read-only or marked KeepDefaultOnClone keep their own
        ''' value. If anything throws, the target's pending changes are cancelled and the exception
        ''' is rethrown, and EndCopyFrom runs in every case.
        ''' </summary>
        Public Overridable Sub CopyTo(target As Component)
            Try
                target.BeginCopyFrom(Me)

                ' Copy property values.
                For Each prop In Me.Properties
                    ' Matched by name, so the source and target may be different Component types
                    ' as long as their property names line up.
                    Dim targetProperty As ObjectProperty = target.Properties(prop.Name)

                    If targetProperty IsNot Nothing AndAlso Not targetProperty.IsReadOnly AndAlso Not targetProperty.KeepDefaultOnClone Then
                        Me.CopyPropertyTo(prop, targetProperty)
                    End If
                Next

                target.ValidateProperties()
            Catch ex As Exception
                target.Cancel()

                ' Throw without an argument keeps the original stack trace.
                Throw
            Finally
                target.EndCopyFrom(Me)
            End Try
        End Sub

        ''' <summary>
        ''' Override point for copying a single value; by default the source property copies itself
        ''' into the target.
        ''' </summary>
        Public Overridable Sub CopyPropertyTo(source As ObjectProperty, target As ObjectProperty)
            source.CopyTo(target)
        End Sub

        ''' <summary>
        ''' With validation off, the copied values are set without running validators; CopyTo
        ''' validates everything afterwards.
        ''' </summary>
        Protected Overridable Sub BeginCopyFrom(source As Component)
            Me.m_InCopy = True
            ' Disable the validators in the component.
            Me.m_PropertyValidatorsEnabled = False
        End Sub

        <NonSerialized()>
        Private m_InCopy As Boolean

        ''' <summary>
        ''' True while values are being copied into this component by CopyTo.
        ''' </summary>
        Protected ReadOnly Property InCopy As Boolean
            Get
                Return Me.m_InCopy
            End Get
        End Property

        ''' <summary>
        ''' While the component is still being deserialized the validators stay off, leaving
        ''' OnDeserializationProcessCompleted to enable them.
        ''' </summary>
        Protected Overridable Sub EndCopyFrom(source As Component)
            Me.m_InCopy = False
            If Me.InDeserializationProcess Then Exit Sub

            ' Enable the validators in the component.
            Me.m_PropertyValidatorsEnabled = True
        End Sub

        ''' <summary>
        ''' Retrieves a property from its path. For example, for a component whose Property1 property is itself
        ''' a component that has two properties Property2 and Property3, you could retrieve Property3 using its
        ''' path : "Property1.Property3".
        ''' </summary>
        ''' <param name="path">The path of the property to retrieve. The path may contain the "." separator character
        ''' to access nested properties. </param>
        ''' <returns>The requested property, or Nothing if no such property could be found.</returns>
        Public Function GetPropertyFromPath(path As String) As ObjectProperty Implements IObjectPropertyContainer.GetPropertyFromPath
            ' Empty segments are dropped, so "A..B" and ".A.B." both give A, B, and an empty path
            ' gives no segments and returns Nothing; a Nothing path throws on Split.
            Dim property_path() As String = path.Split(New Char() {"."c}, StringSplitOptions.RemoveEmptyEntries)

            If Not Me.HasChildren OrElse property_path.Length = 0 Then Return Nothing

            For Each prop As ObjectProperty In Me.Properties
                ' The first segment is matched case-insensitively against GetPropertyName, and the
                ' first matching property decides the result, even when the nested lookup then
                ' finds nothing.
                If String.Equals(Me.GetPropertyName(prop), property_path(0), StringComparison.InvariantCultureIgnoreCase) Then
                    If property_path.Length = 1 Then
                        Return prop
                    Else
                        ' String.Join from index 1 rebuilds the remaining segments, e.g.
                        ' {"A","B","C"} gives "B.C", and the matched property resolves them
                        ' itself.
                        Return prop.GetPropertyFromPath(String.Join(".", property_path, 1, property_path.Length - 1))
                    End If
                End If
            Next

            Return Nothing
        End Function

        Public Function GetPropertyName(ByVal prop As ObjectProperty) As String Implements IObjectPropertyContainer.GetPropertyName
            Return prop.Name
        End Function

#Region " Xml Serialization "

        Public Sub ReadFromXml(xmlText As String) Implements IObjectPropertyContainer.ReadFromXml
            Me.ReadFromXml(xmlText, Me.DefaultXmlTypeNameResolver)
        End Sub

        ''' <summary>
        ''' Setting XmlResolver to Nothing keeps LoadXml from fetching external DTDs or entities;
        ''' the resolver travels on the document for type-name lookups.
        ''' </summary>
        Public Sub ReadFromXml(xmlText As String, ByVal nameResolver As XmlTypeNameResolver) Implements IObjectPropertyContainer.ReadFromXml
            Dim document As New NameResolutionXmlDocument

            document.NameResolver = nameResolver
            document.XmlResolver = Nothing
            document.LoadXml(xmlText)

            ' child::* from the document selects its root element, and False makes that element
            ' itself this component's node, which matches the container element ToXml writes as
            ' the document element.
            Me.ReadFromXmlNode(document.SelectSingleNode("child::*"), False)
        End Sub

        Public Overridable Sub ReadFromXmlNode(ByVal parentNode As System.Xml.XmlNode) Implements IObjectPropertyContainer.ReadFromXmlNode
            Me.ReadFromXmlNode(parentNode, False)
        End Sub

        ''' <summary>
        ''' With inContainerNode True the component's own element is first looked up beneath
        ''' parentNode; then each property in member order, and finally the virtual-property hook,
        ''' read from that node.
        ''' </summary>
        Public Sub ReadFromXmlNode(ByVal parentNode As XmlNode, ByVal inContainerNode As Boolean) Implements IObjectPropertyContainer.ReadFromXmlNode
            Dim rootNode As XmlNode = If(inContainerNode, Me.GetRootXmlElementNode(parentNode), parentNode)

            For Each prop As ObjectProperty In Me.Properties
                Me.ReadPropertyFromXmlNode(prop, rootNode)
            Next

            Me.ReadVirtualPropertiesFromXmlNode(rootNode)
        End Sub

        ''' <summary>
        ''' Uses the child element named by an XmlElementNameAttribute on the runtime type
        ''' (inherited ones count, the first one wins), or "Root" otherwise; the name is evaluated
        ''' as an XPath expression, and no match gives Nothing.
        ''' </summary>
        Protected Overridable Function GetRootXmlElementNode(ByVal parentNode As XmlNode) As XmlNode
            If Me.GetType().IsDefined(GetType(XmlElementNameAttribute), True) Then
                Dim attr As XmlElementNameAttribute = CType(Me.GetType().GetCustomAttributes(GetType(XmlElementNameAttribute), True)(0), XmlElementNameAttribute)

                Return parentNode.SelectSingleNode(attr.Name)
            Else
                Return parentNode.SelectSingleNode("Root")
            End If
        End Function

        ''' <summary>
        ''' Properties marked XmlVisible(False) are skipped; those with no such attribute are read.
        ''' </summary>
        Protected Overridable Sub ReadPropertyFromXmlNode(ByVal prop As ObjectProperty, ByVal parentNode As XmlNode)
            Dim xmlVisible As XmlVisibleAttribute = DirectCast(prop.GetAttribute(GetType(XmlVisibleAttribute)), XmlVisibleAttribute)
            If xmlVisible IsNot Nothing AndAlso Not xmlVisible.Visible Then Exit Sub

            prop.ReadFromXmlNode(parentNode, False)
        End Sub

        ''' <summary>
        ''' Hook for derived classes to read values that are not ObjectProperty members; it runs
        ''' after all properties.
        ''' </summary>
        Protected Overridable Sub ReadVirtualPropertiesFromXmlNode(ByVal node As XmlNode)
        End Sub

        Public Function ToXml() As String Implements IObjectPropertyContainer.ToXml
            Return Me.ToXml(Me.DefaultXmlTypeNameResolver)
        End Function

        ''' <summary>
        ''' Builds a fresh document, writes this component into it as its root element, then
        ''' serialises it indented into memory and decodes the bytes as UTF-8.
        ''' </summary>
        Public Function ToXml(nameResolver As XmlTypeNameResolver) As String Implements IObjectPropertyContainer.ToXml
            Dim document As New NameResolutionXmlDocument

            document.NameResolver = nameResolver

            ' Passing the document as parent makes the container element the document element, the
            ' one ReadFromXml later reads from.
            Dim parentNode As XmlNode = Me.WriteToXmlNode(document, True)

            Dim settings As New XmlWriterSettings()
            Using stream As New MemoryStream(), writer As New StreamWriter(stream)
                settings.Indent = True
                settings.Encoding = System.Text.Encoding.UTF8

                Using xmlWriter As System.Xml.XmlWriter = System.Xml.XmlWriter.Create(writer, settings)
                    document.WriteTo(xmlWriter)
                    ' Flush pushes buffered output down through the StreamWriter into the memory
                    ' stream before its bytes are read; without it the returned text could be cut
                    ' short.
                    xmlWriter.Flush()

                    Return System.Text.Encoding.UTF8.GetString(stream.ToArray())
                End Using
            End Using
        End Function

        Public Function WriteToXmlNode(ByVal parentNode As System.Xml.XmlNode) As System.Xml.XmlNode Implements IObjectPropertyContainer.WriteToXmlNode
            Return Me.WriteToXmlNode(parentNode, True)
        End Function

        ''' <summary>
        ''' Order: container element if asked, BeginWriteToXml, each property in member order,
        ''' virtual properties, EndWriteToXml. Returns the node written into, either the new
        ''' container or parentNode itself, so callers can append more.
        ''' </summary>
        Public Function WriteToXmlNode(ByVal parentNode As System.Xml.XmlNode, ByVal createContainerNode As Boolean) As System.Xml.XmlNode Implements IObjectPropertyContainer.WriteToXmlNode
            Dim rootNode As XmlNode = If(createContainerNode, Me.WriteRootXmlElementNode(parentNode), parentNode)

            Me.BeginWriteToXml(rootNode)

            For Each prop As ObjectProperty In Me.Properties
                Me.WritePropertyToXmlNode(prop, rootNode)
            Next

            Me.WriteVirtualPropertiesToXmlNode(rootNode)

            Me.EndWriteToXml(rootNode)

            Return rootNode
        End Function

        ''' <summary>
        ''' Mirror of GetRootXmlElementNode: appends an element with the same name so reading and
        ''' writing use the same node.
        ''' </summary>
        Protected Overridable Function WriteRootXmlElementNode(ByVal parentNode As XmlNode) As XmlNode
            If Me.GetType().IsDefined(GetType(XmlElementNameAttribute), True) Then
                Dim attr As XmlElementNameAttribute = CType(Me.GetType().GetCustomAttributes(GetType(XmlElementNameAttribute), True)(0), XmlElementNameAttribute)

                Return XmlTools.AppendElement(parentNode, attr.Name)
            Else
                Return XmlTools.AppendElement(parentNode, "Root")
            End If
        End Function

        ''' <summary>
        ''' BeginWriteToXml and EndWriteToXml are hooks called on the root node before and after all
        ''' properties are written.
        ''' </summary>
        Protected Overridable Sub BeginWriteToXml(ByVal rootNode As XmlNode)
        End Sub

        Protected Overridable Sub EndWriteToXml(ByVal rootNode As XmlNode)
        End Sub

        ''' <summary>
        ''' XmlVisible(False) properties are skipped; each written property is given a callback
        ''' taking the property, an attribute and a node, which does nothing here.
        ''' </summary>
        Protected Overridable Sub WritePropertyToXmlNode(ByVal prop As ObjectProperty, ByVal node As XmlNode)
            Dim xmlVisible As XmlVisibleAttribute = DirectCast(prop.GetAttribute(GetType(XmlVisibleAttribute)), XmlVisibleAttribute)
            If xmlVisible IsNot Nothing AndAlso Not xmlVisible.Visible Then Exit Sub

            prop.WriteToXmlNode(node, Sub(p As ObjectProperty, attr As Attribute, n As XmlNode)
                                      End Sub)
        End Sub

        Protected Overridable Sub WriteVirtualPropertiesToXmlNode(ByVal node As XmlNode)
        End Sub

#End Region

        ''' <summary>
        ''' OnPropertyValueChanging, OnPropertyChanged and OnPropertyChangeCancelled sit between the
        ''' notify methods and the events; overrides must call the base for the events to be raised.
        ''' </summary>
        Protected Overridable Sub OnPropertyValueChanging(ByVal e As PropertyValueChangingEventArgs)
            RaiseEvent PropertyValueChanging(Me, e)
        End Sub

        Protected Overridable Sub OnPropertyChanged(ByVal e As PropertyValueChangedEventArgs)
            RaiseEvent PropertyChanged(Me, e)
        End Sub

        Protected Overridable Sub OnPropertyChangeCancelled(ByVal e As PropertyValueChangeCancelledEventArgs)
            RaiseEvent PropertyChangeCancelled(Me, e)
        End Sub

        ''' <summary>
        ''' ResetToDefault, Save and Cancel each apply the operation to every ObjectProperty member
        ''' in member order.
        ''' </summary>
        Public Sub ResetToDefault()
            For Each prop As ObjectProperty In Me.Properties
                prop.ResetToDefault()
            Next
        End Sub

        Public Overridable Sub Save() Implements IObjectPropertyContainer.Save
            For Each prop As ObjectProperty In Me.Properties
                prop.Save()
            Next
        End Sub

        Public Overridable Sub Cancel() Implements IObjectPropertyContainer.Cancel
            For Each prop As ObjectProperty In Me.Properties
                prop.Cancel()
            Next
        End Sub

        ''' <summary>
        ''' Stops at the first property that reports a change.
        ''' </summary>
        Public Overridable Function HasChanged() As Boolean Implements IObjectPropertyContainer.HasChanged
            For Each prop As ObjectProperty In Me.Properties
                If prop.HasChanged() Then Return True
            Next

            Return False
        End Function

        ''' <summary>
        ''' Read-only properties are skipped; ValidateProperty is the per-property override point.
        ''' </summary>
        Public Overridable Sub ValidateProperties() Implements IObjectPropertyContainer.ValidateProperties
            For Each prop As ObjectProperty In Me.Properties
                If prop.IsReadOnly Then Continue For

                Me.ValidateProperty(prop)
            Next
        End Sub

        Public Overridable Sub ValidateProperty(ByVal prop As ObjectProperty)
            prop.Validate()
        End Sub

        ''' <summary>
        ''' When the caller gives no event args, args are created with the current value as both old
        ''' and new, and only those locally made args are checked for Cancel after the handlers ran,
        ''' raising PropertyChangeCancelled; with caller-supplied args, acting on a cancel is left
        ''' to the caller.
        ''' </summary>
        Protected Overridable Sub NotifyPropertyValueChanging(ByVal prop As ObjectProperty, ByVal changeEvent As PropertyValueChangingEventArgs)
            Dim args As PropertyValueChangingEventArgs = Nothing

            If changeEvent Is Nothing Then
                args = New PropertyValueChangingEventArgs(prop, prop.Value, prop.Value)
                changeEvent = args
            End If

            Me.OnPropertyValueChanging(changeEvent)

            ' If the change has been cancelled through the event, raise the cancellation event.
            If args IsNot Nothing AndAlso args.Cancel Then Me.OnPropertyChangeCancelled(New PropertyValueChangeCancelledEventArgs(prop, prop.Value, prop.Value))
        End Sub

        ''' <summary>
        ''' The interface implementations route to the overridable notify methods so derived classes
        ''' can intercept each notification.
        ''' </summary>
        Private Sub IObjectPropertyContainer_NotifyPropertyValueChanging(ByVal prop As ObjectProperty, ByVal changeEvent As PropertyValueChangingEventArgs) Implements IObjectPropertyContainer.NotifyPropertyValueChanging
            Me.NotifyPropertyValueChanging(prop, changeEvent)
        End Sub

        Protected Overridable Sub NotifyPropertyValueChanged(ByVal prop As ObjectProperty, ByVal changeEvent As PropertyValueChangedEventArgs)
            ' Missing args are replaced by ones holding the current value as both old and new
            ' value; NotifyPropertyValueChangeCancelled does the same.
            If changeEvent Is Nothing Then
                changeEvent = New PropertyValueChangedEventArgs(prop, prop.Value, prop.Value)
            End If

            Me.OnPropertyChanged(changeEvent)
        End Sub

        Private Sub IObjectPropertyContainer_NotifyPropertyValueChanged(ByVal prop As ObjectProperty, ByVal changeEvent As PropertyValueChangedEventArgs) Implements IObjectPropertyContainer.NotifyPropertyValueChanged
            Me.NotifyPropertyValueChanged(prop, changeEvent)
        End Sub

        Protected Overridable Sub NotifyPropertyValueChangeCancelled(ByVal prop As ObjectProperty, ByVal changeEvent As PropertyValueChangeCancelledEventArgs)
            If changeEvent Is Nothing Then
                changeEvent = New PropertyValueChangeCancelledEventArgs(prop, prop.Value, prop.Value)
            End If

            Me.OnPropertyChangeCancelled(changeEvent)
        End Sub

        Private Sub IObjectPropertyContainer_NotifyPropertyValueChangeCancelled(ByVal prop As ObjectProperty, ByVal changeEvent As PropertyValueChangeCancelledEventArgs) Implements IObjectPropertyContainer.NotifyPropertyValueChangeCancelled
            Me.NotifyPropertyValueChangeCancelled(prop, changeEvent)
        End Sub

        ''' <summary>
        ''' Not counted: a second BeginUpdate while already in an update is ignored, and one
        ''' EndUpdate ends the batch. Example: BeginUpdate, BeginUpdate, EndUpdate raises
        ''' BatchUpdateStarted once and BatchUpdateFinished once, leaving InUpdate False.
        ''' </summary>
        Public Overridable Sub BeginUpdate() Implements IBatchUpdatable.BeginUpdate
            If Me.m_InUpdate Then Exit Sub

            Me.m_InUpdate = True

            RaiseEvent BatchUpdateStarted(Me, EventArgs.Empty)
        End Sub

        Public Overridable Sub EndUpdate() Implements IBatchUpdatable.EndUpdate
            ' Does nothing and raises no event unless an update is in progress.
            If Me.m_InUpdate = False Then Exit Sub

            Me.m_InUpdate = False

            RaiseEvent BatchUpdateFinished(Me, EventArgs.Empty)
        End Sub

#End Region

    End Class

End Namespace
