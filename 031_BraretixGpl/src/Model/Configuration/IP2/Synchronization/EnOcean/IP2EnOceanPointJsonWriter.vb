' Serializes an IP2EnOceanPoint to JSON on top of ComponentJsonWriter. Properties the base would
' write are further filtered by their OperationalAttribute, and a virtual "units" entry is added
' after the base's virtual properties. The unit text comes from the owning device platform's
' EngineeringUnits mapping, keyed by the unit Id.
Imports Braretix.Gpl.Model.Configuration.IP2.EnOcean
Imports Braretix.Network.Data.Units
Imports Braretix.Shared.Json
Imports Braretix.Shared.Properties
Imports Newtonsoft.Json.Linq

Namespace Model.Configuration.IP2.Synchronization.EnOcean
    <ObjectAttributeProvider(GetType(IP2EnOceanPointJsonAttributeProvider))>
    Public Class IP2EnOceanPointJsonWriter
        Inherits ComponentJsonWriter

        ''' <summary>
        ''' Gives typed access to the base property; the getter's DirectCast throws if the base
        ''' holds something other than an IP2EnOceanPoint.
        ''' </summary>
        Public Shadows Property ObjectToWrite As IP2EnOceanPoint
            Get
                Return DirectCast(MyBase.ObjectToWrite, IP2EnOceanPoint)
            End Get
            Set(value As IP2EnOceanPoint)
                MyBase.ObjectToWrite = value
            End Set
        End Property

        Public Overrides Function CanWrite(objectType As Type) As Boolean
            Return GetType(IP2EnOceanPoint).IsAssignableFrom(objectType)
        End Function

        Protected Overrides Function ShouldWriteProperty(prop As ObjectProperty) As Boolean
            If Not MyBase.ShouldWriteProperty(prop) Then Return False

            ' Every property reaching here must be an ObjectMember. One with no
            ' OperationalAttribute is written, and one with the attribute is written only when
            ' Operational is true.
            Dim attr = DirectCast(prop, ObjectMember).GetAttribute(Of OperationalAttribute)()
            Return attr Is Nothing OrElse attr.Operational
        End Function

        Protected Overrides Sub WriteVirtualPropertiesToJObject(rootNode As JContainer)
            MyBase.WriteVirtualPropertiesToJObject(rootNode)

            Me.WriteUnit(rootNode)
        End Sub

        Private Sub WriteUnit(rootNode As JContainer)
            If ObjectToWrite.Default.Units IsNot Nothing Then
                Dim baseunit As Unit = ObjectToWrite.Default.Units
                Dim devicePlatform = Me.ObjectToWrite.FurthestOwner(Of IP2EnOceanDeviceResource)()?.DevicePlatform
                ' Each ?. step yields Nothing when there is no owning device, platform or map, and
                ' the check below then skips "units", as it also does for an empty mapping.
                Dim unitName = devicePlatform?.DefaultEnumMemberRepresentationMapper.GetMap(GetType(EngineeringUnits))?.GetAlternateRepresentation(baseunit.Id.ToString())

                If Not String.IsNullOrEmpty(unitName) Then
                    JsonTools.WriteElementValueFromPath(rootNode, "units", unitName)
                End If
            End If
        End Sub
    End Class
End Namespace
