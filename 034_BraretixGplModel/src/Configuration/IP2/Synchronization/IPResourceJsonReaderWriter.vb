' Converts IP resources to and from JSON with a reader and a writer that share one attribute
' provider. Generic property handling skips ObjectDescription, so the description moves only
' through the "description" key. The reader and writer handle that key in their virtual-property
' steps, each time after the base class's virtual properties. Both accept any type assignable to
' IPResource, and the reader resolves types from the base resolver plus this assembly.
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Shared
Imports Braretix.Shared.Json
Imports Braretix.Shared.ObjectRead
Imports Braretix.Shared.ObjectWrite
Imports Braretix.Shared.Properties
Imports Newtonsoft.Json.Linq
Imports System.ComponentModel
Imports System.Reflection

Namespace Configuration.IP2.Synchronization
    ''' <summary>
    ''' Hides ObjectDescription from generic JSON handling. The description is handled on its own as
    ''' the "description" virtual property.
    ''' </summary>
    Public Class IPResourceJsonAttributeProvider
        Inherits AdvancedConfigurableResourceJsonAttributeProvider

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Base attributes are collected first. Only a container that is an IPResource with a
        ''' non-Nothing ObjectDescription gets the extra invisibility attribute; any other container
        ''' keeps just the base attributes.
        ''' </summary>
        Public Overrides Sub GetPropertiesAttributes(container As IObjectPropertyContainer, propertyAttributes As DynamicAttributesDictionary(Of ObjectProperty))
            MyBase.GetPropertiesAttributes(container, propertyAttributes)

            Dim res As IPResource = TryCast(container, IPResource)

            If res IsNot Nothing AndAlso res.ObjectDescription IsNot Nothing Then
                propertyAttributes.AddAttribute(res.ObjectDescription, New JsonVisibleAttribute(False))
            End If
        End Sub
    End Class

    <ObjectAttributeProvider(GetType(IPResourceJsonAttributeProvider))>
    Public Class IPResourceJsonReader
        Inherits AdvancedConfigurableResourceJsonReader

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Typed view over the base property: the getter casts with CType, so a stored object that
        ''' is not an IPResource throws InvalidCastException, while Nothing comes back as Nothing.
        ''' </summary>
        Public Shadows Property ObjectToRead As IPResource
            Get
                Return CType(MyBase.ObjectToRead, IPResource)
            End Get
            Set(value As IPResource)
                MyBase.ObjectToRead = value
            End Set
        End Property

        Public Overrides ReadOnly Property DefaultJsonReaderTypeResolver As JsonReaderTypeResolver
            Get
                ' The base resolver is extended with the types found in this assembly. This is
                ' done again on every get.
                Dim def As JsonReaderTypeResolver = MyBase.DefaultJsonReaderTypeResolver
                def.ReadFromAssembly(Assembly.GetExecutingAssembly())
                Return def
            End Get
        End Property

        Public Overrides Function CanRead(objectType As Type) As Boolean
            ' Derived types pass as well, since IsAssignableFrom is true for IPResource itself and
            ' for every subclass of it.
            Return GetType(IPResource).IsAssignableFrom(objectType)
        End Function

#Region "Virtual properties reading"
        ''' <summary>
        ''' Base virtual properties are read before the description, so an override of
        ''' ReadDescriptionFromJObject changes only the last step.
        ''' </summary>
        Protected Overrides Sub ReadVirtualPropertiesFromJObject(rootNode As JContainer)
            MyBase.ReadVirtualPropertiesFromJObject(rootNode)
            Me.ReadDescriptionFromJObject(rootNode)
        End Sub

        Protected Overridable Sub ReadDescriptionFromJObject(rootNode As JContainer)
            ' When the key is missing, the token is Nothing and the description keeps its current
            ' value.
            Dim prop As JProperty = CType(rootNode.SelectToken("description")?.Parent, JProperty)

            If prop IsNot Nothing Then
                ' A JSON null converts to Nothing.
                Me.ObjectToRead.Description = CStr(prop.Value)
            End If
        End Sub
#End Region
    End Class

    <ObjectAttributeProvider(GetType(IPResourceJsonAttributeProvider))>
    Public Class IPResourceJsonWriter
        Inherits AdvancedConfigurableResourceJsonWriter

        Public Sub New()
        End Sub

        Public Shadows Property ObjectToWrite As IPResource
            Get
                Return CType(MyBase.ObjectToWrite, IPResource)
            End Get
            Set(value As IPResource)
                MyBase.ObjectToWrite = value
            End Set
        End Property

        Public Overrides Function CanWrite(objectType As Type) As Boolean
            ' Same rule as the reader's CanRead, so one type set is both readable and writable.
            Return GetType(IPResource).IsAssignableFrom(objectType)
        End Function

#Region "Virtual properties writing"
        ''' <summary>
        ''' Same order as the reader: base virtual properties first, then the description.
        ''' </summary>
        Protected Overrides Sub WriteVirtualPropertiesToJObject(rootNode As JContainer)
            MyBase.WriteVirtualPropertiesToJObject(rootNode)
            Me.WriteDescriptionToJObject(rootNode)
        End Sub

        ''' <summary>
        ''' Round trip: a Nothing description is written as "" and, when read back, becomes ""
        ''' rather than Nothing.
        ''' </summary>
        Protected Overridable Sub WriteDescriptionToJObject(node As JContainer)
            ' A Nothing description is written as an empty string, so the "description" key is
            ' always present.
            JsonTools.WriteElementValueFromPath(node, "description", If(Me.ObjectToWrite.Description, String.Empty))
        End Sub
#End Region
    End Class
End Namespace
