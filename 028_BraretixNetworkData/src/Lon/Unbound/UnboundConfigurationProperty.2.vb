' Holds a configuration property that is not tied to a device, keeping its name, format, flags,
' type scope and type index in its own fields. The constructor creates a single
' UnboundConfigurationPropertyElement at index 0, and that element holds the value. Length and
' FixedLength are both delegated to the elements. A format change stores the new format on the
' property first. It then resets every element whose format differs, and such an element falls
' back to the property's Format whenever it has no format of its own.
#Region " Imports "

Imports Braretix.Network.Data.Lon.Drf

#End Region


Namespace Lon.Unbound

    Public Class UnboundConfigurationProperty
        Inherits ConfigurationProperty

#Region " Fields "

        Private m_Name As String

        ''' <summary>
        ''' These fields are public and have no setters on the overriding properties, so callers
        ''' assign them directly. The matching properties return them unchanged.
        ''' </summary>
        Public m_Format As TypeFormatInfo
        Public m_Flags As ConfigurationPropertyFlags
        Public m_TypeScope As FileScope
        Public m_TypeIndex As Integer

        ''' <summary>
        ''' The constructor fills this with one element. FixedLength and SetCustomRootFieldNode both
        ''' read index 0, so the list must never be empty.
        ''' </summary>
        Private m_Elements As List(Of IConfigurationPropertyElement)

#End Region

#Region " Properties "

        Public Overrides Property Name() As String
            Get
                Return m_Name
            End Get
            Set(ByVal value As String)
                m_Name = value
            End Set
        End Property

        Public Overrides ReadOnly Property Format As TypeFormatInfo
            Get
                Return m_Format
            End Get
        End Property

        ''' <summary>
        ''' Configuration Property flags.
        ''' </summary>
        ''' <value>Configuration property flags.</value>
        ''' <see cref="ConfigurationPropertyFlags"/>
        Public Overrides ReadOnly Property Flags() As ConfigurationPropertyFlags
            Get
                Return m_Flags
            End Get
        End Property

        ''' <summary>
        ''' Configuration property type scope.
        ''' </summary>
        ''' <value>Configuration property type scope.</value>
        Public Overrides ReadOnly Property TypeScope() As FileScope
            Get
                Return m_TypeScope
            End Get
        End Property

        ''' <summary>
        ''' Configuration property type index.
        ''' </summary>
        ''' <value>Configuration property type index.</value>
        Public Overrides ReadOnly Property TypeIndex() As Integer
            Get
                Return m_TypeIndex
            End Get
        End Property

        ''' <summary>
        ''' MaxLength is the same as Length, so an unbound property never reports spare room beyond
        ''' its current size.
        ''' </summary>
        Public Overrides ReadOnly Property MaxLength() As Integer
            Get
                Return Me.Length
            End Get
        End Property

        Public Overrides ReadOnly Property Length() As Integer
            Get
                ' A fixed length of -1 means "none". For example, FixedLength 4 gives Length 4,
                ' while -1 makes Length the size of the root field node's type.
                If Me.FixedLength > -1 Then
                    Return Me.FixedLength
                Else
                    Return RootFieldNode.NodeInfo.Size
                End If
            End Get
        End Property

        ''' <summary>
        ''' The getter reads only the first element. The setter writes every element, which keeps
        ''' all the elements equal.
        ''' </summary>
        Public Property FixedLength() As Integer
            Get
                Return DirectCast(m_Elements(0), UnboundConfigurationPropertyElement).FixedLength
            End Get
            Set(ByVal value As Integer)
                For Each element As UnboundConfigurationPropertyElement In m_Elements
                    element.FixedLength = value
                Next
            End Set
        End Property

        ''' <summary>
        ''' ConfigurationPropertyElement.CreateRootFieldNode copies the owning network variable's
        ''' format only when TypeInherited is true. Returning False means the elements build their
        ''' root node from their own or this property's format.
        ''' </summary>
        Public Overrides ReadOnly Property TypeInherited() As Boolean
            Get
                Return False
            End Get
        End Property

        Public Overrides ReadOnly Property IsNci() As Boolean
            Get
                Return False
            End Get
        End Property

        Public Overrides ReadOnly Property Elements() As List(Of IConfigurationPropertyElement)
            Get
                Return m_Elements
            End Get
        End Property

#End Region

#Region " Construction "

        ''' <summary>
        ''' Every overload funnels into the three-argument constructor, with Nothing for a missing
        ''' owner or format and -1 for no fixed length.
        ''' </summary>
        Public Sub New()
            Me.New(Nothing, Nothing, -1)
        End Sub

        Public Sub New(ByVal fixedLength As Integer)
            Me.New(Nothing, Nothing, fixedLength)
        End Sub

        Public Sub New(ByVal owner As RootEntity)
            Me.New(owner, Nothing, -1)
        End Sub

        Public Sub New(ByVal format As TypeFormatInfo)
            Me.New(Nothing, format, -1)
        End Sub

        Public Sub New(ByVal owner As RootEntity, ByVal fixedLength As Integer)
            Me.New(owner, Nothing, fixedLength)
        End Sub

        Public Sub New(ByVal format As TypeFormatInfo, ByVal fixedLength As Integer)
            Me.New(Nothing, format, fixedLength)
        End Sub

        ''' <summary>
        ''' Instanciates a new UnboundConfigurationProperty.
        ''' </summary>
        ''' <param name="owner">parent.</param>
        ''' <param name="format">data type format of the UCP.</param>
        ''' <param name="fixedLength">size fore the UCP. -1 if no fixed length.</param>
        Public Sub New(ByVal owner As RootEntity, ByVal format As TypeFormatInfo, ByVal fixedLength As Integer)
            MyBase.New(owner)

            Me.m_Format = format
            m_Elements = New List(Of IConfigurationPropertyElement)
            ' The fixed length is passed to the element. With a value of 0 or more, the element's
            ' RawValue is left-padded to that size.
            m_Elements.Add(New UnboundConfigurationPropertyElement(Me, 0, fixedLength))
        End Sub

#End Region

#Region " Methods "

        ''' <summary>
        ''' The property format is stored before the loop runs. An element that has no own format
        ''' reads it back through ConfigurationProperty.Format.
        ''' </summary>
        Public Overrides Sub ChangeFormat(ByVal newFormat As TypeFormatInfo, ByVal permanent As Boolean)

            ' Update the type information.
            Me.m_Format = newFormat

            ' All the elements to the default format, if needed.
            For Each element As UnboundConfigurationPropertyElement In Me.Elements
                ' Only elements whose format differs are reset, so the others keep their current
                ' root field and value.
                If element.Format <> newFormat Then
                    element.ResetFormat()
                End If
            Next
        End Sub

        Public Overrides Sub ResetFormat()
            ChangeFormat(Nothing)
        End Sub

        ''' <summary>
        ''' Once set, the element's RootFieldNode property returns this node instead of building one
        ''' from the format.
        ''' </summary>
        Public Sub SetCustomRootFieldNode(ByVal customNode As TreeNodeBase)
            DirectCast(Elements(0), UnboundConfigurationPropertyElement).SetCustomRootFieldNode(customNode)
        End Sub

#End Region

    End Class

End Namespace
