' Reads an M-Bus point from JSON. Vif is read first from the "vib" string, outside the base
' property pass. m_VifWasRead then stops the base pass from reading Vif a second time.
' ShouldReadProperty also skips Vife unless the point says a VIFE is available, and skips the
' multiplier when a standard VIF is selected. Function field text is mapped onto
' MBusPointFunctionField, and the remaining properties use the base component reader.
Imports Braretix.Gpl.Model.Configuration.IP.MBus
Imports Braretix.Gpl.Model.Configuration.IP2.MBus
Imports Braretix.Gpl.Model.Configuration.IP.JSon.Synchronization
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Json

Namespace Model.Configuration.IP2.Synchronization.MBus
    <ObjectAttributeProvider(GetType(IP2MBusPointJsonAttributeProvider))>
    Public Class IP2MBusPointJsonReader
        Inherits ComponentJsonReader


        ''' <summary>
        ''' Set by ReadVifFromJObject once it has run on a node, whether or not "vib" was present.
        ''' From then on ShouldReadProperty rejects Vif.
        ''' </summary>
        Private m_VifWasRead As Boolean = False

        Public Overloads Property ObjectToRead As IP2MBusPoint
            Get
                Return MyBase.ObjectToRead
            End Get
            Set(value As IP2MBusPoint)
                MyBase.ObjectToRead = value
            End Set
        End Property

        Public Overrides Function CanRead(objectType As Type) As Boolean
            Return GetType(IP2MBusPoint).IsAssignableFrom(objectType)
        End Function

        ''' <summary>
        ''' The base veto, including hidden properties, is checked before the point-specific rules.
        ''' </summary>
        Protected Overrides Function ShouldReadProperty([property] As ObjectProperty) As Boolean
            If Not MyBase.ShouldReadProperty([property]) Then
                Return False
            End If

            Select Case True
                Case [property] Is ObjectToRead.Vif
                    ' Without this check, the base pass would read Vif again after the early read
                    ' in ReadPropertiesFromJObject.
                    Return Not m_VifWasRead
                Case [property] Is ObjectToRead.Vife
                    ' Vife and the multiplier are judged against the point's current state. During
                    ' the base pass that state already holds the Vif taken from this node.
                    Return ObjectToRead.IsVifeAvailable
                Case [property] Is ObjectToRead.Multiplier
                    Return Not ObjectToRead.IsStandardVifSelected
                Case Else
                    Return True
            End Select
        End Function

        Protected Overrides Sub ReadPropertiesFromJObject(node As Newtonsoft.Json.Linq.JContainer)
            'VIFs must be read first so that function field property can get it's value
            TryReadPropertyFromJObject(ObjectToRead.Vif, node)

            MyBase.ReadPropertiesFromJObject(node)
        End Sub

        Protected Overrides Sub ReadPropertyFromJObject([property] As ObjectProperty, node As Newtonsoft.Json.Linq.JContainer)
            Select Case True
                Case [property] Is ObjectToRead.FunctionField
                    ReadFunctionFieldFromJObject(node)
                Case [property] Is ObjectToRead.Vif
                    ReadVifFromJObject(node)
                Case [property] Is ObjectToRead.Vife
                    ReadVifeFromJObject(node)
                Case Else
                    MyBase.ReadPropertyFromJObject([property], node)
            End Select
        End Sub

        ''' <summary>
        ''' A missing key leaves the function field unchanged. The four accepted names differ from
        ''' the enum member names, and any other text throws with the property name.
        ''' </summary>
        Private Sub ReadFunctionFieldFromJObject(node As Newtonsoft.Json.Linq.JContainer)
            Dim propertyName = AttributeResolver.GetJsonPropertyName(ObjectToRead.FunctionField)
            Dim stringValue As String = Nothing
            If JsonTools.ReadIfAvailable(node, propertyName, stringValue) Then

                Select Case stringValue

                    Case "InstantaneousValue"
                        ObjectToRead.FunctionField.FastSetValue(MBusPointFunctionField.InstantValue)

                    Case "MaximumValue"
                        ObjectToRead.FunctionField.FastSetValue(MBusPointFunctionField.Maximum)

                    Case "MinimumValue"
                        ObjectToRead.FunctionField.FastSetValue(MBusPointFunctionField.Minimum)

                    Case "ErrorValue"
                        ObjectToRead.FunctionField.FastSetValue(MBusPointFunctionField.Error)

                    Case Else
                        Throw New JSonReadException(node, propertyName, $"{stringValue} is not a valid {GetType(Configuration.IP.MBus.MBusPointFunctionField).Name} enum member")

                End Select
            End If

        End Sub

        ''' <summary>
        ''' Only the first two characters of "vib" are parsed, as one hex byte. For example, "13 fd
        ''' 3a" gives "13", which is stored as 0x13. A one-character value such as "5" parses as
        ''' 0x05.
        ''' </summary>
        Private Sub ReadVifFromJObject(node As Newtonsoft.Json.Linq.JContainer)
            Dim propertyName = AttributeResolver.GetJsonPropertyName(ObjectToRead.Vif)
            Dim stringValue As String = Nothing
            If JsonTools.ReadIfAvailable(node, propertyName, stringValue) Then
                If stringValue.Length > 2 Then
                    stringValue = stringValue.Substring(0, 2)
                End If
                ' Vif.Value is passed straight as the output of TryParse. Text that is not hex, or
                ' an empty string, throws a JSonReadException.
                If Not Byte.TryParse(stringValue, Globalization.NumberStyles.HexNumber, Nothing, ObjectToRead.Vif.Value) Then
                    Throw New JSonReadException(node, propertyName, $"{stringValue} is not a valid format for the {NameOf(ObjectToRead.Vif)} property.")
                End If
            End If
            'flag VIF as already successfully parsed
            m_VifWasRead = True
        End Sub

        ''' <summary>
        ''' Vife is taken only from a "vib" string longer than two characters, so a VIF-only value
        ''' such as "13" leaves Vife unchanged.
        ''' </summary>
        Private Sub ReadVifeFromJObject(node As Newtonsoft.Json.Linq.JContainer)
            Dim propertyName = AttributeResolver.GetJsonPropertyName(ObjectToRead.Vife)
            Dim stringValue As String = Nothing
            If JsonTools.ReadIfAvailable(node, propertyName, stringValue) Then
                If stringValue.Length > 2 Then
                    ' The leading two VIF characters and all spaces are dropped. For example, "13
                    ' fd 3a" becomes "fd3a".
                    stringValue = stringValue.Substring(2).Replace(" ", String.Empty)
                    ' An odd number of digits gets a leading zero so the value splits into whole
                    ' bytes, and the result is uppercased. For example, "13 f" becomes "0F" and
                    ' "fd3a" becomes "FD3A".
                    stringValue = If(stringValue.Length Mod 2 = 1, "0" & stringValue, stringValue).ToUpper
                    ' Only whole pairs of hex digits are stored. Anything else, such as "13 zz",
                    ' throws.
                    If Text.RegularExpressions.Regex.IsMatch(stringValue, "^([a-fA-F0-9][a-fA-F0-9])+$") Then
                        ObjectToRead.Vife.Value = stringValue
                    Else
                        Throw New JSonReadException(node, propertyName, $"{stringValue} is not a valid format for the {NameOf(ObjectToRead.Vife)} property.")
                    End If
                End If
            End If
        End Sub
    End Class
End Namespace
