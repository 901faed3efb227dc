' Converts an IP2BacnetFloatingOutputResource to and from JSON. The attribute provider hides the
' two output indices and gives the other resource properties hyphenated JSON names. The reader and
' the writer both point to that provider through ObjectAttributeProvider, so they share the same
' names. Each one calls its base class for the virtual properties first. The reader then restores
' the outputs from "close-output" and "open-output". The writer adds "key", the two outputs and
' "module".
Imports Braretix.Shared.Json
Imports Braretix.Shared.Properties

Namespace Configuration.IP2.Synchronization

    ''' <summary>
    ''' CloseOutput and OpenOutput hold local resource indices. They are hidden here because the
    ''' reader and writer convert them to and from hardware ids under their own keys.
    ''' </summary>
    Public Class IP2FloatingOutputResourceJsonAttributeProvider
        Inherits IPResourceJsonAttributeProvider

#Region "Overrides"
        ''' <summary>
        ''' Accepts this resource type and any subclass of it, which matches CanRead and CanWrite
        ''' below, so all three classes handle the same set of types.
        ''' </summary>
        Public Overrides Function CanProvide(objectType As Type) As Boolean
            Return GetType(IP2BacnetFloatingOutputResource).IsAssignableFrom(objectType)
        End Function

        Public Overrides Sub GetPropertiesAttributes(container As IObjectPropertyContainer, propertyAttributes As DynamicAttributesDictionary(Of ObjectProperty))
            ' The base attributes are applied first, and this type's own property attributes are
            ' added on top of them.
            MyBase.GetPropertiesAttributes(container, propertyAttributes)

            ' If the container is any other type, the cast yields Nothing and it keeps only the
            ' base attributes.
            Dim propertyContainer As IP2BacnetFloatingOutputResource = TryCast(container, IP2BacnetFloatingOutputResource)
            If propertyContainer IsNot Nothing Then
                propertyAttributes.AddAttribute(propertyContainer.CloseOutput, New JsonVisibleAttribute(False))
                propertyAttributes.AddAttribute(propertyContainer.OpenOutput, New JsonVisibleAttribute(False))
                ' These properties stay visible but are written under new JSON names, for example
                ' MinPulseOn as "min-pulse-on".
                propertyAttributes.AddAttribute(propertyContainer.ObjectName, New JsonPropertyNameAttribute("name"))
                propertyAttributes.AddAttribute(propertyContainer.MinPulseOn, New JsonPropertyNameAttribute("min-pulse-on"))
                propertyAttributes.AddAttribute(propertyContainer.MinPulseOff, New JsonPropertyNameAttribute("min-pulse-off"))
                propertyAttributes.AddAttribute(propertyContainer.ResyncDeadBand, New JsonPropertyNameAttribute("resync-deadband"))
                propertyAttributes.AddAttribute(propertyContainer.DriveTime, New JsonPropertyNameAttribute("drive-time"))
                propertyAttributes.AddAttribute(propertyContainer.InitSyncMode, New JsonPropertyNameAttribute("init-sync-mode"))
            End If
        End Sub
#End Region

    End Class

    ''' <summary>
    ''' Binds the reader to the same attribute provider as the writer, so JSON names and hidden
    ''' outputs match in both directions.
    ''' </summary>
    <ObjectAttributeProvider(GetType(IP2FloatingOutputResourceJsonAttributeProvider))>
    Public Class IP2FloatingOutputResourceJsonReader
        Inherits IPResourceJsonReader

