Imports System

Namespace Model.Enums

    ''' <summary>
    ''' Represents the possible type of actions.
    ''' </summary>
    Public Enum QueryAction
        ''' <summary>
        ''' Data should be (or has been) read from database.
        ''' </summary>
        FromDatabase

        ''' <summary>
        ''' Data should be (or has been) read from file.
        ''' </summary>
        FromFile

        ''' <summary>
        ''' Data should be (or has been) read from device.
        ''' </summary>
        FromDevice

        ''' <summary>
        ''' Members take implicit values in order, with FromDatabase 0 and ToDevice 8, so inserting
        ''' a member renumbers all that follow.
        ''' </summary>
        FromItem

        ''' <summary>
        ''' Quit is 4 and sits between the read actions and the write actions.
        ''' </summary>
        Quit

        ''' <summary>
        ''' Data should be saved on to database.
        ''' </summary>
        ToDatabase

        ''' <summary>
        ''' Data should be saved on to file.
        ''' </summary>
        ToFile

        ''' <summary>
        ''' Data should be copied from one location to another one.
        ''' </summary>
        CopyTo

        ''' <summary>
        ''' Data should be transfered on to the device. 
        ''' </summary>
        ToDevice
        ''' <summary>
        ''' Only asks whether the current object may be changed; nothing is saved.
        ''' </summary>
        QueryCurrentObjectCanBeChanged
    End Enum

End Namespace
