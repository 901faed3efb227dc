' Wraps an LNS interop component-app object as an Entity so plugin command settings can be read
' and written through typed properties. The constructor stores one interop reference, and every
' property reads or writes that reference when it is used. Logged failures are rethrown with a
' bare Throw, so callers still see the original exception and stack trace. Enum-typed properties
' convert to and from the numeric fields the interop object holds. CommandScope is the only value
' that is worked out rather than copied, and it is taken from the type of the interop object's
' grandparent.
Imports Braretix.Shared.Runtime

Namespace Lon.Lns

    ''' <summary>
    ''' Wraps one LcaComponentApp. Every property reads or writes the interop object, and any
    ''' exception is logged before being rethrown unchanged.
    ''' </summary>
    Public Class LnsPluginCommandInfo
        Inherits Entity
        Implements ILnsEntity

        ''' <summary>
        ''' Gives code in the same assembly the same interop reference this wrapper uses. Changes
        ''' made through it are seen by every property here, because no copy is kept.
        ''' </summary>
        Friend ReadOnly Property LnsComponentApp() As Echelon.LNS.Interop.LcaComponentApp
            Get
                Return m_LnsPluginCommandInfo
            End Get
        End Property
        ''' <summary>
        ''' Set only by the constructor and never replaced, so the wrapper stays bound to one
        ''' interop object for its whole life.
        ''' </summary>
        Private m_LnsPluginCommandInfo As Echelon.LNS.Interop.LcaComponentApp

#Region " Lons Object Implementation "

        ''' <summary>
        ''' Overrides the Entity name so it is read from and written to the interop object's Name
        ''' each time, with no cached copy.
        ''' </summary>
        Public Overrides Property Name() As String
            Get
                Try
                    Return m_LnsPluginCommandInfo.Name
                Catch ex As Exception
                    ErrorManager.LogErrorBackgroundOnly(ex)
                    ' A bare Throw keeps the original stack trace, so logging here does not hide
                    ' where the interop call failed.
                    Throw
                End Try
            End Get
            Set(ByVal value As String)
                Try
                    m_LnsPluginCommandInfo.Name = value
                Catch ex As Exception
                    ErrorManager.LogErrorBackgroundOnly(ex)
                    Throw
                End Try
            End Set
        End Property

