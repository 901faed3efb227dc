' Lists SmartSense access levels 0 to 3, from all users to administrator; each level carries
' display text and, through SmartSenseRoleName, the role string tied to it.
Imports System.ComponentModel
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Shared.Properties

Namespace Configuration.IP.SmartSense
  Public Enum SmartSenseAccessRight

    <Description("All Users")>
    <SmartSenseRoleName("")>
    AllUsers = 0

    <Description("Space Owner")>
    <SmartSenseRoleName("BleRoomDevices_SpaceOwner")>
    SpaceOwner = 1

    <Description("Facility Manager")>
    <SmartSenseRoleName("BleRoomDevices_FacilityManager")>
    FacilityManager = 2

    <Description("Admin")>
    <SmartSenseRoleName("BleRoomDevices_Admin")>
    Administrator = 3

  End Enum
End Namespace
