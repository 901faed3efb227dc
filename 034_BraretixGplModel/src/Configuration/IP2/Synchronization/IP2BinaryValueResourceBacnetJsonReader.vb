' Reads a BACnet binary value resource from JSON, extending the object value resource reader. The
' default value is turned from "Active"/"Inactive" text into a boolean and saved. Every other
' property goes to the base reader. The format is rebuilt from the true and false texts when
' ShouldReadFormat allows it.
Imports Braretix.Shared.ObjectRead
Imports Braretix.Shared.Properties
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Newtonsoft.Json.Linq

Namespace Configuration.IP2.Synchronization

    <ObjectAttributeProvider(GetType(IP2BinaryValueResourceJsonAttributeProvider))>
    Public Class IP2BinaryValueResourceBacnetJsonReader
        Inherits IP2ObjectValueResourceBacnetJsonReader

#Region " Properties "

        Public Shadows Property ObjectToRead As IP2BacnetBinaryValueResource
            Set(value As IP2BacnetBinaryValueResource)
                MyBase.ObjectToRead = value
            End Set
            Get
                Return CType(MyBase.ObjectToRead, IP2BacnetBinaryValueResource)
            End Get
        End Property

        Public Overrides Function CanRead(objectType As Type) As Boolean
            Return GetType(IP2BacnetBinaryValueResource).IsAssignableFrom(objectType)
        End Function

#End Region

#Region "Overriders"

        Protected Overrides Sub ReadPropertyFromJObject(prop As ObjectProperty, node As JContainer)
            If prop Is ObjectToRead.DefaultValue Then
                ' The value token's Parent is its JProperty, and the null-conditional makes a
                ' missing key yield Nothing, which leaves the default value untouched.
                Dim defaultValueProperty As JProperty = CType(node.SelectToken(AttributeResolver.GetJsonPropertyName(prop))?.Parent, JProperty)
                If defaultValueProperty IsNot Nothing Then
                    ' The comparison ignores case, so "ACTIVE" gives True, while "Inactive", an
                    ' empty string or any other text gives False.
                    ObjectToRead.DefaultValue.Value = String.Equals(CStr(defaultValueProperty.Value), "Active", StringComparison.OrdinalIgnoreCase)
                    ObjectToRead.DefaultValue.Save()
                End If
            Else
                MyBase.ReadPropertyFromJObject(prop, node)
            End If
        End Sub

#End Region

#Region "Overrides HELPERS"

        Protected Overrides Sub ReadFormatFromJContainer(rootNode As JContainer)
            ReadFormatFromTrueAndFalseTexts(ReadTrueAndFalseTexts(rootNode))
        End Sub

        ''' <summary>
        ''' Any other format type is kept as it is rather than replaced from the JSON texts.
        ''' </summary>
        Protected Overrides Function ShouldReadFormat() As Boolean
            Return ObjectToRead.ResourceFormat Is Nothing OrElse TypeOf ObjectToRead.ResourceFormat Is BooleanFormat OrElse TypeOf ObjectToRead.ResourceFormat Is EnumFormat
        End Function

#End Region

    End Class

End Namespace
