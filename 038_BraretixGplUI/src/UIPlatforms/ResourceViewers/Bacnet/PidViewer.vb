' Shows PID resources in a grid with their tuning parameters and three option flags. The live
' value column is computed for each row by OnGetPidValue, which asks the resource for its
' formatted present value only while the device is online. Every other column binds to a property
' path on the resource.
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Gpl.Model.Configuration.Common
Imports System.Windows.Forms
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Shared.Properties

Namespace UIPlatforms.ResourceViewers.Bacnet

    Public Class PidViewer
        Inherits ResourceViewGrid

#Region "Constructors"

        Public Sub New()
            MyBase.New()
        End Sub

#End Region
#Region "Public properties"

        Public Overrides ReadOnly Property ViewerName As String
            Get
                Return "Pid Values"
            End Get
        End Property

#End Region
#Region "Overridables"

        Protected Overrides Sub Initialize()
            SupportedResourceTypes.Add(GetType(BacnetPidResource))

            ResourceGridColumns.Add(New ResourceNumberGridColumn("Number", Me, "Number"))
            ResourceGridColumns.Add(New NameGridColumn("Name", Me))

            ' Built from a callback rather than a binding. It is hidden when added and not
            ' refreshed on property changes, so its text is only produced when the grid asks the
            ' callback for it.
            Dim valueColumn = New CustomTextGridColumn("Value", Me, "Value", AddressOf OnGetPidValue, Nothing)
            valueColumn.AutoDisplayWhenAdded = False
            valueColumn.RefreshOnPropertyChange = False
            ResourceGridColumns.Add(valueColumn)

            ResourceGridColumns.Add(New TextDataBoundGridColumn("Proportional Band", Me, "ProportionalBand/Value"))
            ResourceGridColumns.Add(New TextDataBoundGridColumn("Integral Time", Me, "IntegralTime/Value"))
            ResourceGridColumns.Add(New TextDataBoundGridColumn("Derivative Time", Me, "DerivativeTime/Value"))
            ResourceGridColumns.Add(New TextDataBoundGridColumn("Deadband", Me, "DeadBand/Value"))
            ResourceGridColumns.Add(New TextDataBoundGridColumn("Bias", Me, "Bias/Value"))
            ResourceGridColumns.Add(New TextDataBoundGridColumn("Ramp Time", Me, "RampTime/Value"))
            ResourceGridColumns.Add(New TextDataBoundGridColumn("Saturation Time", Me, "SaturationTime/Value"))
            ' Options holds a list of flags; the three columns read entries 0, 1 and 2 by
            ' position.
            ResourceGridColumns.Add(New TextDataBoundGridColumn("Reverse Action", Me, "Options/Value(0)/Value"))
            ResourceGridColumns.Add(New TextDataBoundGridColumn("Sat. Time Low Limit", Me, "Options/Value(1)/Value"))
            ResourceGridColumns.Add(New TextDataBoundGridColumn("Sat. Time High Limit", Me, "Options/Value(2)/Value"))

        End Sub

#End Region

        ''' <summary>
        ''' Returns a fixed text while the device is offline, so no value is asked for. Otherwise it
        ''' casts the resource to IPresentValueHolder, so every shown resource must implement that
        ''' interface.
        ''' </summary>
        Private Function OnGetPidValue(resourceWrapper As ResourceWrapper) As Object
            If Not Application.DevicePlatform.DeviceIsOnline Then
                Return "Device is offline"
            End If
            Dim pidResource = CType(resourceWrapper.Resource, IPresentValueHolder)

            Return pidResource.GetFormattedValue

        End Function
    End Class

End Namespace
