' Defines a Time-category block with no inputs and one numeric ScanTime output. Its display unit
' is stored as an integer property and exposed as a ScanTimeType enum. Its Index is a
' LimitedResourceProperty tied to CodeScanTimeResource. The class implements
' ISelfResourceManageable through a flag that is kept out of serialization. Both constructors
' create the port, while the CreateProperties override supplies the properties.
Imports System.ComponentModel
Imports System.Runtime.Serialization

Imports Braretix.Gpl.Model.Configuration

Namespace Shapes.Blocks
  <Serializable()>
  <SinglePlatformRequirement("Debug")>
  Public Class CodeScanTime
    Inherits Block
    Implements ISelfResourceManageable

    Public Overrides ReadOnly Property ProgrammaticName() As String
      Get
        Return "Scan Time"
      End Get
    End Property

    Public Overrides ReadOnly Property Category() As BlockCategory
      Get
        Return BlockCategory.Time
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property IndexProperty() As LimitedResourceProperty
      Get
        ' The lookup key must match the name registered in CreateProperties, or this cast fails on
        ' a missing entry.
        Return DirectCast(Properties("Index"), LimitedResourceProperty)
      End Get
    End Property

    ''' <summary>
    ''' Excluded from serialized data. VB runs field initializers in every constructor, including
    ''' the serialization one, so the flag is True again after deserialization.
    ''' </summary>
    <NonSerialized()>
    Private m_ResourceManagementEnabled As Boolean = True

    ''' <summary>
    ''' Declared Private, so it can be reached only through an ISelfResourceManageable reference.
    ''' </summary>
    Private Property ResourceManagementEnabled() As Boolean Implements ISelfResourceManageable.ResourceManagementEnabled
      Get
        Return m_ResourceManagementEnabled
      End Get
      Set(ByVal value As Boolean)
        m_ResourceManagementEnabled = value
      End Set
    End Property

    <Browsable(False)>
    Public ReadOnly Property ScanTimeOutput() As OutputPort
      Get
        Return DirectCast(OutputPorts("ScanTime"), OutputPort)
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property ScanTimeUnitProperty() As IntegerProperty
      Get
        Return DirectCast(Properties("ScanTimeUnit"), IntegerProperty)
      End Get
    End Property

    <DCDescription("CodeScanTime_ScanTimeUnit_DescriptionAttribute")>
    <DCCategory("General_CategoryAttribute_Design")>
    <DefaultValue(GetType(ScanTimeType), "Milisecond")>
    Public Property ScanTimeUnit() As ScanTimeType
      Get
        ' The stored integer is converted implicitly to ScanTimeType, with no check that it names
        ' a defined member.
        Return ScanTimeUnitProperty.Value
      End Get
      Set(value As ScanTimeType)
        ScanTimeUnitProperty.Value = CInt(value)
      End Set
    End Property

    Sub New()
      CreatePorts()
      Me.Width = 108
    End Sub

    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
      MyBase.New(info, context)
      ' Ports are recreated here as in the default constructor, so both paths end with the same
      ' ScanTime port; Width is assigned only for new instances.
      CreatePorts()
    End Sub

    Protected Overrides Sub CreateProperties()
      Properties.Add(New IntegerProperty("ScanTimeUnit", 2, 2))
      Properties.Add(New LimitedResourceProperty("Index", GetType(CodeScanTimeResource)))
    End Sub

    Private Sub CreatePorts()
      OutputPorts.Add(New OutputPort(Me, "ScanTime", PortType.Numeric))
    End Sub

    Public Overrides Function Clone() As Shape
      ' Built through the default constructor so the clone owns its own port and width before
      ' CopyShapeProperties is applied to it.
      Dim clonedShape As New CodeScanTime
      CopyShapeProperties(clonedShape)
      Return clonedShape
    End Function

  End Class

End Namespace
