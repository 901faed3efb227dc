' A configuration property that is not bound to a device: its format, length and value live in
' memory, in a single UnboundConfigurationPropertyElement created at index 0 by the constructor.
' The property keeps its own format and passes fixed length and a custom root node on to that
' element. The element falls back to the property's format when it has none of its own.
' ChangeFormat stores the new property format and then resets the format of each element whose
' effective format differs, so that those elements pick up the new one.
Imports Braretix.Network.Data.Lon.Drf


Namespace Lon.Unbound
    ''' <summary>
    ''' Represents a standalone configuration property to read/write type and value through the <see cref="RawValueHolder" /> object.
    ''' </summary>
    Public Class UnboundConfigurationProperty

        Inherits ConfigurationProperty

        ' Fields the members below read and write.
        Private m_Elements As List(Of ConfigurationPropertyElement)
        Private m_Flags As ConfigurationPropertyFlags
        Private m_Name As String
        Private m_TypeIndex As Integer
        Private m_TypeScope As FileScope
#Region "Fields"

#Region " Format "

        ''' <summary>
        ''' Nothing unless it is given to a constructor or set by ChangeFormat; elements without
        ''' their own format then report Nothing as well.
        ''' </summary>
        Private m_Format As TypeFormatInfo

#End Region

#End Region

#Region "Properties"

#Region " ConfigurationPropertyElement "

        Public Overrides Property Name() As String
            Get
                Return m_Name
            End Get
            Set(ByVal value As String)
                m_Name = value
            End Set
        End Property

        Public Overrides ReadOnly Property Format() As TypeFormatInfo
            Get
                Return m_Format
            End Get
        End Property

        Public Overrides ReadOnly Property Flags() As ConfigurationPropertyFlags
            Get
                Return m_Flags
            End Get
        End Property

        Public Overrides ReadOnly Property TypeScope() As FileScope
            Get
                Return m_TypeScope
            End Get
        End Property

        Public Overrides ReadOnly Property TypeIndex() As Integer
            Get
                Return m_TypeIndex
            End Get
        End Property

        ''' <summary>
        ''' Equals Length, so the property has no room beyond its current size.
        ''' </summary>
        Public Overrides ReadOnly Property MaxLength() As Integer
            Get
                Return Me.Length
            End Get
        End Property

        ''' <summary>
        ''' A fixed length of 0 or more wins; -1 takes the size from the root field's node info. For
        ''' example, a FixedLength of 4 gives 4 whatever the type's size.
        ''' </summary>
        Public Overrides ReadOnly Property Length() As Integer
            Get
                If Me.FixedLength > -1 Then
                    Return Me.FixedLength
                Else
                    Return Me.RootFieldNode.NodeInfo.Size
                End If
            End Get
        End Property

        ''' <summary>
        ''' Reads from the first element but writes to every element so they stay in step. Setting
        ''' -1 turns off left padding in each element, because UseLeftBytePadding needs 0 or more.
        ''' </summary>
        Public Property FixedLength() As Integer
            Get
                Return CType(Me.m_Elements(0), UnboundConfigurationPropertyElement).FixedLength
            End Get
            Set(ByVal value As Integer)
                Dim e As UnboundConfigurationPropertyElement
                For Each e In Me.m_Elements
                    e.FixedLength = value
                Next
            End Set
        End Property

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

        Public Overrides ReadOnly Property Elements() As System.Collections.Generic.List(Of ConfigurationPropertyElement)
            Get
                Return m_Elements
            End Get
        End Property

#End Region

#End Region

#Region "Methods"

        ''' <summary>
        ''' Every overload ends in the three-argument constructor, with -1 for no fixed length and
        ''' Nothing for a missing owner or format.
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

        Public Sub New(ByVal owner As RootEntity, ByVal format As TypeFormatInfo, ByVal fixedLength As Integer)
            MyBase.New(owner)
            Me.m_Format = format
            Me.m_Elements = New List(Of ConfigurationPropertyElement)
            ' The only element created here carries the fixed length.
            Me.m_Elements.Add(New UnboundConfigurationPropertyElement(Me, 0, fixedLength))
        End Sub


        ''' <summary>
        ''' The comparison uses each element's effective format. After ResetFormat clears an
        ''' element's own format, the element reads the new format through the property.
        ''' </summary>
        Public Overrides Overloads Sub ChangeFormat(ByVal newFormat As TypeFormatInfo, ByVal permanent As Boolean)
            Me.m_Format = newFormat
            Dim elmt As UnboundConfigurationPropertyElement
            For Each elmt In Me.Elements()
                If elmt.Format <> newFormat Then
                    elmt.ResetFormat()
                End If
            Next
        End Sub


        Public Overrides Overloads Sub ResetFormat()
            Me.ChangeFormat(Nothing)
        End Sub

        ''' <summary>
        ''' Affects only the first element, whose RootFieldNode then returns this node instead of
        ''' the base node.
        ''' </summary>
        Public Sub SetCustomRootFieldNode(ByVal customNode As TreeNodeBase)
            CType(Me.Elements(0), UnboundConfigurationPropertyElement).SetCustomRootFieldNode(customNode)
        End Sub

#End Region

    End Class
End Namespace
