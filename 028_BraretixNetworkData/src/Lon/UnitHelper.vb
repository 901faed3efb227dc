' Two LonUnitMapping subclasses key a unit either by a format name or by an integer string id, on
' top of the scope and program id kept by the base class. Each Equals override first calls the
' base check, which requires the same runtime type, the same scope and program ids that match for
' that scope, and only then compares its own key, so a format-name mapping never equals a
' string-id mapping.
Imports Braretix.Network.Data.Lon.Drf
Imports Braretix.Network.Data.Units

Namespace Lon

#Region " LonFormatNameUnitMapping "

    Public Class LonFormatNameUnitMapping
        Inherits LonUnitMapping

#Region " Private data "

        ''' <summary>
        ''' The name of the format (ex: "US_mil")
        ''' </summary>
        Private m_FormatName As String

#End Region

#Region " Ctors "

        ''' <summary>
        ''' Leaves the base defaults in place: standard scope and an empty program id.
        ''' </summary>
        Public Sub New(ByVal formatName As String, ByVal unit As Braretix.Network.Data.Units.Unit)
            MyBase.New(unit)
            m_FormatName = formatName
        End Sub

        Public Sub New(ByVal formatName As String,
                       ByVal unit As Braretix.Network.Data.Units.Unit,
                       ByVal scope As FileScope,
                       ByVal programId As ProgramIdInfo)
            MyBase.New(unit, scope, programId)
            m_FormatName = formatName
        End Sub

#End Region

#Region " Properties "

        Public ReadOnly Property FormatName() As String
            Get
                Return m_FormatName
            End Get
        End Property

#End Region

#Region " Equals override "

        Public Overloads Overrides Function Equals(ByVal obj As Object) As Boolean

            ' The cast only runs after MyBase.Equals returned True, which needs obj to have the
            ' same runtime type as this instance, so it cannot fail here.
            If MyBase.Equals(obj) AndAlso
                Me.FormatName = CType(obj, LonFormatNameUnitMapping).FormatName Then
                Return True
            End If
            Return False
        End Function

#End Region

    End Class

#End Region

#Region " LonStringIdUnitMapping "

    Public Class LonStringIdUnitMapping
        Inherits LonUnitMapping


#Region " Private data "

        ''' <summary>
        ''' The string id of the unit.
        ''' </summary>
        Private m_StringId As Integer

#End Region

#Region " Ctors "

        Public Sub New(ByVal stringId As Integer, ByVal unit As Unit)
            MyBase.New(unit)
            m_StringId = stringId
        End Sub

        Public Sub New(ByVal stringId As Integer,
                       ByVal unit As Unit,
                       ByVal scope As FileScope,
                       ByVal programId As ProgramIdInfo)
            MyBase.New(unit, scope, programId)
            m_StringId = stringId
        End Sub

#End Region

#Region " Properties "

        Public ReadOnly Property StringId() As Integer
            Get
                Return m_StringId
            End Get
        End Property

#End Region


#Region " Dictionary support "

        ''' <summary>
        ''' Mappings with equal scope, program id and string id are equal even when their Unit
        ''' differs, since neither this check nor the base one compares units.
        ''' </summary>
        Public Overloads Overrides Function Equals(ByVal obj As Object) As Boolean

            If MyBase.Equals(obj) AndAlso
                Me.StringId = CType(obj, LonStringIdUnitMapping).StringId Then
                Return True
            End If
            Return False
        End Function

#End Region

    End Class

#End Region

End Namespace
