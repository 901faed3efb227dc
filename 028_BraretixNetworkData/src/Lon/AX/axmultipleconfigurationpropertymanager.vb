' Batches AX configuration-property reads and writes into one communication-layer call. That layer
' is taken from the first element's object server. Both methods sort the elements by offset, copy
' them into a typed list and return early when there are none. The typed loop throws
' InvalidCastException if any element is not an AXConfigurationPropertyElement.
Namespace Lon.AX
    Public Class AXMultipleConfigurationPropertyManager
        Inherits MultipleConfigurationPropertyManager

        Public Overrides Sub Write()
            SortByOffset()

            If Me.ConfigurationPropertyElements.Count = 0 Then
                Return
            End If

            Dim configProperties As New List(Of AXConfigurationPropertyElement)


            For Each configProp As AXConfigurationPropertyElement In Me.ConfigurationPropertyElements
                configProperties.Add(configProp)
            Next

            ' Elements are assumed to share one object server, because only the first element's
            ' server is used for the whole batch.
            CType(configProperties(0).ObjectServer, AXObjectServer).CommunicationLayer.WriteConfigurationPropertyElementsValue(configProperties)

        End Sub

        Public Overrides Sub Read(forceReadFromDevice As Boolean)
            If Me.ConfigurationPropertyElements.Count = 0 Then
                Return
            End If

            SortByOffset()

            Dim configProperties As New List(Of AXConfigurationPropertyElement)

            For Each configProp As AXConfigurationPropertyElement In Me.ConfigurationPropertyElements
                configProperties.Add(configProp)
            Next

            ' The call returns raw bytes keyed by element. forceReadFromDevice is passed through
            ' unchanged.
            Dim configPropsAndValues As Dictionary(Of AXConfigurationPropertyElement, Byte()) = CType(configProperties(0).ObjectServer, AXObjectServer).CommunicationLayer.ReadConfigurationPropertyElementsValue(configProperties, forceReadFromDevice)

            For Each entry As KeyValuePair(Of AXConfigurationPropertyElement, Byte()) In configPropsAndValues
                ' Each returned value is applied to its element's root field node. Elements
                ' missing from the dictionary keep their current values.
                entry.Key.RootFieldNode.InternalSetRawValue(entry.Value, True, False)
            Next

        End Sub


    End Class
End Namespace
