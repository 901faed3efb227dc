' Lists the schedule modes, numbered 1 to 11, and tags most of them with the compilation schedule
' type each one maps to through SupportedSmartSenseCompilationScheduleType; no mode is tagged with
' the None type.
Imports System.ComponentModel
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense.Compilation


Namespace Configuration.IP.SmartSense


    ''' <summary>
    ''' Defines the available SmartSense schedules modes.
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum SmartSenseScheduleMode

        ''' <summary>
        ''' The only mode mapped to the Setpoint compilation type.
        ''' </summary>
        <Description("Single setpoint schedule"),
        SupportedSmartSenseCompilationScheduleType(SmartSenseCompilationScheduleType.Setpoint)>
        SingleSetpointSchedule = 1

        ''' <summary>
        ''' From here through value 9, every mode maps to Occupancy except Calendar (6), which maps
        ''' to Time.
        ''' </summary>
        <Description("Occupancy setpoints schedule"),
        SupportedSmartSenseCompilationScheduleType(SmartSenseCompilationScheduleType.Occupancy)>
        OccupancySetpointsSchedule = 2

        <Description("Occupancy schedule"),
        SupportedSmartSenseCompilationScheduleType(SmartSenseCompilationScheduleType.Occupancy)>
        OccupancySchedule = 3

        <Description("Occupancy cooling setpoints schedule"),
        SupportedSmartSenseCompilationScheduleType(SmartSenseCompilationScheduleType.Occupancy)>
        OccupancyCoolingSetpointsSchedule = 4

        <Description("Occupancy heating setpoints schedule"),
        SupportedSmartSenseCompilationScheduleType(SmartSenseCompilationScheduleType.Occupancy)>
        OccupancyHeatingSetpointsSchedule = 5

        ''' <summary>
        ''' The calendar schedules and the advanced (user-built) schedule.
        ''' </summary>
        <Description("Calendar schedule"),
        SupportedSmartSenseCompilationScheduleType(SmartSenseCompilationScheduleType.Time)>
        Calendar = 6

        ''' <summary>
        ''' The calendar-named occupancy modes 7 to 9 still map to Occupancy, not Time; only
        ''' Calendar itself maps to Time.
        ''' </summary>
        <Description("Occupancy setpoints calendar schedule"),
        SupportedSmartSenseCompilationScheduleType(SmartSenseCompilationScheduleType.Occupancy)>
        OccupancySetpointCalendar = 7

        <Description("Date period occupancy setpoints calendar schedule"),
        SupportedSmartSenseCompilationScheduleType(SmartSenseCompilationScheduleType.Occupancy)>
        DatePeriodOccupancySetpointCalendar = 8

        <Description("Weekly time and calendar occupancy setpoints schedule"),
        SupportedSmartSenseCompilationScheduleType(SmartSenseCompilationScheduleType.Occupancy)>
        WeeklyTimeAndCalendarOccupancySetpointCalendar = 9

        ''' <summary>
        ''' Advanced and Simple carry no compilation schedule type attribute, unlike values 1 to 9.
        ''' </summary>
        <Description("Advanced schedule")>
        Advanced = 10

        ''' <summary>
        ''' The IP2 simple schedule (value guessed: no file settles it).
        ''' </summary>
        <Description("Simple schedule")>
        Simple = 11

    End Enum


End Namespace
