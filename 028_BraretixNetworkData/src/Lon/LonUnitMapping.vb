#Region " Imports "

Imports System.Diagnostics.CodeAnalysis
Imports Braretix.Network.Data.Lon.Drf
Imports Braretix.Network.Data.Units

#End Region

Namespace Lon

#Region " LonUnitMapping "

    ''' <summary>
    ''' This is the base for mappings from a format key to a Unit. Scope and program id default to
    ''' the standard file and ProgramIdInfo.Empty when only a unit is given.
    ''' </summary>
    <SuppressMessage("Microsoft.MSInternal", "CA905:SystemAndMicrosoftNamespacesRequireApproval")> _
    Public MustInherit Class LonUnitMapping

#Region " Private data "

        ''' <summary>
        ''' The scope and the transceiver program id used to lookup conversion informations.
        ''' </summary>
        Private m_Scope As FileScope = FileScope.Standard
        Private m_ProgramId As ProgramIdInfo = ProgramIdInfo.Empty

        ''' <summary>
        ''' The <see cref="Braretix.Network.Data.Units.Unit"/> used to define the unit loaded from this mapping.
        ''' </summary>
        Private m_Unit As Unit
#End Region

#Region " Ctors "

        Public Sub New(ByVal unit As Unit)
            m_Unit = unit
        End Sub

        Public Sub New(ByVal unit As Unit,
                       ByVal scope As FileScope,
                       ByVal programId As ProgramIdInfo)
            m_Scope = scope
            m_ProgramId = programId
            m_Unit = unit
        End Sub

#End Region

#Region " Properties "

        Public ReadOnly Property [Scope]() As FileScope
            Get
                Return m_Scope
            End Get
        End Property

        Public ReadOnly Property ProgramId() As ProgramIdInfo
            Get
                Return m_ProgramId
            End Get
        End Property

        Public ReadOnly Property Unit() As Unit
            Get
                Return m_Unit
            End Get
        End Property

#End Region

#Region " Equals override "

        ''' <summary>
        ''' The Unit is not compared, so mappings with the same key, scope and program id are equal
        ''' even when their units differ. Subclasses add their own key.
        ''' </summary>
        Public Overloads Overrides Function Equals(ByVal obj As Object) As Boolean

            ' If there is no object or the two objects are not the same type return false.
            If obj Is Nothing OrElse Not Me.GetType() Is obj.GetType() Then
                Return False
            End If

            Dim other As LonUnitMapping = CType(obj, LonUnitMapping)
            ' Program ids are compared through EqualsForScope, using the scope already checked
            ' equal in the first condition.
            If other.Scope <> Me.Scope OrElse
               Not other.ProgramId.EqualsForScope(Me.ProgramId, other.Scope) Then
                Return False
            End If

            Return True
        End Function

#End Region

    End Class

#End Region

End Namespace
