' Describes one named setting for an object being created: either a value held in the instance, or
' a link that reads and writes a property of another object through reflection. ObjectProperty
' decides on each Value access which path to take, using the link state and flags fixed by
' whichever constructor built it. Clone rebuilds an instance through the constructor that matches
' that state. ObjectPropertyDictionary keys such settings by name.
Imports System.ComponentModel
Imports System.Collections.Generic
Imports Braretix.Network.Data.Lon.Lns
Imports Braretix.Network.Data.Lon.Lns.Plugin
Imports Braretix.Device.Data
Imports Braretix.Shared.Collections
Imports Braretix.Drivers.Technology
Imports System.Reflection

Namespace Lon.Lns
    Public Class ObjectProperty

        Private m_Name As String
        Private m_Value As Object
        Private m_Arguments As Object()
        Private m_PropertyLinked As Boolean
        Private m_LinkedName As String
        Private m_LinkedPropertyOwner As Object
        Private m_LinkedArguments As Object()
        ''' <summary>
        ''' Flag for the target member itself; SetProperty unless the bindingFlag constructor
        ''' supplies another, and InvokeMethod changes how Clone copies the entry.
        ''' </summary>
        Private m_BindingFlag As BindingFlags = BindingFlags.SetProperty
        ''' <summary>
        ''' Flag used to read a linked property; the Value setter only writes while this is still
        ''' GetProperty.
        ''' </summary>
        Private m_LinkedBindingFlag As BindingFlags = BindingFlags.GetProperty

        Public ReadOnly Property BindingFlag() As System.Reflection.BindingFlags
            Get
                Return Me.m_BindingFlag
            End Get
        End Property

        Private ReadOnly Property LinkedArguments() As Object()
            Get
                Return Me.m_LinkedArguments
            End Get
        End Property

        Public ReadOnly Property Arguments() As Object()
            Get
                Return Me.m_Arguments
            End Get
        End Property

        Private ReadOnly Property LinkedName() As String
            Get
                Return Me.m_LinkedName
            End Get
        End Property

        Private ReadOnly Property PropertyLinked() As Boolean
            Get
                Return Me.m_PropertyLinked
            End Get
        End Property

        Private ReadOnly Property LinkedPropertyOwner() As Object
            Get
                Return Me.m_LinkedPropertyOwner
            End Get
        End Property

        Public Overridable Property Value() As Object
            Get
                If (Not Me.m_PropertyLinked) Then
                    Return Me.m_Value
                Else
                    ' Each read invokes the member again on the linked object, so the owner's
                    ' current value is returned and nothing is cached in m_Value;
                    ' LinkedPropertyOwner must not be Nothing here.
                    Return Me.LinkedPropertyOwner.GetType().InvokeMember(Me.LinkedName, Me.m_LinkedBindingFlag, Nothing, Me.LinkedPropertyOwner, Me.LinkedArguments)
                End If
            End Get
            Set(ByVal value As Object)
                ' Not overridable when linked to other object
                If (Me.m_LinkedBindingFlag <> BindingFlags.GetProperty) Then
                    ' Writes are dropped silently, with no exception, whenever the read flag is
                    ' not GetProperty; unlinked instances keep the GetProperty default and so
                    ' always store.
                    Exit Property
                End If

                If (Me.m_PropertyLinked) Then
                    ' The new value is appended after any linked arguments, so an indexed property
                    ' receives its index first: linked arguments {2} and value "x" become {2,
                    ' "x"}.
                    Dim args As Object() = Me.GetArguments(Me.m_LinkedArguments, value)
                    Me.LinkedPropertyOwner.GetType().InvokeMember(Me.LinkedName, Reflection.BindingFlags.SetProperty, Nothing, Me.LinkedPropertyOwner, args)
                Else
                    Me.m_Value = value
                End If

            End Set
        End Property

        ''' <summary>
        ''' Builds the argument array for a reflected set. With Nothing it returns just {value}. VB
        ''' array sizes give the upper bound, so New Object(args.Length) has args.Length + 1 slots:
        ''' for 2 arguments, slots 0 and 1 get the copies and slot 2 the value.
        ''' </summary>
        Private Function GetArguments(ByVal args As Object(), ByVal value As Object) As Object()
            If args Is Nothing Then
                Dim [single] As Object() = {value}

                Return [single]
            End If
            Dim result As Object() = New Object(args.Length) {}

            Dim i As Integer = 0
            While (i < args.Length)
                result(i) = args(i)

                i += 1
            End While
            result(result.Length - 1) = value

            Return result
        End Function

        Public ReadOnly Property Name() As String
            Get
                Return Me.m_Name
            End Get
        End Property

        Public Property ContinuesInCaseError() As Boolean

#Region "Constructors"
        ''' <summary>
        ''' Nothing plus BindingFlags.Default binds to the (name, arguments, bindingFlag) overload,
        ''' since an enum cannot convert to Object(); the result is unlinked, with BindingFlag
        ''' Default and no value.
        ''' </summary>
        Protected Sub New(ByVal name As String)
            Me.New(name, Nothing, BindingFlags.Default)
        End Sub

        Public Sub New(ByVal name As String, ByVal initialValue As Object, ByVal arguments As Object())
            Me.m_Name = name
            Me.m_Value = initialValue
            Me.m_Arguments = arguments
        End Sub

        ''' <summary>
        ''' Linked form: m_Value stays Nothing and the read flag keeps its GetProperty default, so
        ''' both reads and writes go to linkedPropertyOwner.
        ''' </summary>
        Public Sub New(ByVal name As String, ByVal arguments As Object(), ByVal linkedPropertyOwner As Object, ByVal linkedPropertyName As String, ByVal linkedPropertyArguments As Object())
            Me.m_Name = name
            Me.m_LinkedName = linkedPropertyName
            Me.m_PropertyLinked = True
            Me.m_LinkedPropertyOwner = linkedPropertyOwner
            Me.m_LinkedArguments = linkedPropertyArguments
            Me.m_Arguments = arguments
        End Sub

        Public Sub New(ByVal name As String, ByVal arguments As Object(), ByVal linkedPropertyOwner As Object, ByVal linkedPropertyName As String, ByVal linkedPropertyArguments As Object(), ByVal linkedPropertyBindingFlag As BindingFlags)
            Me.New(name, arguments, linkedPropertyOwner, linkedPropertyName, linkedPropertyArguments)

            Me.m_LinkedBindingFlag = linkedPropertyBindingFlag
        End Sub

        ''' <summary>
        ''' Leaves m_Value at Nothing; the stored flag can mark the entry as a method invocation,
        ''' which Clone keeps.
        ''' </summary>
        Public Sub New(ByVal name As String, ByVal arguments As Object(), ByVal bindingFlag As BindingFlags)
            Me.m_Name = name
            Me.m_Arguments = arguments
            Me.m_BindingFlag = bindingFlag
        End Sub

#End Region

        ''' <summary>
        ''' Chooses the constructor by state. Linked entries keep the same owner object reference,
        ''' and InvokeMethod entries keep their flag but no value. All others share the same value
        ''' reference and fall back to BindingFlag SetProperty. ContinuesInCaseError is not carried
        ''' into any clone.
        ''' </summary>
        Public Overridable Function Clone() As ObjectProperty

            If (Me.m_PropertyLinked) Then
                Return New ObjectProperty(Me.m_Name, Me.m_Arguments, Me.m_LinkedPropertyOwner, Me.m_LinkedName, Me.m_LinkedArguments, Me.m_LinkedBindingFlag)
            End If

            If (Me.m_BindingFlag = BindingFlags.InvokeMethod) Then
                Return New ObjectProperty(Me.m_Name, Me.m_Arguments, Me.m_BindingFlag)
            End If

            Return New ObjectProperty(Me.m_Name, Me.m_Value, Me.m_Arguments)
        End Function
    End Class

    ''' <summary>
    ''' Uses the default string comparer, so names are case-sensitive, and Add with a name already
    ''' present throws.
    ''' </summary>
    Public Class ObjectPropertyDictionary
        Inherits Dictionary(Of String, ObjectProperty)
    End Class
End Namespace
