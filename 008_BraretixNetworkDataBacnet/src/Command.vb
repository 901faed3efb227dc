Imports Braretix.Network.Data.Bacnet.Asn
Imports Braretix.Shared.Properties
Imports System.Runtime.Serialization

''' <summary>
''' The Command object type defines a standardized object that is used to control a set of actions to 
''' be taken in a specific order or to control certain actions over period of time
''' </summary>
<Serializable(), AsnSequence> _
Public Class Command
    Inherits StandardBacnetObject
#Region "Fields"

    ''' <summary>
    ''' Optional on the wire and marked writable, unlike the other fields here.
    ''' </summary>
    <PropertyIdentifier(PropertyIdentifier.Description), AsnOptional, AsnTagNumber(PropertyIdentifier.Description), ReadOnlyProperty(False)> _
    Private m_Description As GenericBacnetProperty(Of String)

    ''' <summary>
    ''' This property, of type Unsigned, represents the index to the action list array that is 
    ''' currently being processed.
    ''' </summary>
    <AsnTagNumber(PropertyIdentifier.PresentValue), PropertyIdentifier(PropertyIdentifier.PresentValue)> _
    Private m_PresentValue As GenericBacnetProperty(Of UInt32)

    ''' <summary>
    ''' This property, of type BOOLEAN, is an indication of whether the Present_Value is actively 
    ''' being commanded to a new value. This flag allows another master to be aware when 
    ''' commandable values are being modified.
    ''' </summary>
    <AsnTagNumber(PropertyIdentifier.InProcess), PropertyIdentifier(PropertyIdentifier.InProcess)> _
    Private m_InProcess As GenericBacnetProperty(Of Boolean)

    ''' <summary>
    ''' This property, of type BOOLEAN, reflects the success or failure status of the last write 
    ''' operation in this object. This includes writes that occurred during preset actions, 
    ''' within action lists, and writes external to the device.
    ''' </summary> 
    <AsnTagNumber(PropertyIdentifier.AllWritesSuccessful), PropertyIdentifier(PropertyIdentifier.AllWritesSuccessful)> _
    Private m_AllWritesSuccessful As GenericBacnetProperty(Of Boolean)

    ''' <summary>
    ''' Action is a list of lists of actions to perform. Actions shall be performed in order 
    ''' from highest index in the list to lowest
    ''' </summary>
    <PropertyIdentifier(PropertyIdentifier.Action), AsnTagNumber(PropertyIdentifier.Action), AsnSequenceOf> _
    Private m_Action As GenericBacnetProperty(Of ObjectPropertyCollection(Of ActionList))

    ''' <summary>
    ''' Text descriptions of each action.
    ''' </summary>
    <PropertyIdentifier(PropertyIdentifier.ActionText), AsnTagNumber(PropertyIdentifier.ActionText), AsnOptional, AsnSequenceOf> _
    Private m_ActionText As GenericBacnetProperty(Of ObjectPropertyCollection(Of String))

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
    Public ReadOnly Property PresentValueProperty As GenericBacnetProperty(Of UInt32)
        Get
            Return m_PresentValue

        End Get
    End Property
    Public ReadOnly Property InProcessProperty As GenericBacnetProperty(Of Boolean)
        Get
            Return m_InProcess

        End Get
    End Property
    Public ReadOnly Property AllWritesSuccessfulProperty As GenericBacnetProperty(Of Boolean)
        Get
            Return m_AllWritesSuccessful

        End Get
    End Property
    Public ReadOnly Property ActionProperty As GenericBacnetProperty(Of ObjectPropertyCollection(Of ActionList))
        Get
            Return m_Action

        End Get
    End Property
    Public ReadOnly Property ActionTextProperty As GenericBacnetProperty(Of ObjectPropertyCollection(Of String))
        Get
            Return m_ActionText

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
    ''' PresentValue is an index into Action. Nothing in this class checks it against the size
    ''' of Action, so a value past the end is stored as given.
    ''' </summary>
    Public Property PresentValue As UInt32
        Get
            Return m_PresentValue.Value
        End Get
        Set(value As UInt32)
            m_PresentValue.Value = value
        End Set
    End Property
    ''' <summary>
    ''' InProcess and AllWritesSuccessful are stored independently. Setting PresentValue does
    ''' not change either of them here.
    ''' </summary>
    Public Property InProcess As Boolean
        Get
            Return m_InProcess.Value
        End Get
        Set(value As Boolean)
            m_InProcess.Value = value
        End Set
    End Property
    Public Property AllWritesSuccessful As Boolean
        Get
            Return m_AllWritesSuccessful.Value
        End Get
        Set(value As Boolean)
            m_AllWritesSuccessful.Value = value
        End Set
    End Property
    ''' <summary>
    ''' Read-only, with no setter. Action lists are changed by editing the returned collection
    ''' in place.
    ''' </summary>
    Public ReadOnly Property Action As ObjectPropertyCollection(Of ActionList)
        Get
            Return m_Action.Value
        End Get
    End Property
    ''' <summary>
    ''' ActionText is optional while Action is required. They are separate collections, and this
    ''' class does not keep their lengths equal.
    ''' </summary>
    Public ReadOnly Property ActionText As ObjectPropertyCollection(Of String)
        Get
            Return m_ActionText.Value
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
        ' Calls the base hook first, then creates one wrapper per field, each named with a
        ' string equal to its field name. Keep those strings in step with the field names when
        ' renaming.
        MyBase.InitializeProperties()
        m_Description = New GenericBacnetProperty(Of String)(Me, "m_Description")
        m_PresentValue = New GenericBacnetProperty(Of UInt32)(Me, "m_PresentValue")
        m_InProcess = New GenericBacnetProperty(Of Boolean)(Me, "m_InProcess")
        m_AllWritesSuccessful = New GenericBacnetProperty(Of Boolean)(Me, "m_AllWritesSuccessful")
        m_Action = New GenericBacnetProperty(Of ObjectPropertyCollection(Of ActionList))(Me, "m_Action")
        m_ActionText = New GenericBacnetProperty(Of ObjectPropertyCollection(Of String))(Me, "m_ActionText")
        m_ProfileName = New GenericBacnetProperty(Of String)(Me, "m_ProfileName")

    End Sub
#End Region
End Class
