Imports Braretix.Emulator.Device.Configuration.MSTP.Conversion.Converters

''' <summary>The device emulator's MS/TP conversion (014 converters) of a multi-state value's memory map.</summary>
Public Class EmulatorMstpConversionTests

    ''' <summary>Reads the alarm and fault state bits as the multi-state value converter does.</summary>
    Private Class MultiStateValueBits
        Inherits BacnetMultiStateValueResourceConverter

        Public Sub New()
            MyBase.New(Nothing, Nothing, Nothing, 1)
        End Sub

        Public Function States(data As Byte()) As IEnumerable(Of Integer)
            Return GetBitFields(0, data).Select(Function(item) CInt(item)).OrderBy(Function(state) state)
        End Function
    End Class

    <Fact>
    Public Sub StateBitsAreReadAsABigEndianMaskOfStatesFromOne()
        ' Flags &H105 as the configurator stores them (bit n for state n + 1): states 1, 3 and 9
        Assert.Equal({1, 3, 9}, New MultiStateValueBits().States({0, 0, 1, 5}))
    End Sub

End Class
