' Represents one PID loop on a ShortStack device, whose tuning is held in a single structured
' configuration property named Parameters. InitializeProperties creates that property, and
' InternalSetupResource then binds it to the device's numbered UCPTpidParameters configuration
' property, gives it the UNVT_pid_parameters format and, for a new resource, seeds default tuning.
' The named tree-node properties are shortcuts into fields of that structured value. The present
' value is fetched separately by a private-transfer memory read through the ShortStack platform
' and formatted with the resource's port format.
Imports Braretix.Gpl.Model.Dapper
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Platforms.ShortStack
Imports Braretix.Network.Data.Lon
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Tools
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Platforms.Common.DeviceTemplates
Imports Braretix.Network.Data.Lon.Drf

Namespace Configuration.ShortStack
    <Serializable()>
    <ComponentModel.Description("Pid Loop")>
    <IncludeInStatistics(True)>
    <DefaultResourceMode(ResourceMode.MultipleIndexes Or ResourceMode.MultipleResources Or ResourceMode.SharingAllowed Or ResourceMode.InactiveAllowed Or ResourceMode.Dynamic)>
    <ResourceConfigurationInfo("Pid")>
    <PointTypeId(24)>
    Public Class ShortStackPidResource
        Inherits ShortStackObjectResource
        Implements Common.IPresentValueHolder

        Public ReadOnly Property Parameters As DrfConfigurationProperty
            Get
                Return DirectCast(Properties("Parameters"), DrfConfigurationProperty)
            End Get
        End Property

        ''' <summary>
        ''' Each accessor resolves its child node by field name on every call; names are looked up
        ''' exactly as written, for example DeadBand with a capital B.
        ''' </summary>
        Public ReadOnly Property ProportionalBand As TreeNodeBase
            Get
                Return Parameters.ValueNode.Nodes("ProportionalBand")
            End Get
        End Property
        Public ReadOnly Property IntegralTime As TreeNodeBase
            Get
                Return Parameters.ValueNode.Nodes("IntegralTime")
            End Get
        End Property
        Public ReadOnly Property DerivativeTime As TreeNodeBase
            Get
                Return Parameters.ValueNode.Nodes("DerivativeTime")
            End Get
        End Property
        Public ReadOnly Property Deadband As TreeNodeBase
            Get
                Return Parameters.ValueNode.Nodes("DeadBand")
            End Get
        End Property
        Public ReadOnly Property Bias As TreeNodeBase
            Get
                Return Parameters.ValueNode.Nodes("Bias")
            End Get
        End Property

        Public ReadOnly Property RampTime As TreeNodeBase
            Get
                Return Parameters.ValueNode.Nodes("RampTime")
            End Get
        End Property

        Public ReadOnly Property SaturationTime As TreeNodeBase
            Get
                Return Parameters.ValueNode.Nodes("SaturationTime")
            End Get
        End Property
        ''' <summary>
        ''' Option flags sit one level deeper, so these use a dotted path under Options;
        ''' ReverseAction reads the Action field.
        ''' </summary>
        Public ReadOnly Property ReverseAction As TreeNodeBase
            Get
                Return Parameters.ValueNode.GetNodeFromPath("Options.Action")
            End Get
        End Property
        Public ReadOnly Property SaturationTimeLowLimitEnable As TreeNodeBase
            Get
                Return Parameters.ValueNode.GetNodeFromPath("Options.SaturationTimeLowLimitEnable")
            End Get
        End Property
        Public ReadOnly Property SaturationTimeHighLimitEnable As TreeNodeBase
            Get
                Return Parameters.ValueNode.GetNodeFromPath("Options.SaturationTimeHighLimitEnable")
            End Get
        End Property

        Public Sub New(index As Integer)
            MyBase.New(index)
        End Sub
        Protected Sub New(info As Runtime.Serialization.SerializationInfo, context As Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub


        Protected Overrides Sub InitializeProperties()
            MyBase.InitializeProperties()

            Properties.Add(New DrfConfigurationProperty(Me, "Parameters"))
            ' Every property, including any added by the base class, is kept out of the binary
            ' stream before the initial Save.
            For Each p As ResourceProperty In Properties
                p.IncludeInBinaryStream = False
            Next
            Save()
        End Sub

        Protected Overrides Sub InternalSetupResource()
            MyBase.InternalSetupResource()

            ' Index is zero-based but the property suffix is one-based and two digits, so index 0
            ' binds to UCPTpidParameters01 and index 11 to UCPTpidParameters12.
            ConfigurationPropertyBindings.Add(New ConfigurationPropertyBindingInfo(Parameters, $"LonMarkObjects:ProgrammaticName=Program/ConfigurationProperties:ProgrammaticName=UCPTpidParameters{(Index + 1).ToString("00")}"))

            Dim pid As ProgramIdInfo = Nothing

            ' Without a device platform, the program id comes from the first device template that
            ' supports Pid; if none does, pid stays Nothing.
            If DevicePlatform Is Nothing Then
                For Each t In ShortStackDeviceTemplateManager.Instance.DeviceTemplates
                    If t.IsComponentSupported("Pid") Then
                        pid = New ProgramIdInfo(t.ModelType)
                        Exit For
                    End If
                Next
            Else
                pid = DevicePlatform.Device.GetService(Of ILonService)().ProgramId
            End If

            ' The format is set before the defaults below, which write into field nodes of the
            ' Parameters value.
            Parameters.Format = New TypeFormatInfo("UNVT_pid_parameters", pid)

            ' Defaults are written only for new resources, so a loaded resource keeps its stored
            ' tuning; the first two are assigned as Integer, the rest as Single.
            If IsNew Then
                ProportionalBand.Value = 4
                IntegralTime.Value = 300
                DerivativeTime.Value = CSng(0)
                Deadband.Value = CSng(0)
                Bias.Value = CSng(0)
                Save()
            End If
        End Sub

        Private Function GetValue() As Object Implements Common.IPresentValueHolder.GetValue
            ' Eleven-byte request: byte 0 holds 70, the loop index is written little-endian from
            ' byte 1, and byte 6 is cleared.
            Dim buffer(10) As Byte

            buffer(0) = 70
            BinaryConverter.PutBytes(Me.Index, buffer, 1, Endianness.LittleEndian)
            buffer(6) = CByte(0)
            buffer = DirectCast(DevicePlatform, ShortStackPlatform).SendPrivateTransferMessage(ExplicitMessageType.Read, PrivateTransferService.ReadWriteMemoryElement, buffer)
            ' A usable reply must hold the four bytes of a little-endian Single starting at byte
            ' 7, hence at least 11 bytes.
            If buffer IsNot Nothing AndAlso buffer.Length >= 7 + 4 Then
                Return BinaryConverter.ToSingle(buffer, 7, Endianness.LittleEndian)
            Else
                ' Having no reply, or only an error code, gives 0, the same as a real zero reading.
                Return 0
            End If
        End Function
        Private Function GetFormattedValue() As String Implements Common.IPresentValueHolder.GetFormattedValue
            ' GetValue returns Object, so this relies on implicit conversion, and the Integer 0
            ' fallback becomes 0.0.
            Dim value As Single = GetValue()

            ' Without a ResourceFormat the raw Single is returned, converted implicitly to its
            ' string form.
            If ResourceFormat IsNot Nothing Then
                Return ResourceFormat.GetFormattedText(value, Project)
            Else
                Return value
            End If

        End Function
        Private Function GetFormat() As Shapes.Blocks.PortFormat Implements Common.IPresentValueHolder.GetFormat
            Return ResourceFormat
        End Function
    End Class
End Namespace
