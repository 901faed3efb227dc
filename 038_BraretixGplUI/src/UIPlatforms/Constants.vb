Imports System.ComponentModel

Namespace UIPlatforms


''' <summary>
''' Object command identifier
''' </summary>
Public Enum ObjectCommand
    ''' <summary>
    ''' To use when no command has been selected
    ''' </summary>
    None
	''' <summary>
	''' Set the object value constantly to cannot be changed by the application
	''' </summary>
	<Description("Set Constant...")> SetConstant

    ''' <summary>
    ''' Set an object value, verify if the object can be changed
    ''' </summary>
    <Description("Set Value...")> SetValue

    ''' <summary>
    ''' Override the object value
    ''' </summary>
    <Description("Override...")> Override

    ''' <summary>
    ''' Override the object value
    ''' </summary>
    <Description("Override...")> CommandableOverride

    ''' <summary>
    ''' Auto mode, restore the computed / default value
    ''' </summary>
    <Description("Auto")> Auto

	''' <summary>
	''' Emergency Override the object value
	''' </summary>
	<Description("Emergency Override...")> EmergencyOverride

    ''' <summary>
    ''' Emergency Auto mode of internal command shape, restore the computed / default value
    ''' </summary>
    <Description("Emergency Auto")> EmergencyAuto

	''' <summary>
	''' Edit priority value list 
	''' </summary>
	<Description("Edit Priority Values...")> ConfigurePriorityArray
End Enum


''' <summary>
''' Default behavior when deleting a page that has been used in shortcuts
''' </summary>
Public Enum RenumberOptions

    ''' <summary>
    ''' Ask each time when deleting a page with shortcuts
    ''' </summary>
    <Description("Ask each time")> AskEachTime

	''' <summary>
	''' Do renumber shortcuts
	''' </summary>
	<Description("Yes")> Yes

	''' <summary>
	''' Do not renumber shortcuts
	''' </summary>
	<Description("No")> No
End Enum


End Namespace
