Imports Braretix.Network.Data.Lon.Drf


Namespace Lon
    ''' <summary>
    ''' Represents a data object in the Network Data (for example: network variable, 
    ''' configuration file, configuration property...)
    ''' </summary>
    Public Interface ILonDataObject
        Inherits ILonObject

#Region "Events"
        ''' <summary>
        ''' Event occurring when the root Drf field node change.
        ''' </summary>
        Event RootFieldNodeChanged(sender As Object, e As EventArgs)

        ''' <summary>
        ''' Event raised when the value has changed.
        ''' </summary>
        Event ValueChanged(sender As Object, e As EventArgs)
#End Region

#Region "Properties"
        ReadOnly Property Format As TypeFormatInfo
        Property Value As Object
        Property RawValue As Byte()
        ReadOnly Property RootFieldNode As TreeNodeBase
        ReadOnly Property RootFieldCreated As Boolean
        ReadOnly Property [ReadOnly] As Boolean
        ReadOnly Property MaxLength As Integer
        ReadOnly Property Length As Integer
#End Region

#Region "Methods"
        ''' <summary>
        ''' Gets a Drf field.
        ''' </summary>
        ''' <param name="path">The field path location.</param>
        ''' <returns>The <see cref="TextBoxFieldNode"/>.</returns>
        ''' <remarks>Limitation: graph/view/menus permitted when format is a structure. 
        ''' Array not yet supported</remarks>
        Function GetField(path As String) As TreeNodeBase
        ''' <summary>
        ''' Changes the data format.
        ''' </summary>
        ''' <param name="newFormat">New format to apply.</param>
        ''' <remarks>Use this method when the object type not change but its format does.</remarks>
        Sub ChangeFormat(newFormat As TypeFormatInfo)
        ''' <summary>
        ''' Changes the data format.
        ''' </summary>
        ''' <param name="newFormat">New format to apply.</param>
        ''' <param name=" permanent">Indicates if the format change is temporary or
        ''' permanent.</param>
        ''' <remarks>Use this method when the object type not change but its format does.</remarks>
        Sub ChangeFormat(newFormat As TypeFormatInfo, permanent As Boolean)

        ''' <summary>
        ''' Saves the data object to the device
        ''' </summary>
        Sub Save()
        ''' <summary>
        ''' Saves the data object to the device by force if needed.
        ''' </summary>
        ''' <param name="force">Save the object to the device if true. 
        ''' If false, save the object if commit is required. </param>
        Sub Save(force As Boolean)
        ''' <summary>
        ''' Cancel all changes on the content.
        ''' </summary>
        Sub Cancel()

        ''' <summary>
        ''' Resets the data objects to its original format.
        ''' </summary>
        Sub ResetFormat()

        ''' <summary>
        ''' Refreshes the data object from the device.
        ''' </summary>
        Sub Refresh()

        ''' <summary>
        ''' Copies the content of an instance of a data object into 
        ''' another instance.
        ''' </summary>
        ''' <param name="obj">The object to copy to.</param>
        Sub CopyTo(obj As ILonDataObject)
        ''' <summary>
        ''' Copies the content of an instance of a data object into 
        ''' another instance.
        ''' </summary>
        ''' <param name="obj">The object to copy to.</param>
        ''' <param name="options">The options to use to copy the instance.</param>
        Sub CopyTo(obj As ILonDataObject, options As DataEntityCopyOptions)

        ''' <summary>
        ''' Indicates whether the value of this object has changed since its creation
        ''' or last <see cref="IDataObject.Save"/>.
        ''' </summary>
        ''' <remarks>
        ''' This method will only return a reliable value after all the fields of this
        ''' object have been read from the device or from the network tree file.
        ''' </remarks>
        ''' <returns>True if a field value has changed and the object has not been saved. False
        ''' otherwise.</returns>
        Function HasValueChanged() As Boolean

        ''' <summary>
        ''' Raises ValueChanged with the given arguments. Any holder of the interface can call it;
        ''' the contract does not tie it to Save or to HasValueChanged.
        ''' </summary>
        Sub NotifyValueChanged(e As EventArgs)
#End Region

    End Interface
End Namespace