#End Region

        Public Property LnsObjectClassId() As LnsClassId
            Get
                Try
                    ' The class id is held as a Short. A value outside the Short range makes the
                    ' conversion in the setter raise OverflowException.
                    Return CType(m_LnsPluginCommandInfo.ComponentClassId, LnsClassId)
                Catch ex As Exception
                    ErrorManager.LogErrorBackgroundOnly(ex)
                    Throw
                End Try
            End Get
            Set(ByVal value As LnsClassId)
                Try
                    ' If the conversion overflows, the exception is raised before the assignment.
                    ' The interop value is left unchanged, and the error is logged and rethrown.
                    m_LnsPluginCommandInfo.ComponentClassId = CType(value, Short)
                Catch ex As Exception
                    ErrorManager.LogErrorBackgroundOnly(ex)
                    Throw
                End Try
            End Set
        End Property

        Public Property CommandId() As Plugin.CommandId
            Get
                Try
                    ' Held as an Integer and converted to the CommandId enum on read. A number
                    ' with no enum member reads back as that number without error.
                    Return CType(m_LnsPluginCommandInfo.CommandId, Plugin.CommandId)
                Catch ex As Exception
                    ErrorManager.LogErrorBackgroundOnly(ex)
                    Throw
                End Try
            End Get
            Set(ByVal value As Plugin.CommandId)
                Try
                    ' Enum-to-Integer conversion stores the enum's numeric value. For example, a
                    ' member whose value is 3 is written as 3.
                    m_LnsPluginCommandInfo.CommandId = CType(value, Integer)
                Catch ex As Exception
                    ErrorManager.LogErrorBackgroundOnly(ex)
                    Throw
                End Try
            End Set
        End Property

        Public Property PluginVersion() As String
            Get
                Try
                    ' The version is passed through as the interop string, with no parsing or
                    ' format check in either direction.
                    Return m_LnsPluginCommandInfo.VersionNumber
                Catch ex As Exception
                    ErrorManager.LogErrorBackgroundOnly(ex)
                    Throw
                End Try
            End Get
            Set(ByVal value As String)
                Try
                    m_LnsPluginCommandInfo.VersionNumber = value
                Catch ex As Exception
                    ErrorManager.LogErrorBackgroundOnly(ex)
                    Throw
                End Try
            End Set
        End Property

        Public Property PluginActiveXName() As String
            Get
                Try
                    ' PluginActiveXName maps to RegisteredServer. CommandAgent finds and removes
                    ' commands by this value.
                    Return m_LnsPluginCommandInfo.RegisteredServer
                Catch ex As Exception
                    ErrorManager.LogErrorBackgroundOnly(ex)
                    Throw
                End Try
            End Get
            Set(ByVal value As String)
                Try
                    m_LnsPluginCommandInfo.RegisteredServer = value
                Catch ex As Exception
                    ErrorManager.LogErrorBackgroundOnly(ex)
                    Throw
                End Try
            End Set
        End Property

        ''' <summary>
        ''' Maps to the interop DefaultAppFlag. Nothing here checks whether other commands also
        ''' carry the flag.
        ''' </summary>
        Public Property DefaultCommandFlag() As Boolean
            Get
                Try
                    Return m_LnsPluginCommandInfo.DefaultAppFlag
                Catch ex As Exception
                    ErrorManager.LogErrorBackgroundOnly(ex)
                    Throw
                End Try
            End Get
            Set(ByVal value As Boolean)
                Try
                    m_LnsPluginCommandInfo.DefaultAppFlag = value
                Catch ex As Exception
                    ErrorManager.LogErrorBackgroundOnly(ex)
                    Throw
                End Try
            End Set
        End Property

        Public Property Description() As String
            Get
                Try
                    Return m_LnsPluginCommandInfo.Description
                Catch ex As Exception
                    ErrorManager.LogErrorBackgroundOnly(ex)
                    Throw
                End Try
            End Get
            Set(ByVal value As String)
                Try
                    m_LnsPluginCommandInfo.Description = value
                Catch ex As Exception
                    ErrorManager.LogErrorBackgroundOnly(ex)
                    Throw
                End Try
            End Set
        End Property

        Public Property ManufacturerId() As String
            Get
                Try
                    Return m_LnsPluginCommandInfo.ManufacturerId
                Catch ex As Exception
                    ErrorManager.LogErrorBackgroundOnly(ex)
                    Throw
                End Try
            End Get
            Set(ByVal value As String)
                Try
                    m_LnsPluginCommandInfo.ManufacturerId = value
                Catch ex As Exception
                    ErrorManager.LogErrorBackgroundOnly(ex)
                    Throw
                End Try
            End Set
        End Property

        Public ReadOnly Property CommandScope() As Plugin.CommandScope
            Get
                Try
                    ' Select Case True runs the Case tests in order, and the first TypeOf that
                    ' matches wins. Each test reads Parent.Parent again from the interop object.
                    ' For an app whose grandparent is an LcaAppDevice, the System and
                    ' LonMarkObject tests fail first and Device is returned.
                    Select Case True
                        ' The scope comes from the type of the app's grandparent object. Any type
                        ' other than LcaSystem, LcaLonMarkObject or LcaAppDevice is reported as
                        ' ObjectServer.
                        Case TypeOf m_LnsPluginCommandInfo.Parent.Parent Is Echelon.LNS.Interop.LcaSystem
                            Return Plugin.CommandScope.System
                        Case TypeOf m_LnsPluginCommandInfo.Parent.Parent Is Echelon.LNS.Interop.LcaLonMarkObject
                            Return Plugin.CommandScope.LonMarkObject
                        Case TypeOf m_LnsPluginCommandInfo.Parent.Parent Is Echelon.LNS.Interop.LcaAppDevice
                            Return Plugin.CommandScope.Device
                        ' If Parent or Parent.Parent is Nothing, the first TypeOf test throws
                        ' NullReferenceException, which is logged and rethrown instead of falling
                        ' through to ObjectServer.
                        Case Else
                            Return Plugin.CommandScope.ObjectServer
                    End Select
                Catch ex As Exception
                    ErrorManager.LogErrorBackgroundOnly(ex)
                    Throw
                End Try
            End Get
        End Property

        Public Overrides ReadOnly Property QueryPath() As String
            Get
                ' Every instance returns an empty query path, whatever interop object it wraps.
                Return String.Empty
            End Get
        End Property

        ''' <summary>
        ''' Keeps the interop reference. Nothing is read from it until a property is used.
        ''' </summary>
        Public Sub New(ByVal owner As RootEntity, ByVal lnsPluginCommandInfo As Echelon.LNS.Interop.LcaComponentApp)
            ' The owner goes to the Entity base constructor, and this class keeps no reference to
            ' it.
            MyBase.New(owner)
            ' The reference is not checked for Nothing. A Nothing value is accepted here, and each
            ' later property access then fails inside its Try and is logged and rethrown.
            Me.m_LnsPluginCommandInfo = lnsPluginCommandInfo
        End Sub


    End Class

End Namespace
