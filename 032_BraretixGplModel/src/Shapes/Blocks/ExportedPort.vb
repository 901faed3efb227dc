' Provides the shared base for exported ports, which serve as both input and output ports of their
' block. The IInputPort view is answered from the incoming link and the IOutputPort view from the
' outgoing links, both of which subclasses resolve. It also holds the port's screen rectangle,
' enforcing size ranges and raising change notifications, and validates names before passing them
' to the base port. The rectangle is serialized as a comma-separated string, with a fallback read
' as a Rectangle. Type description goes through TypeDescriptor with custom descriptors bypassed,
' except for properties.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Runtime.Serialization
Imports Braretix.Shared.Serialization

Namespace Shapes.Blocks
    <Serializable(), DefaultProperty("Name"), ContextualHelp(1177)>
    Public MustInherit Class ExportedPort
        Inherits Port
        Implements IInputPort, IOutputPort
        Implements IGraphicalObject
        Implements ICustomTypeDescriptor

        ''' <summary>
        ''' Characters the Name setter rejects; the same array is listed in its error message.
        ''' </summary>
        <NonSerialized()>
        Public ReadOnly InvalidPortNameCharacters As Char() = {"|"c, "="c, ":"c}

        <NonSerialized()>
        Private m_Bounds As Rectangle

        ''' <summary>
        ''' Backing fields for IOutputPort.Persist and PersistentValueIndex, which are reachable
        ''' only through that interface and are not serialized.
        ''' </summary>
        <NonSerialized()>
        Private m_Persist As Boolean

        <NonSerialized()>
        Private m_PersistentValueIndex As Integer

        <NonSerialized()>
        Private m_ForceConnection As Boolean

        <Browsable(False)>
        Public MustOverride ReadOnly Property Priority() As Integer Implements IInputPort.Priority

        <Browsable(False)>
        Public MustOverride Property InitialValue() As Double Implements IOutputPort.InitialValue

        <Browsable(False)>
        Public MustOverride Property DefaultValue() As DefaultValueInfo Implements IInputPort.DefaultValue

        ' The following definition is not mandatory, since the information
        ' about the link is available by accessing it from the block that 
        ' contains this port instance.
        Public MustOverride Function GetIncomingLink() As Link Implements IInputPort.GetIncomingLink
        ' The following definition is not mandatory, since the information
        ' about the link is available by accessing them from the block that 
        ' contains this port instance.
        Public MustOverride Function GetOutgoingLinks() As LinkCollection Implements IOutputPort.GetOutgoingLinks
        Public MustOverride Sub Remove()
        Public MustOverride Function CanUseDefaultValue() As Boolean Implements IInputPort.CanUseDefaultValue
        Public MustOverride Function IsNameAlreadyInUse(ByVal name As String) As Boolean

        ''' <summary>
        ''' Gets or sets the position of the upper left corner of the port.
        ''' </summary>
        ''' <value>The new position of the upper left corner of the instance.</value>
        ''' <returns>The position of the upper left corner of this instance.</returns>
        ''' <seealso cref="Bounds">Bounds</seealso>
        <DCDescription("ExportedPort_Location_DescriptionAttribute")>
        <DCCategory("General_CategoryAttribute_Layout")>
        Public Property Location As Point Implements IGraphicalObject.Location
            Get
                Return m_Bounds.Location
            End Get
            Set(ByVal value As Point)
                ' Moves the port while keeping its size; going through Bounds applies the size
                ' checks and the change notification.
                Me.Bounds = New Rectangle(value.X, value.Y, Me.Bounds.Width, Me.Bounds.Height)
            End Set
        End Property

        ''' <summary>
        ''' Gets the rectangle that describes the part of the screen covered 
        ''' by the control instance.
        ''' </summary>
        ''' <value>
        ''' The new position and dimensions of the part of the screen 
        ''' covered by the control instance.
        ''' </value>
        ''' <returns>
        ''' The position and the dimensions of the part of the 
        ''' screen covered by the control instance.
        ''' </returns>
        ''' <exception cref="System.ArgumentException">
        ''' The width is not a value between 10 and 1000.
        ''' The height is not a value between 4 and 1000
        ''' </exception>
        ''' <seealso cref="Location">Location</seealso>
        <Browsable(False)>
        Public Property Bounds() As Rectangle Implements IGraphicalObject.Bounds
            Get
                Return m_Bounds
            End Get
            Set(ByVal value As Rectangle)
                ' Limits are inclusive: widths from 10 to 1000 and heights from 4 to 1000 pass, so
                ' a width of 9 or a height of 1001 throws before anything changes.
                If value.Width < 10 OrElse value.Width > 1000 Then
                    Throw New ArgumentException(String.Format(My.Resources.Model_Strings.Shape_Bounds_WidthError, 10, 1000))
                End If
                If value.Height < 4 OrElse value.Height > 1000 Then
                    Throw New ArgumentException(String.Format(My.Resources.Model_Strings.Shape_Bounds_HeightError, 4, 1000))
                End If
                ' The change event fires only for a real change and carries the old and new
                ' rectangles; assigning an equal rectangle does nothing.
                If m_Bounds <> value Then
                    Dim v As Rectangle = m_Bounds
                    m_Bounds = value
                    OnPropertyChanged(New PropertyChangedEventArgs(Me, "Bounds", v, m_Bounds))
                End If
            End Set
        End Property

        <Browsable(False)>
        Public Overridable Property Top As Integer Implements IGraphicalObject.Top
            Get
                Return m_Bounds.Top
            End Get
            Set(ByVal value As Integer)
                ' Top and Left are set through Location, so each keeps the other coordinate and
                ' the size.
                Me.Location = New Point(Me.Left, value)
            End Set
        End Property

        <Browsable(False)>
        Public Overridable Property Left As Integer Implements IGraphicalObject.Left
            Get
                Return m_Bounds.Left
            End Get
            Set(ByVal value As Integer)
                Me.Location = New Point(value, Me.Top)
            End Set
        End Property

        <Browsable(False)>
        Public Overridable Property Width As Integer Implements IGraphicalObject.Width
            Get
                Return m_Bounds.Width
            End Get
            Set(ByVal value As Integer)
                ' Keeps the location and height; Bounds still checks the new width, so Width = 5
                ' throws ArgumentException.
                Me.Bounds = New Rectangle(Me.Location, New Size(value, Me.Bounds.Height))
            End Set
        End Property

        <Browsable(True)>
        <DCCategory("General_CategoryAttribute_Design")>
        Public Shadows Property Name() As String
            Get
                Return MyBase.Name
            End Get
            Set(ByVal value As String)
                ' Because Name is declared Shadows, these checks apply only when it is reached
                ' through an ExportedPort-typed reference. An empty string throws
                ' ArgumentNullException just as Nothing does; forbidden characters and then names
                ' held by another port are rejected next, before SetName stores the value.
                If String.IsNullOrEmpty(value) Then
                    Throw New ArgumentNullException("value")
                ElseIf value.IndexOfAny(InvalidPortNameCharacters) >= 0 Then
                    Throw New ArgumentException("The name can't contain any the following characters: " & Environment.NewLine & Braretix.Shared.Tools.CollectionTools.ConvertListToString(InvalidPortNameCharacters, "  "))
                ElseIf Me.IsNameAlreadyInUse(value) Then
                    Throw New ArgumentException(String.Format("The name '{0}' is already used by another port.", value))
                Else
                    MyBase.SetName(value)
                End If
            End Set
        End Property

        Protected Overrides ReadOnly Property DeserializeAtConstruction() As Boolean
            Get
                Return True
            End Get
        End Property

        Private Property Persist() As Boolean Implements IOutputPort.Persist
            Get
                Return m_Persist
            End Get
            Set(ByVal value As Boolean)
                m_Persist = value
            End Set
        End Property

        Private Property PersistentValueIndex() As Integer Implements IOutputPort.PersistentValueIndex
            Get
                Return m_PersistentValueIndex
            End Get
            Set(ByVal value As Integer)
                m_PersistentValueIndex = value
            End Set
        End Property

        Private Property IGraphicalObject_Name() As String Implements IGraphicalObject.Name
            Get
                ' Through IGraphicalObject the name is read-only in effect: the setter discards
                ' the value, so renaming must go through Name.
                Return Me.Name
            End Get
            Set(ByVal value As String)
            End Set
        End Property

        Protected Sub New(ByVal block As Block, ByVal name As String, ByVal type As PortType)
            MyBase.New(block, name, type, False)
            ' The default rectangle, 96 by 12 at the origin, lies within the Bounds limits; it is
            ' assigned to the field directly, without a change event.
            m_Bounds = New Rectangle(0, 0, 96, 12)
        End Sub

        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            ' m_Bounds stays empty until SetObjectData reads the stored rectangle.
            MyBase.New(info, context)
        End Sub

        '''<summary>
        '''Returns true if something is connected as output of this port
        '''</summary>
        Public Function IsConnected() As Boolean Implements IOutputPort.IsConnected
            ' Output-side test: true when at least one link leaves the port.
            Return (Me.GetOutgoingLinks().Count > 0)
        End Function

        '''<summary>
        '''Returns true is there is an incoming link on this port
        '''</summary>
        Public Function IsConnectedAsInput() As Boolean
            Return (Me.GetIncomingLink IsNot Nothing)
        End Function

        Private Function IInputPort_IsConnected() As Boolean Implements IInputPort.IsConnected
            ' The same object answers IsConnected differently by interface: through IInputPort it
            ' reports an incoming link, through IOutputPort any outgoing link.
            Return Me.IsConnectedAsInput
        End Function

        '''<summary>
        '''Returns true if a physical block (i.e. not an IOBlock) is connected to the incoming 
        '''end of a link that ends on this port.
        '''</summary>
        Public Overridable Function IsConnectedPhysically() As Boolean Implements IInputPort.IsConnectedPhysically
            ' Follows a chain of exported input ports upstream until it reaches a link from any
            ' other kind of port, which counts as physical; a missing link anywhere along the
            ' chain gives False. ExportedInputPort overrides this so that Optional ports also
            ' count as connected.
            Dim incomingLink As Link = GetIncomingLink()
            If incomingLink Is Nothing Then
                Return False
            End If
            If TypeOf incomingLink.FromPort Is ExportedInputPort Then
                Return DirectCast(incomingLink.FromPort, IInputPort).IsConnectedPhysically()
            Else
                Return True
            End If
        End Function

        '''<summary>
        '''Returns true if a physical block (i.e. not an IOBlock) is connected at the end of 
        '''a link that comes from this port.
        '''</summary>
        Public Overridable Function IsConnectedPhysicallyAsOutput() As Boolean
            ' Returns True at the first link ending on a port that is not an ExportedOutputPort,
            ' or on an ExportedOutputPort that is itself physically connected; False comes only
            ' when no link qualifies, including when there are no links.
            For Each link As Link In Me.GetOutgoingLinks()
                If TypeOf link.ToPort Is ExportedOutputPort Then
                    If DirectCast(link.ToPort, IOutputPort).IsConnectedPhysically() Then
                        Return True
                    End If
                Else
                    Return True
                End If
            Next
            Return False
        End Function

        Private Function IOutputPort_IsConnectedPhysically() As Boolean Implements IOutputPort.IsConnectedPhysically
            Return Me.IsConnectedPhysicallyAsOutput
        End Function

        Protected Overrides Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As StreamingContext)
            MyBase.GetObjectData(info, context)

            ' Stored as left,top,right,bottom, so the default rectangle is written as 0,0,96,12.
            info.AddValue("Bds", String.Format("{0},{1},{2},{3}", m_Bounds.Left, m_Bounds.Top, m_Bounds.Right, m_Bounds.Bottom))
        End Sub

        Protected Overrides Sub SetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo)
            MyBase.SetObjectData(info)
            ' The four values are read back with Rectangle.FromLTRB, so 10,20,106,32 gives a 96 by
            ' 12 rectangle at (10,20). Any failure, such as a missing entry, fewer than four parts
            ' or a non-numeric part, falls back to reading the entry as a serialized Rectangle,
            ' and an exception there propagates. Both paths set the field directly, so the size
            ' limits and change event of Bounds are skipped.
            Try
                Dim s As String = info.GetString("Bds")
                Dim parts As String() = s.Split({","c}, StringSplitOptions.RemoveEmptyEntries)
                m_Bounds = Rectangle.FromLTRB(CInt(parts(0)), CInt(parts(1)), CInt(parts(2)), CInt(parts(3)))
            Catch ex As Exception
                m_Bounds = CType(info.GetValue("Bds", GetType(Rectangle)), Rectangle)
            End Try
        End Sub

        Private Function ICustomTypeDescriptor_GetAttributes() As AttributeCollection Implements ICustomTypeDescriptor.GetAttributes
            ' These members pass True for noCustomTypeDesc, so TypeDescriptor uses the default
            ' reflection-based description instead of calling back into this implementation, which
            ' would recurse.
            Return TypeDescriptor.GetAttributes(Me, True)
        End Function

        Private Function ICustomTypeDescriptor_GetClassName() As String Implements ICustomTypeDescriptor.GetClassName
            Return TypeDescriptor.GetClassName(Me, True)
        End Function

        Private Function ICustomTypeDescriptor_GetComponentName() As String Implements ICustomTypeDescriptor.GetComponentName
            Return TypeDescriptor.GetComponentName(Me, True)
        End Function

        Private Function ICustomTypeDescriptor_GetConverter() As TypeConverter Implements ICustomTypeDescriptor.GetConverter
            Return TypeDescriptor.GetConverter(Me, True)
        End Function

        Private Function ICustomTypeDescriptor_GetDefaultEvent() As EventDescriptor Implements ICustomTypeDescriptor.GetDefaultEvent
            Return TypeDescriptor.GetDefaultEvent(Me, True)
        End Function

        Private Function ICustomTypeDescriptor_GetDefaultProperty() As PropertyDescriptor Implements ICustomTypeDescriptor.GetDefaultProperty
            Return TypeDescriptor.GetDefaultProperty(Me, True)
        End Function

        Private Function ICustomTypeDescriptor_GetEditor(ByVal editorBaseType As Type) As Object Implements ICustomTypeDescriptor.GetEditor
            Return TypeDescriptor.GetEditor(Me, editorBaseType, True)
        End Function

        Private Function ICustomTypeDescriptor_GetEvents() As EventDescriptorCollection Implements ICustomTypeDescriptor.GetEvents
            Return TypeDescriptor.GetEvents(Me, True)
        End Function

        Private Function ICustomTypeDescriptor_GetEvents(ByVal attributes() As Attribute) As EventDescriptorCollection Implements ICustomTypeDescriptor.GetEvents
            Return TypeDescriptor.GetEvents(Me, attributes, True)
        End Function

        Private Function ICustomTypeDescriptor_GetProperties() As PropertyDescriptorCollection Implements ICustomTypeDescriptor.GetProperties
            ' Properties are the one exception: both overloads go through the shared helper, and
            ' this one passes an empty attribute filter.
            Return Braretix.Shared.ComponentModel.ObjectTypeDescriptorHelper.GetProperties(Me, New Attribute() {})
        End Function

        Private Function ICustomTypeDescriptor_GetProperties(ByVal attributes() As Attribute) As PropertyDescriptorCollection Implements ICustomTypeDescriptor.GetProperties
            Return Braretix.Shared.ComponentModel.ObjectTypeDescriptorHelper.GetProperties(Me, attributes)
        End Function

        Private Function ICustomTypeDescriptor_GetPropertyOwner(ByVal pd As PropertyDescriptor) As Object Implements ICustomTypeDescriptor.GetPropertyOwner
            ' Every property descriptor is reported as owned by the port itself.
            Return Me
        End Function
    End Class

End Namespace
