' Reads the IP2 binding model from JSON: control element and property bindings, their
' synchronizations, synchronization triggers and synchronization options. Each reader derives from
' ComponentJsonReader, narrows the object being read with a shadowed ObjectToRead, and accepts a
' type and its subclasses through CanRead. The provider named in each class's
' ObjectAttributeProvider supplies the JSON names. BindingJsonReader reads InitDirection and both
' synchronization properties itself; for a synchronization it creates the concrete object before
' the base reader fills it. The OnChange trigger reader is also gated by CanReadJObject, which
' JsonCanRead names and which inspects the raw JSON object.
Imports System.Net
Imports System.Runtime.Serialization
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Configuration.IP2.Synchronization
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Platforms.IP
Imports Braretix.Gpl.Model.Platforms.IP2
Imports Braretix.Gpl.Model.Platforms.IP2.DeviceTemplates
Imports Braretix.Shared
Imports Braretix.Shared.Json
Imports Braretix.Shared.ObjectWrite.Json
Imports Braretix.Shared.ObjectRead.Json
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Serialization
Imports Braretix.Shared.Serialization.Json
Imports Braretix.Shared.Tools
Imports Newtonsoft.Json.Linq
Imports Braretix.Gpl.Model.Configuration.IP2.Resource.Extensions

