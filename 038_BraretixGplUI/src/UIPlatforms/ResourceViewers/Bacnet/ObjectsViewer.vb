' Shows the project's BACnet analog, binary and multi-state value objects in a resource grid. Most
' columns come from standard grid columns, while Type and Present Value are computed by callbacks.
' Present Value is both read from and written to the device through the BACnet service, and only
' while the device is online. A write addresses the object by a type chosen from the row's
' resource type and an instance of the resource index plus one.
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Platforms.Bacnet
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Network.Data.Units
Imports System.Collections.Generic
Imports Braretix.Gpl.UI.UIPlatforms.Bacnet
Imports Braretix.Network.Data

Imports Braretix.Shared.Tools
Imports Braretix.Shared.Runtime
Imports System.Windows.Forms

Namespace UIPlatforms.ResourceViewers.Bacnet
  ''' <summary>
  ''' Displays the configured objects
  ''' </summary>
  Public Class ObjectsViewer
    Inherits ResourceViewGrid

    ''' <inheritdoc/>
    Public Overrides ReadOnly Property ViewerName As String
      Get
        Return "BACnet Objects"
      End Get
    End Property

    ''' <inheritdoc/>
    Protected Overrides Sub Initialize()
      SupportedResourceTypes.Add(GetType(BacnetAnalogValueResource))
      SupportedResourceTypes.Add(GetType(BacnetBinaryValueResource))
      SupportedResourceTypes.Add(GetType(BacnetMultiStateValueResource))

      ResourceGridColumns.Add(New ResourceNumberGridColumn("Number", Me, "Number"))
      ResourceGridColumns.Add(New NameGridColumn("Name", Me, "Name"))
      ResourceGridColumns.Add(New DescriptionGridColumn("Description", Me, "Description"))
      ResourceGridColumns.Add(New CustomTextGridColumn("Type", Me, "Type", AddressOf OnGetObjectType, Nothing))
      ' Unlike the Type column, this column is editable: edits go to OnSetPresentValue, which
      ' writes straight to the device.
      Dim presentValueColumn As New CustomTextGridColumn("PresentValue", Me, "Present Value", AddressOf OnGetPresentValue, AddressOf OnSetPresentValue)
      presentValueColumn.AutoDisplayWhenAdded = False
      presentValueColumn.RefreshOnPropertyChange = False
      ResourceGridColumns.Add(presentValueColumn)
      ResourceGridColumns.Add(New FormatGridColumn("Format", Me, "Format"))

    End Sub

    ''' <inheritdoc/>
    Protected Overrides Sub OnBeforeRefresh(resourceWrappers As List(Of ResourceWrapper), refreshAll As Boolean)
    End Sub

