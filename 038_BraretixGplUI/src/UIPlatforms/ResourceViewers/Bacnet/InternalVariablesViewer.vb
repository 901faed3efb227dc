' Shows internal variable resources by number, name and value. On each full refresh it reads every
' variable's value from the device and saves it into the resource's Value property, which the
' Value column displays. Reads happen one variable per request, in wrapper order.
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Tools
Imports Braretix.Network.Data.Bacnet.Services
Imports Braretix.Network.Data

Namespace UIPlatforms.ResourceViewers.Bacnet

    Public Class InternalVariablesViewer
        Inherits ResourceViewGrid

#Region "Constructors"

        Public Sub New()
            MyBase.New()
        End Sub

#End Region
#Region "Public properties"

        Public Overrides ReadOnly Property ViewerName As String
            Get
                Return "Internal Variables"
            End Get
        End Property

#End Region
#Region "Overridables"

        Protected Overrides Sub Initialize()
            SupportedResourceTypes.Add(GetType(InternalVariableResource))

            ResourceGridColumns.Add(New ResourceNumberGridColumn("Number", Me, "Number"))
            ResourceGridColumns.Add(New NameGridColumn("Name", Me))
            ResourceGridColumns.Add(New FormattedTextDataBoundGridColumn("Value", Me, "Value/Value"))

        End Sub

        ''' <summary>
        ''' The device is not checked for being online here. Each value is saved right after it is
        ''' read, so a failure partway leaves the earlier variables updated.
        ''' </summary>
        Protected Overrides Sub OnBeforeRefresh(resourceWrappers As System.Collections.Generic.List(Of ResourceWrapper), refreshAll As Boolean)
            If refreshAll Then
                For Each wrpr In resourceWrappers
                    Dim varResource = CType(wrpr.Resource, InternalVariableResource)
                    varResource.Value.Value = GetVariableValue(wrpr.Resource.Index)
                    CType(varResource.Value, ObjectProperty).Save()
                Next
            End If
        End Sub


        Protected Function GetVariableValue(index As Integer) As Single
            ' New Byte(10) makes an 11-byte request. Byte 0 is a fixed marker, the index is
            ' written from offset 1, and byte 6 is zeroed.
            Dim buffer As Byte() = New Byte(10) {}
            buffer(0) = &H30
            BinaryConverter.PutBytes(index, buffer, 1)
            buffer(6) = 0
            buffer = CType(Application.DevicePlatform.Device, INetworkObject).GetService(Of IBacnetService)().SendPrivateData(6, buffer)
            ' Reads the value as a Single starting at offset 7 of the reply, so the reply must be
            ' at least 11 bytes long.
            Return BinaryConverter.ToSingle(buffer, 7)

        End Function

#End Region

    End Class

End Namespace