Namespace Configuration.IP2
    ''' <summary>
    ''' Both binding readers further down inherit from this class, so they also get its handling of
    ''' InitDirection and the two synchronization properties.
    ''' </summary>
    <ObjectAttributeProvider(GetType(BindingJsonAttributeProvider))>
    Public Class BindingJsonReader
        Inherits ComponentJsonReader

        ''' <summary>
        ''' This gives a typed view of the base object. The cast throws if the object being read is
        ''' not a Binding.
        ''' </summary>
        Public Shadows Property ObjectToRead As Binding
            Get
                Return DirectCast(MyBase.ObjectToRead, Binding)
            End Get
            Set(value As Binding)
                ' The setter accepts the value as given, so a wrong object type only shows up
                ' later, when the getter casts it.
                MyBase.ObjectToRead = value
            End Set
        End Property

        Public Overrides ReadOnly Property DefaultJsonReaderTypeResolver As JsonReaderTypeResolver
            Get
                ' Each read of this property calls the base getter and then adds this assembly's
                ' readers to the resolver it returns.
                Dim resolver = MyBase.DefaultJsonReaderTypeResolver
                ' Readers defined in the executing assembly are added to the base resolver so the
                ' binding-related readers there can be resolved.
                resolver.ReadFromAssembly(Reflection.Assembly.GetExecutingAssembly())

                Return resolver
            End Get
        End Property

        Public Overrides Function CanRead(objectType As Type) As Boolean
            ' Binding and any derived type pass this check, so it overlaps with the
            ' ControlElementBinding and PropertyBinding readers.
            Return GetType(Binding).IsAssignableFrom(objectType)
        End Function

        Protected Overrides Sub ReadPropertyFromJObject(prop As ObjectProperty, node As JContainer)
            ' Properties are matched by object identity against ObjectToRead's own property
            ' instances.
            Select Case True
                ' Select Case True runs the first Case whose expression is True. Because Is
                ' compares references, another ObjectProperty that only shares a name falls
                ' through to the base reader.
                Case prop Is ObjectToRead.InitDirection
                    ReadBindingInitDirectionFromJObject(prop, node)
                ' Both directions share one routine, which chooses the concrete synchronization
                ' type from the binding rather than from the property.
                Case prop Is ObjectToRead.SyncBToA, prop Is ObjectToRead.SyncAToB
                    ReadBindingSynchronizationFromJObject(prop, node)
                Case Else
                    MyBase.ReadPropertyFromJObject(prop, node)
            End Select
        End Sub

        Private Sub ReadBindingInitDirectionFromJObject(prop As ObjectProperty, node As JContainer)
            ' The JSON key comes from the attribute provider, not from the property's own name.
            Dim name = AttributeResolver.GetJsonPropertyName(prop)
            Dim value As String = Nothing
            ' A missing key leaves the property unchanged. A value that matches no enum
            ' description, compared case-insensitively, also leaves it unchanged.
            If Not JsonTools.ReadIfAvailable(node, name, value) Then
                Return
            End If

            ' Each member pairs an enum value with its description. If a JSON value differs from a
            ' description only in letter case, it selects that member. If two members share a
            ' description, the first one enumerated wins.
            For Each member In EnumTools.GetEnumMembersUsingDescription(prop.ValueType)
                If String.Equals(member.Value, value, StringComparison.InvariantCultureIgnoreCase) Then
                    ' The enum value is stored, not the matched string.
                    prop.FastSetValue(member.Key)
                    Return
                End If
            Next
        End Sub

        Private Sub ReadBindingSynchronizationFromJObject(prop As ObjectProperty, node As JContainer)
            Dim name = AttributeResolver.GetJsonPropertyName(prop)
            Dim token = JsonTools.SelectToken(node, name)

            ' A missing key, a JSON null and an empty object {} all clear the synchronization to
            ' Nothing. Only a non-empty object creates one.
            If token Is Nothing OrElse token.Type = JTokenType.Null OrElse (token.Type = JTokenType.Object AndAlso Not token.HasValues) Then
                prop.FastSetValue(Nothing)
                Return
            End If

            ' The base reader fills an existing instance, so the concrete synchronization type
            ' must be created here first, chosen by the binding's own type. Any other binding type
            ' throws.
            Select Case True
                Case TypeOf ObjectToRead Is ControlElementBinding
                    ' A new instance replaces any synchronization already present, so no earlier
                    ' values carry over into the base read.
                    prop.FastSetValue(New ControlElementSynchronization())
                Case TypeOf ObjectToRead Is PropertyBinding
                    prop.FastSetValue(New PropertySynchronization())
                Case Else
                    ' The exception carries the node and key name, which tell where in the JSON
                    ' the read failed.
                    Throw New JSonReadException(node, name, $"Unsupported binding type {ObjectToRead.[GetType]().Name}")
            End Select

            ' This call has to come after the Select Case, because the base reader fills the
            ' instance that was just set.
            MyBase.ReadPropertyFromJObject(prop, node)
        End Sub
    End Class

    ''' <summary>
    ''' Base of ControlElementSynchronizationJsonReader. It adds only the typed view and the type
    ''' check, and the base reader handles every property.
    ''' </summary>
    <ObjectAttributeProvider(GetType(BindingSynchronizationJsonAttributeProvider))>
    Public Class BindingSynchronizationJsonReader
        Inherits ComponentJsonReader

        Public Shadows Property ObjectToRead As BindingSynchronization
            Get
                Return DirectCast(MyBase.ObjectToRead, BindingSynchronization)
            End Get
            Set(value As BindingSynchronization)
                MyBase.ObjectToRead = value
            End Set
        End Property

        Public Overrides Function CanRead(objectType As Type) As Boolean
            Return GetType(BindingSynchronization).IsAssignableFrom(objectType)
        End Function
    End Class

    ''' <summary>
    ''' JsonCanRead names the shared method that decides, from the raw JSON object, whether this
    ''' reader applies.
    ''' </summary>
    <ObjectAttributeProvider(GetType(BindingSynchronizationOnChangeTriggerJsonAttributeProvider))>
    <JsonCanRead("CanReadJObject")>
    Public Class BindingSynchronizationOnChangeTriggerJsonReader
        Inherits BindingSynchronizationTriggerJsonReader

        Public Shadows Property ObjectToRead As BindingSynchronizationOnChangeTrigger
            Get
                Return DirectCast(MyBase.ObjectToRead, BindingSynchronizationOnChangeTrigger)
            End Get
            Set(value As BindingSynchronizationOnChangeTrigger)
                MyBase.ObjectToRead = value
            End Set
        End Property

        Public Overrides Function CanRead(objectType As Type) As Boolean
            Return GetType(BindingSynchronizationOnChangeTrigger).IsAssignableFrom(objectType)
        End Function

        ''' <summary>
        ''' The trigger reader is chosen only when "type" is exactly "OnChange", compared
        ''' case-sensitively. A missing "type" reads as empty and does not match.
        ''' </summary>
        Public Shared Function CanReadJObject(jObject As JObject) As Boolean
            ' For example, {"type": "onChange"} does not select this reader, because the
            ' comparison is ordinal.
            Return String.Equals(JsonTools.Read(Of String)(jObject, "type", String.Empty), "OnChange")
        End Function
    End Class

    ''' <summary>
    ''' The general trigger reader has no check on the JSON content, unlike its OnChange subclass.
    ''' </summary>
    <ObjectAttributeProvider(GetType(BindingSynchronizationTriggerJsonAttributeProvider))>
    Public Class BindingSynchronizationTriggerJsonReader
        Inherits ComponentJsonReader

        Public Shadows Property ObjectToRead As BindingSynchronizationTrigger
            Get
                Return DirectCast(MyBase.ObjectToRead, BindingSynchronizationTrigger)
            End Get
            Set(value As BindingSynchronizationTrigger)
                MyBase.ObjectToRead = value
            End Set
        End Property

        Public Overrides Function CanRead(objectType As Type) As Boolean
            Return GetType(BindingSynchronizationTrigger).IsAssignableFrom(objectType)
        End Function
    End Class

    ''' <summary>
    ''' Inherits the InitDirection and synchronization handling from BindingJsonReader. In
    ''' ReadBindingSynchronizationFromJObject, a ControlElementBinding gets a
    ''' ControlElementSynchronization.
    ''' </summary>
    <ObjectAttributeProvider(GetType(ControlElementBindingJsonAttributeProvider))>
    Public Class ControlElementBindingJsonReader
        Inherits BindingJsonReader

        Public Shadows Property ObjectToRead As ControlElementBinding
            Get
                Return DirectCast(MyBase.ObjectToRead, ControlElementBinding)
            End Get
            Set(value As ControlElementBinding)
                MyBase.ObjectToRead = value
            End Set
        End Property

        Public Overrides Function CanRead(objectType As Type) As Boolean
            Return GetType(ControlElementBinding).IsAssignableFrom(objectType)
        End Function
    End Class

    ''' <summary>
    ''' Reads the synchronization that BindingJsonReader creates for a ControlElementBinding. The
    ''' property names come from its attribute provider.
    ''' </summary>
    <ObjectAttributeProvider(GetType(ControlElementSynchronizationJsonAttributeProvider))>
    Public Class ControlElementSynchronizationJsonReader
        Inherits BindingSynchronizationJsonReader

        Public Shadows Property ObjectToRead As ControlElementSynchronization
            Get
                Return DirectCast(MyBase.ObjectToRead, ControlElementSynchronization)
            End Get
            Set(value As ControlElementSynchronization)
                MyBase.ObjectToRead = value
            End Set
        End Property

        Public Overrides Function CanRead(objectType As Type) As Boolean
            Return GetType(ControlElementSynchronization).IsAssignableFrom(objectType)
        End Function
    End Class

    ''' <summary>
    ''' Reads synchronization options with only the base property handling.
    ''' </summary>
    <ObjectAttributeProvider(GetType(ControlElementSynchronizationOptionsJsonAttributeProvider))>
    Public Class ControlElementSynchronizationOptionsJsonReader
        Inherits ComponentJsonReader

        Public Shadows Property ObjectToRead As ControlElementSynchronizationOptions
            Get
                Return DirectCast(MyBase.ObjectToRead, ControlElementSynchronizationOptions)
            End Get
            Set(value As ControlElementSynchronizationOptions)
                MyBase.ObjectToRead = value
            End Set
        End Property

        Public Overrides Function CanRead(objectType As Type) As Boolean
            Return GetType(ControlElementSynchronizationOptions).IsAssignableFrom(objectType)
        End Function
    End Class

    ''' <summary>
    ''' In BindingJsonReader's synchronization read, a PropertyBinding gets a
    ''' PropertySynchronization.
    ''' </summary>
    <ObjectAttributeProvider(GetType(PropertyBindingJsonAttributeProvider))>
    Public Class PropertyBindingJsonReader
        Inherits BindingJsonReader

        Public Shadows Property ObjectToRead As PropertyBinding
            Get
                Return DirectCast(MyBase.ObjectToRead, PropertyBinding)
            End Get
            Set(value As PropertyBinding)
                MyBase.ObjectToRead = value
            End Set
        End Property

        Public Overrides Function CanRead(objectType As Type) As Boolean
            Return GetType(PropertyBinding).IsAssignableFrom(objectType)
        End Function
    End Class
End Namespace
