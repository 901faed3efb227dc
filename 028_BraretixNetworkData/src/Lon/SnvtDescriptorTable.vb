' Declares an abstract contract for reading and writing per-variable type indices, either one
' variable at a time or in batches keyed by variable. It also exposes a read-only flag, a reload
' hook and a list of type-changeable variables.
Namespace Lon

''' <summary>
''' Base for reading and writing the type index of network variables. The list overloads return or
''' accept one index per variable.
''' </summary>
Public MustInherit Class SnvtDescriptorTable

    ''' <summary>
    ''' Protected, so only derived classes can create instances.
    ''' </summary>
    Protected Sub New()

    End Sub

    Public MustOverride Function ReadTypeIndex(ByVal value As Braretix.Network.Data.Lon.NetworkVariable) As Byte
    Public MustOverride Function ReadTypeIndex(ByVal values As System.Collections.Generic.List(Of Braretix.Network.Data.Lon.NetworkVariable)) As System.Collections.Generic.Dictionary(Of NetworkVariable, Byte)

    Public MustOverride Sub WriteTypeIndex(ByVal nv As NetworkVariable, ByVal value As Byte)
    Public MustOverride Sub WriteTypeIndex(ByVal values As System.Collections.Generic.Dictionary(Of NetworkVariable, Byte))

    ''' <summary>
    ''' Brackets are required because ReadOnly is a Visual Basic keyword.
    ''' </summary>
    Public MustOverride ReadOnly Property [ReadOnly] As Boolean
    Public MustOverride Sub Reload()

    ''' <summary>
    ''' The setter is Friend, so outside code can read the list but not replace it; it stays Nothing
    ''' until set.
    ''' </summary>
    Public Property TypeChangeableNetworkVariables() As List(Of NetworkVariable)
        Get
            Return m_TypeChangeableNetworkVariables
        End Get
        Friend Set(ByVal value As List(Of NetworkVariable))
            m_TypeChangeableNetworkVariables = value
        End Set
    End Property

    Private m_TypeChangeableNetworkVariables As List(Of NetworkVariable)

End Class

End Namespace