#Region "Specifics"

        ''' <summary>
        ''' Shadows the base property with a typed view. DirectCast throws InvalidCastException if
        ''' the base holds an object of another type.
        ''' </summary>
        Public Overloads Property ObjectToRead As IP2BacnetFloatingOutputResource
            Get
                Return DirectCast(MyBase.ObjectToRead, IP2BacnetFloatingOutputResource)
            End Get
            Set(value As IP2BacnetFloatingOutputResource)
                MyBase.ObjectToRead = value
            End Set
        End Property

        Public Overrides Function CanRead(objectType As System.Type) As Boolean
            Return GetType(IP2BacnetFloatingOutputResource).IsAssignableFrom(objectType)
        End Function

        Protected Overrides Sub ReadVirtualPropertiesFromJObject(rootNode As Newtonsoft.Json.Linq.JContainer)
            ' The base virtual properties are read before the outputs are mapped.
            MyBase.ReadVirtualPropertiesFromJObject(rootNode)
            ReadOutputsResourceNumberFromJContainer(rootNode)
        End Sub

        ''' <summary>
        ''' Each output is read as a string hardware id and converted with CInt. A missing key
        ''' leaves the output unchanged, and non-numeric text throws.
        ''' </summary>
        Private Sub ReadOutputsResourceNumberFromJContainer(node As Newtonsoft.Json.Linq.JContainer)
            Dim propertyName As String
            Dim digitalOuputHardwareId As String

            propertyName = "close-output"
            ' Reset before each lookup so this read starts from Nothing rather than a value left
            ' by an earlier read.
            digitalOuputHardwareId = Nothing
            If Json.JsonTools.ReadIfAvailable(node, propertyName, digitalOuputHardwareId) Then
                ' Maps the hardware id back to a resource index, the reverse of
                ' GetHardwareOutputResourceHardwareId in the writer.
                ObjectToRead.CloseOutput.FastSetValue(ObjectToRead.GetHardwareOutputResourceIndex(CInt(digitalOuputHardwareId)))
            End If

            propertyName = "open-output"
            ' Cleared again so a failed "open-output" lookup cannot reuse the "close-output" id.
            digitalOuputHardwareId = Nothing
            If Json.JsonTools.ReadIfAvailable(node, propertyName, digitalOuputHardwareId) Then
                ' The two keys are handled independently, so JSON that holds only one of them
                ' changes only that output.
                ObjectToRead.OpenOutput.FastSetValue(ObjectToRead.GetHardwareOutputResourceIndex(CInt(digitalOuputHardwareId)))
            End If
        End Sub

#End Region

    End Class

    <ObjectAttributeProvider(GetType(IP2FloatingOutputResourceJsonAttributeProvider))>
    Public Class IP2FloatingOutputResourceJsonWriter
        Inherits IPResourceJsonWriter

#Region "Specifics"

        ''' <summary>
        ''' Typed view over the base ObjectToWrite, cast with DirectCast like the reader's property.
        ''' </summary>
        Public Overloads Property ObjectToWrite As IP2BacnetFloatingOutputResource
            Get
                Return DirectCast(MyBase.ObjectToWrite, IP2BacnetFloatingOutputResource)
            End Get
            Set(value As IP2BacnetFloatingOutputResource)
                MyBase.ObjectToWrite = value
            End Set
        End Property

        Public Overrides Function CanWrite(objectType As System.Type) As Boolean
            Return GetType(IP2BacnetFloatingOutputResource).IsAssignableFrom(objectType)
        End Function

        ''' <summary>
        ''' Base properties go first, then the key, the two outputs and the module.
        ''' </summary>
        Protected Overrides Sub WriteVirtualPropertiesToJObject(rootNode As Newtonsoft.Json.Linq.JContainer)
            MyBase.WriteVirtualPropertiesToJObject(rootNode)
            WriteKeyToJObject(rootNode)
            WriteOutputsResourceNumberToJObject(rootNode)
            WriteModuleNumberToJObject(rootNode)
        End Sub

        Private Sub WriteKeyToJObject(rootNode As Newtonsoft.Json.Linq.JContainer)
            ' The floating id is passed as returned, while the outputs and the module are
            ' converted to strings.
            Json.JsonTools.WriteElementValueFromPath(rootNode, "key", ObjectToWrite.GetFloatingId())
        End Sub

        Private Sub WriteOutputsResourceNumberToJObject(rootNode As Newtonsoft.Json.Linq.JContainer)
            ' Each output index is written as its hardware id in string form, which the reader
            ' parses back with CInt.
            Json.JsonTools.WriteElementValueFromPath(rootNode, "close-output", ObjectToWrite.GetHardwareOutputResourceHardwareId(ObjectToWrite.CloseOutput.Value).ToString())
            ' Round trip example: if the hardware id for OpenOutput is 5, "5" is written, and the
            ' reader turns it back into 5 with CInt before mapping it to an index.
            Json.JsonTools.WriteElementValueFromPath(rootNode, "open-output", ObjectToWrite.GetHardwareOutputResourceHardwareId(ObjectToWrite.OpenOutput.Value).ToString())
        End Sub

        Private Sub WriteModuleNumberToJObject(rootNode As Newtonsoft.Json.Linq.JContainer)
            ' The module number is written as a string, like the outputs.
            Json.JsonTools.WriteElementValueFromPath(rootNode, "module", ObjectToWrite.GetParentModuleNumber().ToString())
        End Sub

#End Region

    End Class

End Namespace