#Region "Objects specific"
    ''' <summary>
    ''' If the device is offline, the fixed text is returned with no read. Otherwise the value is
    ''' read as Single and formatted through the resource format when one is set. Any exception
    ''' message becomes the cell text.
    ''' </summary>
    Private Function OnGetPresentValue(ByVal resourceWrapper As ResourceWrapper) As Object
      If Not MyBase.Application.DevicePlatform.DeviceIsOnline Then
        Return "Device is offline"
      End If

      Try
        Dim presentValue As String = String.Empty
        Dim objectIdentifier As ObjectIdentifier = DirectCast(resourceWrapper.Resource, BacnetObjectResource).GetObjectIdentifier()

        Dim value As Single = CSng(MyBase.Application.DevicePlatform.Device.GetService(Of Network.Data.Bacnet.Services.IBacnetService)().ReadObjectProperty(objectIdentifier, PropertyIdentifier.PresentValue, GetType(Single)))
        Dim inputScalarResource As BacnetObjectResource = DirectCast(resourceWrapper.Resource, BacnetObjectResource)

        If inputScalarResource.ResourceFormat IsNot Nothing Then
          presentValue = resourceWrapper.Resource.ResourceFormat.GetFormattedText(value,
                                                      MyBase.Application.ProjectManager.Project)
        Else
          presentValue = CStr(value)
        End If

        Return presentValue
      Catch ex As Exception
        Return ex.Message
      End Try
    End Function

    Private Sub OnSetPresentValue(resourceWrapper As ResourceWrapper, value As Object)
      ' While offline, the edit is dropped silently, with nothing written and no message.
      If Not Application.DevicePlatform.DeviceIsOnline Then
        Return
      End If

      Dim objectType As ObjectType
      ' Select Case True runs the first branch whose condition holds.
      Select Case True
        Case resourceWrapper.ResourceType Is GetType(BacnetAnalogValueResource)
          objectType = ObjectType.AnalogValue
        Case resourceWrapper.ResourceType Is GetType(BacnetBinaryValueResource)
          objectType = ObjectType.BinaryValue
        Case resourceWrapper.ResourceType Is GetType(BacnetMultiStateValueResource)
          objectType = ObjectType.MultiStateValue
      End Select

      Try
        ' The BACnet instance is the resource index plus one. For example, index 0 is written as
        ' instance 1.
        Dim id As New Network.Data.Bacnet.ObjectIdentifier(objectType, resourceWrapper.Index + 1)

        Dim propertyValue As Object = NumberTools.ParseDouble(CStr(value))
        ' The text "null", in any case and with surrounding spaces, writes Nothing.
        If CStr(value).Trim().ToLower() = "null" Then
          propertyValue = Nothing
        ElseIf objectType = ObjectType.AnalogValue Then
          propertyValue = CSng(propertyValue)
        ElseIf objectType = ObjectType.BinaryValue Then
          ' Any nonzero number maps to 1 and zero maps to 0. For example, "2" becomes 1.
          propertyValue = CType(Convert.ToUInt16(Convert.ToBoolean(propertyValue)), Network.Data.Bacnet.BinaryPV)
        ElseIf objectType = ObjectType.MultiStateValue Then
          ' CUInt rounds to the nearest integer, with halves going to even, so 2.5 becomes 2. A
          ' negative number throws, which the Catch reports.
          propertyValue = CUInt(propertyValue)
        End If

        Application.DevicePlatform.Device.GetService(Of Network.Data.Bacnet.Services.IBacnetService)().WriteObjectProperty(id, PropertyIdentifier.PresentValue, propertyValue, 5, -1, -1)

      Catch ex As Exception
        ' Any failure while parsing, converting or writing is shown in a message box, and the cell
        ' is not otherwise handled here.
        MessageBox.Show("An error occured while writing the value. The error was:" + Environment.NewLine + ex.Message, ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
      End Try
    End Sub

    Private Function OnGetObjectType(ByVal resourceWrapper As ResourceWrapper) As Object
      Return ResourceManager.GetResourceDisplayName(resourceWrapper.ResourceType)
    End Function

    ''' <summary>
    ''' Returns the unit's short name for analog values whose unit is set and is not NoUnits.
    ''' Returns an empty string for other object types, for no unit, and for a unit id that
    ''' UnitsManager does not find.
    ''' </summary>
    Private Function GetResourceUnitShortName(ByVal resourceWrapper As ResourceWrapper) As String
      If resourceWrapper.ResourceType Is GetType(BacnetAnalogValueResource) Then
        Dim analogValue As BacnetAnalogValueResource = DirectCast(resourceWrapper.Resource, BacnetAnalogValueResource)
        If analogValue.ObjectUnit IsNot Nothing AndAlso Not analogValue.ObjectUnit.Value = CInt(UnitsManager.GetUnit(EngineeringUnits.NoUnits).Id) Then
          Dim unit As Unit = UnitsManager.GetUnit(CType(analogValue.ObjectUnit.Value, EngineeringUnits))
          If unit Is Nothing Then
            Return String.Empty
          Else
            Return unit.ShortName
          End If
        End If
      End If
      Return String.Empty
    End Function

#End Region

  End Class
End Namespace
