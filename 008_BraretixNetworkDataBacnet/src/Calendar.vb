Imports Braretix.Network.Data.Bacnet.Asn
Imports Braretix.Shared.Properties
Imports System.Runtime.Serialization

''' <summary>
''' A Calendar object is defined as a way to describe exceptions to schedules.
''' </summary> 
<Serializable(), AsnSequence> _
Public Class Calendar
    Inherits StandardBacnetObject

#Region "Fields"
    ''' <summary>
    ''' Optional on the wire, unlike PresentValue and DateList, which carry no AsnOptional
    ''' marking. Its tag number and property identifier use the same value.
    ''' </summary>
    <AsnTagNumber(PropertyIdentifier.Description), PropertyIdentifier(PropertyIdentifier.Description), AsnOptional> _
    Private m_Description As GenericBacnetProperty(Of String)

    ''' <summary>
    ''' This property represents evaluated Boolean state of the Calendar object. A value of True 
    ''' indicates that the current date matches one or more patterns in the Date List property. A 
    ''' value of False indicates that the current date does not match any pattern in the Date List 
    ''' property.
    ''' 
    ''' The Present_Value property can be used, for example, by a Schedule object.
    ''' </summary> 
    <AsnTagNumber(PropertyIdentifier.PresentValue), PropertyIdentifier(PropertyIdentifier.PresentValue)> _
    Private m_PresentValue As GenericBacnetProperty(Of Boolean)

    ''' <summary>
    ''' The Date List property is writable.
    ''' </summary>
    <PropertyIdentifier(PropertyIdentifier.DateList), AsnSequenceOf, ReadOnlyProperty(False), AsnTagNumber(PropertyIdentifier.DateList)> _
    Private m_DateList As GenericBacnetProperty(Of ObjectPropertyCollection(Of CalendarEntry))

    ''' <summary>
    ''' Optional and marked ReadOnce. Its attributes use the same identifier for the tag number
    ''' as for the property.
    ''' </summary>
    <PropertyIdentifier(PropertyIdentifier.ProfileName), AsnTagNumber(PropertyIdentifier.ProfileName), AsnOptional, ReadOnce> _
    Private m_ProfileName As GenericBacnetProperty(Of String)
#End Region
#Region "Constructor"
    ''' <summary>
    ''' Passes the owning device and identifier straight to the base class.
    ''' </summary>
    Public Sub New(owner As IDevice, identifier As ObjectIdentifier)
        MyBase.New(owner, identifier)
    End Sub

    ''' <summary>
    ''' Deserialization constructor with the signature the .NET formatters expect. Keep its
    ''' parameters unchanged.
    ''' </summary>
    Protected Sub New(info As SerializationInfo, context As StreamingContext)
        MyBase.New(info, context)
    End Sub
#End Region
#Region "Properties"
    Public ReadOnly Property DescriptionProperty As GenericBacnetProperty(Of String)
        Get
            Return m_Description
        End Get
    End Property
    Public ReadOnly Property PresentValueProperty As GenericBacnetProperty(Of Boolean)
        Get
            Return m_PresentValue
        End Get
    End Property
    Public ReadOnly Property DateListProperty As GenericBacnetProperty(Of ObjectPropertyCollection(Of CalendarEntry))
        Get

            Return m_DateList


        End Get
    End Property
    Public ReadOnly Property ProfileNameProperty As GenericBacnetProperty(Of String)
        Get

            Return m_ProfileName

        End Get
    End Property
    ''' <summary>
    ''' Always True for this object type.
    ''' </summary>
    Public ReadOnly Overrides Property SupportsCovNotifications As Boolean
        Get
            Return True
        End Get
    End Property
    Public Property Description As String
        Get
            Return m_Description.Value
        End Get
        Set(value As String)
            m_Description.Value = value
        End Set
    End Property
    ''' <summary>
    ''' PresentValue can be set directly. Nothing in this class recomputes it from DateList, so
    ''' the two agree only if the caller keeps them in step.
    ''' </summary>
    Public Property PresentValue As Boolean
        Get
            Return m_PresentValue.Value
        End Get
        Set(value As Boolean)
            m_PresentValue.Value = value
        End Set
    End Property
    ''' <summary>
    ''' Read-only, with no setter. Entries are added or removed on the returned collection
    ''' itself.
    ''' </summary>
    Public ReadOnly Property DateList As ObjectPropertyCollection(Of CalendarEntry)
        Get

            Return m_DateList.Value

        End Get
    End Property
    Public Property ProfileName As String
        Get

            Return m_ProfileName.Value

        End Get
        Set(value As String)

            m_ProfileName.Value = value

        End Set
    End Property


#End Region
#Region "Methods"
    ''' <summary>  Method caused to initialize properties during creation of object.	 </summary>
    Protected Overrides Sub InitializeProperties()
        ' Calls the base hook first, then creates each wrapper with a name string equal to its
        ' field name. Keep the strings in step with the field names.
        MyBase.InitializeProperties()
        m_Description = New GenericBacnetProperty(Of String)(Me, "m_Description")
        m_PresentValue = New GenericBacnetProperty(Of Boolean)(Me, "m_PresentValue")
        m_DateList = New GenericBacnetProperty(Of ObjectPropertyCollection(Of CalendarEntry))(Me, "m_DateList")
        m_ProfileName = New GenericBacnetProperty(Of String)(Me, "m_ProfileName")

    End Sub
#End Region
End Class
