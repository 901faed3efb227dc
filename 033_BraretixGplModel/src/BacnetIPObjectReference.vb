' Defines a serializable component that points at one property of one BACnet object on a device.
' Its six values are named properties registered in InitializeProperties and read back by the
' typed accessors. The choice list for the property identifier is built on demand by
' OnGetPropertyIdentifiersForObject. It forms an identifier from the current object type and
' instance, creates the matching standard object and keeps the properties whose ASN primitive type
' passes IsPropertyTypeIncludedInSupportedTypes. The shared type list is set in the type
' constructor, and per-instance extra types widen that filter.
Imports System.ComponentModel
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Network.Data.Bacnet.Asn
Imports Braretix.Shared.Properties

''' <summary>
''' Class representing a reference to an object and property of the device.
''' </summary>
<Serializable()>
<Braretix.Shared.ObjectRead.Xml.ObjectXmlReader(GetType(BacnetIPObjectReferenceXmlReader))>
<Braretix.Shared.ObjectWrite.Xml.ObjectXmlWriter(GetType(BacnetIPObjectReferenceXmlWriter))>
Public Class BacnetIPObjectReference
    Inherits Braretix.Shared.Properties.Component

    ''' <summary>
    ''' Maximum value of the universal device instance identifier
    ''' </summary>
    Public Const DeviceUniversalIdentifier As Integer = &H3FFFFF

    ''' <summary>
    ''' Range caps the value at DeviceUniversalIdentifier, &amp;H3FFFFF = 4194303, the largest
    ''' number that fits in 22 bits.
    ''' </summary>
    <DisplayName("Device instance")>
    <DefaultValue(0)>
    <XmlElementName("DeviceIdentifier")>
    <Range(0, DeviceUniversalIdentifier)>
    Public ReadOnly Property DeviceInstance As GenericProperty(Of Integer)
        Get
            ' The key must match the name given to AddProperty in InitializeProperties, since the
            ' lookup is by string.
            Return CType(Properties("DeviceInstance"), GenericProperty(Of Integer))
        End Get
    End Property

    <DisplayName("Object type")>
    <DefaultValue(2)>
    <CustomEnumProvider("", False, False, True)>
    <ValueRepresentation(ValueRepresentation.Code)>
    Public ReadOnly Property ObjectType As GenericProperty(Of ObjectType)
        Get
            Return CType(Properties("ObjectType"), GenericProperty(Of ObjectType))
        End Get
    End Property

    ''' <summary>
    ''' Object instance shares the same 0 to 4194303 range as the device instance.
    ''' </summary>
    <DisplayName("Object instance")>
    <DefaultValue(1)>
    <XmlElementName("ObjectIdentifier")>
    <Range(0, DeviceUniversalIdentifier)>
    Public ReadOnly Property ObjectInstance As GenericProperty(Of Integer)
        Get
            Return CType(Properties("ObjectInstance"), GenericProperty(Of Integer))
        End Get
    End Property

    ''' <summary>
    ''' Called by name through the CustomEnumProvider attribute on PropertyIdentifier, so renaming
    ''' it means changing that attribute string too. The result depends on the current ObjectType
    ''' and ObjectInstance values; when the identifier has no associated standard object type, an
    ''' empty list is returned.
    ''' </summary>
    Private Function OnGetPropertyIdentifiersForObject(objectProp As ObjectProperty) As List(Of PropertyEnumMember)
        Dim _propertyMembers = New List(Of PropertyEnumMember)

        ' Get the proper object
        Dim _objId = New ObjectIdentifier(ObjectType.Value, ObjectInstance.Value)
        ' Copying into a new list leaves the shared array and this instance's extra list unchanged
        ' when the extras are appended.
        Dim _supportedTypes = New List(Of AsnPrimitiveType)(RuntimeSupportedPrimitiveTypes)
        If (ExtraPropertyIdentifierTypes.Count > 0) Then
            _supportedTypes.AddRange(ExtraPropertyIdentifierTypes.ToArray())
        End If

        If (_objId.GetAssociatedStandardObjectType() IsNot Nothing) Then

            ' Activator passes Nothing and the identifier as two constructor arguments, so each
            ' standard object type must offer a matching two-argument constructor.
            Dim _standardObject = CType(Activator.CreateInstance(_objId.GetAssociatedStandardObjectType(), Nothing, _objId), StandardBacnetObject)

            'Now Fill the enumerations
            For Each prp As BacnetProperty In _standardObject.Properties
                If (IsPropertyTypeIncludedInSupportedTypes(prp, _supportedTypes)) Then
                    ' The member's value is the numeric property identifier converted to Double,
                    ' and its label is the property name.
                    _propertyMembers.Add(New PropertyEnumMember(CDbl(prp.PropertyIdentifier), prp.Name))
                End If
            Next

        End If

        ' Members keep the standard object's property order unless the attribute on the requesting
        ' property sets SortMembers, in which case they are ordered by name.
        If objectProp.HasAttribute(Of CustomEnumProviderAttribute) AndAlso objectProp.GetAttribute(Of CustomEnumProviderAttribute)().SortMembers Then
            _propertyMembers = _propertyMembers.OrderBy(Function(member) member.Name).ToList()
        End If

        Return _propertyMembers
    End Function

    ''' <summary>
    ''' A direct match passes. Only Intrinsic properties get a second check: the first
    ''' SupportedAsnPrimitiveTypesAttribute on the declaring member must list at least one type, and
    ''' every listed type must be supported. Example: a list of Real and Unsigned passes with the
    ''' default set, while Real and Date fails unless Date was added to
    ''' ExtraPropertyIdentifierTypes.
    ''' </summary>
    Private Function IsPropertyTypeIncludedInSupportedTypes(prop As BacnetProperty, supportedPrimitiveTypes As List(Of AsnPrimitiveType)) As Boolean
        If (supportedPrimitiveTypes.Contains(prop.PrimitiveType)) Then Return True
        If (prop.PrimitiveType <> AsnPrimitiveType.Intrinsic) Then Return False

        Dim _attributes = prop.DeclaringReflectionMember?.GetCustomAttributes(GetType(SupportedAsnPrimitiveTypesAttribute), True)
        ' A property with no reflection member yields Nothing here and is rejected the same way as
        ' one without the attribute.
        Dim _hasSupportedType As Boolean? = If(_attributes Is Nothing, CType(Nothing, Boolean?), _attributes.Count > 0)
        If (Not _hasSupportedType.HasValue OrElse Not _hasSupportedType.Value) Then Return False

        With CType(_attributes(0), SupportedAsnPrimitiveTypesAttribute)
            If (.SupportedPrimitiveTypes.Count > 0 AndAlso _hasSupportedType.HasValue) Then
                For Each _sArg As AsnPrimitiveType In .SupportedPrimitiveTypes
                    If (Not supportedPrimitiveTypes.Contains(_sArg)) Then Return False
                Next
                Return True
            End If

        End With

        ' An attribute whose type list is empty also ends here and rejects the property.
        Return False
    End Function

    <DisplayName("Property identifier")>
    <CustomEnumProvider("OnGetPropertyIdentifiersForObject", False, False, True)>
    <DefaultValue(85)>
    <ValueRepresentation(ValueRepresentation.Code)>
    Public ReadOnly Property PropertyIdentifier As GenericProperty(Of PropertyIdentifier)
        Get
            Return CType(Properties("PropertyIdentifier"), GenericProperty(Of PropertyIdentifier))
        End Get
    End Property

    <DisplayName("Property array index")>
    <DefaultValue(-1)>
    <Operational(False)>
    Public ReadOnly Property PropertyArrayIndex As GenericProperty(Of Integer)
        Get
            Return CType(Properties("PropertyArrayIndex"), GenericProperty(Of Integer))
        End Get
    End Property


    ''' <summary>
    ''' Filled once by the shared constructor before any instance exists.
    ''' OnGetPropertyIdentifiersForObject copies it rather than changing it.
    ''' </summary>
    Public Shared ReadOnly Property RuntimeSupportedPrimitiveTypes As AsnPrimitiveType()

    ''' <summary>
    ''' Marked NonSerialized, so this flag is not part of the serialized state.
    ''' </summary>
    <NonSerialized()>
    Private m_PropertyIdentifierEditable As Boolean
    Public Property PropertyIdentifierEditable As Boolean
        Get
            Return Me.m_PropertyIdentifierEditable
        End Get
        Set(ByVal value As Boolean)
            ' Acting only on a real change avoids adding another OperationalAttribute when the
            ' same value is set again. The Boolean is converted with CType, so the enum receives
            ' -1 for True and 0 for False.
            If (Me.m_PropertyIdentifierEditable <> value) Then
                Me.m_PropertyIdentifierEditable = value

                ' Hide the property Identifier property according to the IsPropertyIdentifierEditable
                Me.PropertyIdentifier.AddAttribute(New OperationalAttribute(True, CType(value, PropertyOperationState)))
            End If

        End Set
    End Property

    <NonSerialized()>
    Private m_ExtraPropertyIdentifierTypes As New List(Of AsnPrimitiveType)
    ''' <summary>
    ''' Callers add ASN types to this list to widen the property-identifier filter for this instance
    ''' only. The list object itself cannot be replaced.
    ''' </summary>
    Public ReadOnly Property ExtraPropertyIdentifierTypes As List(Of AsnPrimitiveType)
        Get
            Return Me.m_ExtraPropertyIdentifierTypes
        End Get
    End Property

    ''' <summary>
    ''' Hidden from the property grid and XML output and marked not operational. The value itself
    ''' still comes from the base class.
    ''' </summary>
    <Browsable(False)>
    <XmlVisible(False)>
    <Operational(False)>
    Public Overrides ReadOnly Property Name As GenericProperty(Of String)
        Get
            Return MyBase.Name
        End Get
    End Property

    ''' <summary>
    ''' Hidden from both the property grid and XML output.
    ''' </summary>
    <DisplayName("Use local device")>
    <DefaultValue(False)>
    <XmlVisible(False)>
    <Browsable(False)>
    Public ReadOnly Property UseLocalDevice As GenericProperty(Of Boolean)
        Get
            Return CType(Properties("UseLocalDevice"), GenericProperty(Of Boolean))
        End Get
    End Property

    ''' <summary>
    ''' Constructor
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Serialization constructor
    ''' </summary>
    ''' <param name="info">Serializer</param>
    ''' <param name="context">Stream</param>
    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub

    ''' <summary>
    ''' Runs once before the type is first used. These five types form the base filter for the
    ''' property-identifier list.
    ''' </summary>
    Shared Sub New()
        RuntimeSupportedPrimitiveTypes = New AsnPrimitiveType() {
            AsnPrimitiveType.Boolean,
            AsnPrimitiveType.Enumerated,
            AsnPrimitiveType.Real,
            AsnPrimitiveType.Unsigned,
            AsnPrimitiveType.Integer}
    End Sub

    ''' <summary>
    ''' Base properties are registered first. Each name here is the key used by the matching
    ''' accessor, so the two must stay in step.
    ''' </summary>
    Protected Overrides Sub InitializeProperties()
        MyBase.InitializeProperties()

        Call AddProperty(New GenericProperty(Of Boolean)(Me, "UseLocalDevice"))
        Call AddProperty(New GenericProperty(Of Integer)(Me, "DeviceInstance"))
        Call AddProperty(New GenericProperty(Of ObjectType)(Me, "ObjectType"))
        Call AddProperty(New GenericProperty(Of Integer)(Me, "ObjectInstance"))
        Call AddProperty(New GenericProperty(Of PropertyIdentifier)(Me, "PropertyIdentifier"))
        Call AddProperty(New GenericProperty(Of Integer)(Me, "PropertyArrayIndex"))

    End Sub

    Protected Overrides Sub OnPropertyChanged(e As PropertyValueChangedEventArgs)
        Call MyBase.OnPropertyChanged(e)

    End Sub

End Class
