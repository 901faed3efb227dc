' Describes one favorite group on an LCD screen: its name plus four read and write flags for
' operator and guest users. Serialization moves these five values under short keys through
' GetObjectData and SetObjectData. GetReadAccessRight and GetReadWriteAccessRight reduce the flags
' to numeric levels, and GetFormattedFavoriteString encodes those levels as prefixes before the
' group name.
Imports System.Runtime.Serialization
Imports Braretix.Shared.Serialization

Namespace Configuration.Common
    <Serializable>
    Public Class LcdScreenFavoriteGroupInfo
        Inherits SerializableObject
        Implements ICloneable

#Region " Constants "
        ''' <summary>
        ''' Format strings for the prefixes built by GetFormattedFavoriteString; {0} receives the
        ''' numeric level, and uppercase G versus lowercase g tells the read part from the write
        ''' part.
        ''' </summary>
        Private Const ReadOnlyCode As String = "%{0}G"
        Private Const NoAccessCode As String = "%{0}g"
#End Region

#Region " Fields "
        ''' <summary>
        ''' Excluded from default serialization; the values travel only under the keys written in
        ''' GetObjectData and read in SetObjectData.
        ''' </summary>
        <NonSerialized>
        Private m_GroupName As String
        <NonSerialized>
        Private m_OperatorReadAccess As Boolean
        <NonSerialized>
        Private m_OperatorWriteAccess As Boolean
        <NonSerialized>
        Private m_GuestReadAccess As Boolean
        <NonSerialized>
        Private m_GuestWriteAccess As Boolean
#End Region

#Region " Properties "
        Public Property GroupName() As String
            Get
                Return m_GroupName
            End Get
            Set(ByVal value As String)
                m_GroupName = value
            End Set
        End Property

        Public Property OperatorReadAccess() As Boolean
            Get
                Return m_OperatorReadAccess
            End Get
            Set(ByVal value As Boolean)
                m_OperatorReadAccess = value
            End Set
        End Property

        Public Property OperatorWriteAccess() As Boolean
            Get
                Return m_OperatorWriteAccess
            End Get
            Set(ByVal value As Boolean)
                m_OperatorWriteAccess = value
            End Set
        End Property

        Public Property GuestReadAccess() As Boolean
            Get
                Return m_GuestReadAccess
            End Get
            Set(ByVal value As Boolean)
                m_GuestReadAccess = value
            End Set
        End Property

        Public Property GuestWriteAccess() As Boolean
            Get
                Return m_GuestWriteAccess
            End Get
            Set(ByVal value As Boolean)
                m_GuestWriteAccess = value
            End Set
        End Property
#End Region

#Region " Constructors "
        ''' <summary>
        ''' Used by Clone, which then sets every property through an object initializer.
        ''' </summary>
        Private Sub New()
        End Sub

        ''' <summary>
        ''' A group created from a name alone grants all four rights, so GetFormattedFavoriteString
        ''' returns the bare name for it.
        ''' </summary>
        Public Sub New(ByVal groupName As String)
            Me.New(groupName, True, True, True, True)
        End Sub
        Public Sub New(ByVal groupName As String, ByVal operatorReadAccess As Boolean, ByVal operatorWriteAccess As Boolean, ByVal guestReadAccess As Boolean, ByVal guestWriteAccess As Boolean)
            Me.GroupName = groupName
            Me.OperatorReadAccess = operatorReadAccess
            Me.OperatorWriteAccess = operatorWriteAccess
            Me.GuestReadAccess = guestReadAccess
            Me.GuestWriteAccess = guestWriteAccess
        End Sub

        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
        End Sub

        Protected Overrides Sub GetObjectData(info As SerializationInfo, context As StreamingContext)
            MyBase.GetObjectData(info, context)

            ' These keys must match the ones read in SetObjectData; renaming one on either side
            ' stops earlier written data from being read back.
            info.AddValue("FavGrp", m_GroupName)
            info.AddValue("OR", m_OperatorReadAccess)
            info.AddValue("OW", m_OperatorWriteAccess)
            info.AddValue("GR", m_GuestReadAccess)
            info.AddValue("GW", m_GuestWriteAccess)
        End Sub

        Protected Overrides Sub SetObjectData(info As SerializationInfo)
            MyBase.SetObjectData(info)

            m_GroupName = info.GetValue("FavGrp", GetType(String))
            m_OperatorReadAccess = info.GetValue("OR", GetType(Boolean))
            m_OperatorWriteAccess = info.GetValue("OW", GetType(Boolean))
            m_GuestReadAccess = info.GetValue("GR", GetType(Boolean))
            m_GuestWriteAccess = info.GetValue("GW", GetType(Boolean))
        End Sub
#End Region

#Region " Methods "
        Private Function IClone_Clone() As Object Implements System.ICloneable.Clone
            Return Me.Clone
        End Function

        ''' <summary>
        ''' Shadows the base Clone so callers get the concrete type, and ICloneable.Clone routes
        ''' here; only the five properties declared in this class are copied.
        ''' </summary>
        Public Shadows Function Clone() As LcdScreenFavoriteGroupInfo
            Return New LcdScreenFavoriteGroupInfo() With {
                .GroupName = Me.GroupName,
                .OperatorReadAccess = Me.OperatorReadAccess,
                .OperatorWriteAccess = Me.OperatorWriteAccess,
                .GuestReadAccess = Me.GuestReadAccess,
                .GuestWriteAccess = Me.GuestWriteAccess
            }
        End Function

        ''' <summary>
        ''' A level of 0 adds no prefix; if either level is above 0, the result is ChrW(3), then the
        ''' read prefix, then the write prefix, then the name. Example: for name Lights with guest
        ''' read, operator write and no guest write, the read level is 0 and the write level is 1,
        ''' giving ChrW(3) followed by %1gLights; with every flag false it gives ChrW(3) followed by
        ''' %2G%2gLights.
        ''' </summary>
        Public Function GetFormattedFavoriteString() As String
            Dim favoriteString As String = GroupName
            Dim writeAccessRight = CInt(GetReadWriteAccessRight())
            Dim writeAccessRightText = If(writeAccessRight > 0, String.Format(NoAccessCode, writeAccessRight), String.Empty)
            Dim readAccessRight = CInt(GetReadAccessRight())
            Dim readAccessRightText = If(readAccessRight > 0, String.Format(ReadOnlyCode, readAccessRight), String.Empty)
            If (writeAccessRight > 0 OrElse readAccessRight > 0) Then
                favoriteString = ChrW(3) + String.Format("{0}{1}{2}", readAccessRightText, writeAccessRightText, GroupName)
            End If
            Return favoriteString
        End Function

        Public Function GetReadAccessRight() As LcdUserAccessRight
            ' Guest read takes precedence and yields 0 whatever the operator flag is; otherwise
            ' operator read yields 1, and no read access yields 2.
            Return CType(2 - If(GuestReadAccess, 2, If(OperatorReadAccess, 1, 0)), LcdUserAccessRight)
        End Function
        Public Function GetReadWriteAccessRight() As LcdUserAccessRight
            ' Each granted write flag lowers the level by one from 2, so both flags give 0, either
            ' one alone gives 1 and neither gives 2.
            Return CType(2 - If(GuestWriteAccess, 1, 0) - If(OperatorWriteAccess, 1, 0), LcdUserAccessRight)
        End Function
#End Region

    End Class
End Namespace
