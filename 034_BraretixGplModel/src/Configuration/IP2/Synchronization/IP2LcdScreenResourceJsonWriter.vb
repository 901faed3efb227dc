' Writes an IP2 LCD screen resource to JSON. It lets the base IP resource writer emit its virtual
' properties, then adds a string "key" node derived from the resource's Index. The class attribute
' binds this writer to the LCD screen attribute provider in its Default context.
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Json
Imports Newtonsoft.Json.Linq

Namespace Configuration.IP2.Synchronization

    ''' <summary>
    ''' The Default context hides screen content. Only the common properties and the key are
    ''' written.
    ''' </summary>
    <ObjectAttributeProvider(GetType(IP2LcdScreenResourceJsonAttributeProvider), IP2LcdScreenResourceJsonAttributeProvider.DefaultContext)>
    Public Class IP2LcdScreenResourceJsonWriter
        Inherits IPResourceJsonWriter

#Region "Properties"
        ''' <summary>
        ''' Shadows the base property with a typed view of the same stored object. DirectCast throws
        ''' InvalidCastException if the base holds an object that is not an IP2LcdScreenResource.
        ''' </summary>
        Public Overloads Property ObjectToWrite As IP2LcdScreenResource
            Get
                Return DirectCast(MyBase.ObjectToWrite, IP2LcdScreenResource)
            End Get
            Set(value As IP2LcdScreenResource)
                MyBase.ObjectToWrite = value
            End Set
        End Property
#End Region

#Region "Methods"
        Public Overrides Function CanWrite(objectType As Type) As Boolean
            Return GetType(IP2LcdScreenResource).IsAssignableFrom(objectType)
        End Function

        Protected Overrides Sub WriteVirtualPropertiesToJObject(rootNode As JContainer)
            ' The base virtual properties are written first, then the key goes into the same root
            ' node.
            MyBase.WriteVirtualPropertiesToJObject(rootNode)

            WriteKeyToJObject(rootNode)
        End Sub

        Private Sub WriteKeyToJObject(node As JContainer)
            ' The key is one-based and written as a string: Index 0 gives "1".
            JsonTools.WriteElementValueFromPath(node, "key", (ObjectToWrite.Index + 1).ToString())
        End Sub

#End Region

    End Class

End Namespace
