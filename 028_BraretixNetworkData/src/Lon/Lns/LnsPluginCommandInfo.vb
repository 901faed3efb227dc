' Wraps an LNS interop component-application record as an Entity, so the rest of the program can
' read and change a plugin command registration through typed properties. Every property forwards
' directly to the wrapped interop object with no local caching, so each get or set reaches the
' interop layer. On any failure the exception is logged in the background and rethrown unchanged,
' so callers still see the original error. Enum-typed properties convert between the program's
' enums and the numeric fields of the interop object. The wrapped object is supplied once by the
' constructor and never replaced.
Imports Braretix.Shared

Namespace Lon.Lns
Public Class LnsPluginCommandInfo
    Inherits Entity
    Implements ILnsEntity

#Region " Fields "

    ''' <summary>
    ''' The only state of this class; all properties read and write through it, so if it is Nothing
    ''' each property logs and rethrows a NullReferenceException.
    ''' </summary>
    Private m_LnsPluginCommandInfo As Echelon.LNS.Interop.LcaComponentApp

#End Region

#Region " Properites "

    ''' <summary>
    ''' Gives code in the same assembly the raw interop object for members that this class does not
    ''' wrap.
    ''' </summary>
    Friend ReadOnly Property LnsComponentApp As Echelon.LNS.Interop.LcaComponentApp
        Get
            Return m_LnsPluginCommandInfo
        End Get
    End Property

    Public Overrides Property Name As String
        Get
            Try
                Return m_LnsPluginCommandInfo.Name
            Catch ex As Exception
                ' Logging happens before the bare Throw, which rethrows the same exception with
                ' its stack trace intact rather than wrapping it.
                Braretix.Shared.Runtime.ErrorManager.LogErrorBackgroundOnly(ex)
                Throw
            End Try
        End Get
        Set(ByVal value As String)
            Try
                m_LnsPluginCommandInfo.Name = value
            Catch ex As Exception
                Braretix.Shared.Runtime.ErrorManager.LogErrorBackgroundOnly(ex)
                Throw
            End Try
        End Set
    End Property

    Public Property LnsObjectClassId As LnsClassId
        Get
            Try
                ' The interop field is numeric, so any stored value becomes an LnsClassId, even
                ' one with no named enum member.
                Return CType(m_LnsPluginCommandInfo.ComponentClassId, LnsClassId)
            Catch ex As Exception
                Braretix.Shared.Runtime.ErrorManager.LogErrorBackgroundOnly(ex)
                Throw
            End Try
        End Get
        Set(ByVal value As LnsClassId)
            Try
                ' The interop field is a Short, and VB conversions are checked by default, so an
                ' enum value outside the Short range raises an overflow that is logged and
                ' rethrown.
                m_LnsPluginCommandInfo.ComponentClassId = CType(value, Short)
            Catch ex As Exception
                Braretix.Shared.Runtime.ErrorManager.LogErrorBackgroundOnly(ex)
                Throw
            End Try
        End Set
    End Property

    Public Property CommandId As Plugin.CommandId
        Get
            Try
                ' The integer is cast to the enum without validation, so unknown command numbers
                ' pass through as unnamed enum values.
                Return CType(m_LnsPluginCommandInfo.CommandId, Plugin.CommandId)
            Catch ex As Exception
                Braretix.Shared.Runtime.ErrorManager.LogErrorBackgroundOnly(ex)
                Throw
            End Try
        End Get
        Set(ByVal value As Plugin.CommandId)
            Try
                m_LnsPluginCommandInfo.CommandId = CType(value, Integer)
            Catch ex As Exception
                Braretix.Shared.Runtime.ErrorManager.LogErrorBackgroundOnly(ex)
                Throw
            End Try
        End Set
    End Property

    Public Property PluginVersion As String
        Get
            Try
                Return m_LnsPluginCommandInfo.VersionNumber
            Catch ex As Exception
                Braretix.Shared.Runtime.ErrorManager.LogErrorBackgroundOnly(ex)
                Throw
            End Try
        End Get
        Set(ByVal value As String)
            Try
                m_LnsPluginCommandInfo.VersionNumber = value
            Catch ex As Exception
                Braretix.Shared.Runtime.ErrorManager.LogErrorBackgroundOnly(ex)
                Throw
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Reads and writes the interop RegisteredServer field under a different public name.
    ''' </summary>
    Public Property PluginActiveXName As String
        Get
            Try
                Return m_LnsPluginCommandInfo.RegisteredServer
            Catch ex As Exception
                Braretix.Shared.Runtime.ErrorManager.LogErrorBackgroundOnly(ex)
                Throw
            End Try
        End Get
        Set(ByVal value As String)
            Try
                m_LnsPluginCommandInfo.RegisteredServer = value
            Catch ex As Exception
                Braretix.Shared.Runtime.ErrorManager.LogErrorBackgroundOnly(ex)
                Throw
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Maps onto the interop DefaultAppFlag field.
    ''' </summary>
    Public Property DefaultCommandFlag As Boolean
        Get
            Try
                Return m_LnsPluginCommandInfo.DefaultAppFlag
            Catch ex As Exception
                Braretix.Shared.Runtime.ErrorManager.LogErrorBackgroundOnly(ex)
                Throw
            End Try
        End Get
        Set(ByVal value As Boolean)
            Try
                m_LnsPluginCommandInfo.DefaultAppFlag = value
            Catch ex As Exception
                Braretix.Shared.Runtime.ErrorManager.LogErrorBackgroundOnly(ex)
                Throw
            End Try
        End Set
    End Property

    Public Property Description As String
        Get
            Try
                Return m_LnsPluginCommandInfo.Description
            Catch ex As Exception
                Braretix.Shared.Runtime.ErrorManager.LogErrorBackgroundOnly(ex)
                Throw
            End Try
        End Get
        Set(ByVal value As String)
            Try
                m_LnsPluginCommandInfo.Description = value
            Catch ex As Exception
                Braretix.Shared.Runtime.ErrorManager.LogErrorBackgroundOnly(ex)
                Throw
            End Try
        End Set
    End Property

    Public Property ManufacturerId As String
        Get
            Try
                Return m_LnsPluginCommandInfo.ManufacturerId
            Catch ex As Exception
                Braretix.Shared.Runtime.ErrorManager.LogErrorBackgroundOnly(ex)
                Throw
            End Try
        End Get
        Set(ByVal value As String)
            Try
                m_LnsPluginCommandInfo.ManufacturerId = value
            Catch ex As Exception
                Braretix.Shared.Runtime.ErrorManager.LogErrorBackgroundOnly(ex)
                Throw
            End Try
        End Set
    End Property

    Public ReadOnly Property CommandScope As Plugin.CommandScope
        Get
            Try
                ' Select Case True tests each Case in order and returns on the first match, so the
                ' order of the type checks decides the result. Scope comes from the grandparent of
                ' the wrapped object, two Parent steps up.
                Select Case True
                    Case TypeOf m_LnsPluginCommandInfo.Parent.Parent Is Echelon.LNS.Interop.LcaSystem
                        Return Plugin.CommandScope.System

                    Case TypeOf m_LnsPluginCommandInfo.Parent.Parent Is Echelon.LNS.Interop.LcaLonMarkObject
                        Return Plugin.CommandScope.LonMarkObject

                    Case TypeOf m_LnsPluginCommandInfo.Parent.Parent Is Echelon.LNS.Interop.LcaAppDevice
                        Return Plugin.CommandScope.Device

                    ' Any grandparent that is not one of the three types above, such as an
                    ' unrecognized interop type, is reported as ObjectServer. A missing Parent
                    ' raises an error, which is logged and rethrown instead.
                    Case Else
                        Return Plugin.CommandScope.ObjectServer
                End Select
            Catch ex As Exception
                Braretix.Shared.Runtime.ErrorManager.LogErrorBackgroundOnly(ex)
                Throw
            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property QueryPath As String
        Get
            ' This entity reports an empty query path.
            Return String.Empty
        End Get
    End Property

#End Region

#Region " Constructor & Initialization "

    ''' <summary>
    ''' The owner goes to the Entity base. The interop object is stored without checks, so a Nothing
    ''' argument only fails later, when a property is first used.
    ''' </summary>
    Public Sub New(ByVal owner As RootEntity, ByVal lnsPluginCommandInfo As Echelon.LNS.Interop.LcaComponentApp)
        MyBase.New(owner)

        Me.m_LnsPluginCommandInfo = lnsPluginCommandInfo
    End Sub

#End Region


End Class
End Namespace
