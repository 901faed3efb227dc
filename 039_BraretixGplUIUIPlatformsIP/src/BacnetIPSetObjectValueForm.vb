' Reads a BACnet object's current state from the device, shows it as an editable component, and
' can write the edits back. On load the form reads the object's state texts or units,
' out-of-service flag, present value and, when the object has a priority table, its priority
' array. It then builds a component whose value editor depends on the object type, fills it from
' the read values, and generates the controls from it. The caller must set Application and
' Resource before showing the form. WriteValueToNetwork is public and works on the component built
' during Load, so it is only meaningful after the form has loaded.
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Network.Data.Units
Imports Braretix.Network.Win
Imports Braretix.Network.Win.UIGeneration
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Runtime

Public Class BacnetIPSetObjectValueForm
    Inherits ObjectForm

    ''' <summary>
    ''' Used as the first word of the window title, for example "Set Room Temp Value".
    ''' </summary>
    Public Const DefaultFormName As String = "Set"
    Private Const ValuePropertyName As String = "Value"
    Private Const OutOfServicePropertyName As String = "OutOfService"
    Private Const WritePriorityPropertyName As String = "WritePriority"
    ''' <summary>
    ''' Priority used when the device's priority array reports no effective priority (a value of
    ''' zero or less).
    ''' </summary>
    Private Const DefaultWritePriority As Integer = 16

    Private m_Application As GplApplication
    Private m_Resource As IBacnetObjectInfoProvider
    Private m_FormName As String = DefaultFormName
    ''' <summary>
    ''' Zero lets the user pick the write priority in the form. Any positive value hides that editor
    ''' and is always used as the write priority.
    ''' </summary>
    Private m_SetPriority As Integer = 0
    ''' <summary>
    ''' UseFormValue shows the out-of-service checkbox. The other commands hide it and force the
    ''' flag when writing.
    ''' </summary>
    Private m_OutOfService As OutOfServiceCommand = OutOfServiceCommand.UseFormValue

    Private m_ComponentToEdit As Component
    ''' <summary>
    ''' Text of the last present value sent to the device, set by WriteValueToNetwork; "NaN" when
    ''' the value to write was Nothing.
    ''' </summary>
    Private m_Operationvalue As String = String.Empty

    ''' <summary>
    ''' Nothing when the device was offline at load; an empty dictionary when reading failed;
    ''' otherwise only the properties read without error.
    ''' </summary>
    Private m_PropertyValuesFromDevice As Dictionary(Of PropertyIdentifier, Object)


    Public Property Application As GplApplication
        Get
            Return m_Application
        End Get
        Set(value As GplApplication)
            m_Application = value
        End Set
    End Property

    Public Property Resource As IBacnetObjectInfoProvider
        Get
            Return m_Resource
        End Get
        Set(value As IBacnetObjectInfoProvider)
            m_Resource = value
        End Set
    End Property

    Public Property FormName As String
        Get
            Return m_FormName
        End Get
        Set(value As String)
            m_FormName = value
        End Set
    End Property

    Public Property SetPriority As Integer
        Get
            Return m_SetPriority
        End Get
        Set(value As Integer)
            m_SetPriority = value
        End Set
    End Property

    Public Property OutOfService As OutOfServiceCommand
        Get
            Return m_OutOfService
        End Get
        Set(value As OutOfServiceCommand)
            m_OutOfService = value
        End Set
    End Property

    Public ReadOnly Property OperationValue As String
        Get
            Return m_Operationvalue
        End Get
    End Property

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Private Sub BacnetObjectSetValueForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Set the form title
        Me.Text = String.Format("{0} {1} Value", m_FormName, GetDefaultNameToDisplay())

        ' Read value from network
        m_PropertyValuesFromDevice = ReadValueFromNetwork(GetPropertyIdentifiersToRead())

        ' Create the component
        CreateComponentToEdit()
        ' The read must come before CreateComponentToEdit, because GetObjectUnit reads the units
        ' from this dictionary. Filling values must come after, because it writes into the
        ' component's properties.
        SetValuesToComponents()

        ' Build UI
        BuildUI()
    End Sub

    ' Create the main component
    Private Sub CreateComponentToEdit()
        m_ComponentToEdit = New Component()
        ' Hides the component's own Name so that only the value, priority and out-of-service
        ' editors are generated.
        m_ComponentToEdit.Name.AddAttribute(New System.ComponentModel.BrowsableAttribute(False))

        ' Add Value
        Select Case Me.Resource.ObjectType
            ' Binary and multi-state values are still edited as Single, but shown as a list of
            ' state names. Each name maps to its numeric state through
            ' GetBinaryOrMultiStateEnumMembers.
            Case ObjectType.BinaryInput, ObjectType.BinaryOutput, ObjectType.BinaryValue,
                 ObjectType.MultiStateInput, ObjectType.MultiStateOutput, ObjectType.MultiStateValue
                m_ComponentToEdit.AddProperty(New GenericProperty(Of Single)(m_ComponentToEdit, ValuePropertyName))
                ' Bind the display name
                m_ComponentToEdit.Properties(ValuePropertyName).AddAttribute(
                    New CustomEnumProviderAttribute(
                        Function(property_) GetBinaryOrMultiStateEnumMembers()))


            Case Else
                ' Falls back to a plain Single editor when units were not read, including when
                ' reading Units returned an error and the entry was removed.
                Dim units As EngineeringUnits = GetObjectUnit()
                If units <> EngineeringUnits.NoUnits Then
                    m_ComponentToEdit.AddProperty(New PropertyWithUnits(Of Single)(m_ComponentToEdit, ValuePropertyName, units))
                Else
                    m_ComponentToEdit.AddProperty(New GenericProperty(Of Single)(m_ComponentToEdit, ValuePropertyName))
                End If
        End Select

        ' Add priority
        m_ComponentToEdit.AddProperty(New GenericProperty(Of CommandPriority)(m_ComponentToEdit, WritePriorityPropertyName))
        ' The priority editor is visible only when the object instance has a priority table and no
        ' fixed SetPriority was given.
        m_ComponentToEdit.Properties(WritePriorityPropertyName).AddAttribute(
            New System.ComponentModel.BrowsableAttribute(Me.Resource.HasPriorityTable(BacnetObjectPriorityTableCheckMethod.CheckObjectInstance) AndAlso Me.SetPriority = 0))
        m_ComponentToEdit.Properties(WritePriorityPropertyName).AddAttribute(
            New System.ComponentModel.DisplayNameAttribute("Write priority"))
        ' Limits the editable priority to 1 through 16, the same range as DefaultWritePriority's
        ' upper bound.
        m_ComponentToEdit.Properties(WritePriorityPropertyName).AddAttribute(New RangeAttribute(1, 16))

        ' Add out of service
        m_ComponentToEdit.AddProperty(New GenericProperty(Of Boolean)(m_ComponentToEdit, OutOfServicePropertyName))
        ' The checkbox is shown only when the out-of-service flag is chosen in the form rather
        ' than forced by the caller.
        m_ComponentToEdit.Properties(OutOfServicePropertyName).AddAttribute(
            New System.ComponentModel.BrowsableAttribute(Me.OutOfService = OutOfServiceCommand.UseFormValue))
        m_ComponentToEdit.Properties(OutOfServicePropertyName).AddAttribute(
            New System.ComponentModel.DisplayNameAttribute("Out of service"))
    End Sub

    ''' <summary>
    ''' Builds the property list for the read. For example, an analog object with a priority table
    ''' gives Units, OutOfService, PresentValue and PriorityArray. A binary object without one gives
    ''' InactiveText, ActiveText, OutOfService and PresentValue.
    ''' </summary>
    Private Function GetPropertyIdentifiersToRead() As List(Of PropertyIdentifier)
        Dim properties As New List(Of PropertyIdentifier)

        ' Add the state texts or the object unit
        Select Case Resource.ObjectType
            Case ObjectType.BinaryInput,
                 ObjectType.BinaryOutput,
                 ObjectType.BinaryValue
                properties.AddRange({PropertyIdentifier.InactiveText, PropertyIdentifier.ActiveText})

            Case ObjectType.MultiStateInput,
                 ObjectType.MultiStateOutput,
                 ObjectType.MultiStateValue
                properties.Add(PropertyIdentifier.StateText)

            Case Else
                properties.Add(PropertyIdentifier.Units)
        End Select

        properties.AddRange({PropertyIdentifier.OutOfService, PropertyIdentifier.PresentValue})

        If Me.Resource.HasPriorityTable(BacnetObjectPriorityTableCheckMethod.CheckObjectInstance) Then
            properties.Add(PropertyIdentifier.PriorityArray)
        End If

        Return properties
    End Function

    Private Function GetBinaryOrMultiStateEnumMembers() As List(Of PropertyEnumMember)
        Dim propertiesMembers As New List(Of PropertyEnumMember)
        If Resource.HasPriorityTable(BacnetObjectPriorityTableCheckMethod.CheckObjectInstance) Then
            ' With a priority table, a "Null" choice mapped to NaN is offered first.
            propertiesMembers.Add(New PropertyEnumMember(Double.NaN, "Null"))
        End If

        Dim isBinary As Boolean = Resource.ObjectType = ObjectType.BinaryInput OrElse
                                  Resource.ObjectType = ObjectType.BinaryOutput OrElse
                                  Resource.ObjectType = ObjectType.BinaryValue
        Dim states As List(Of String) = If(isBinary, GetBinaryStateTextList(), GetMultiStatesStateTextList())
        ' Binary states are numbered from 0 (inactive 0, active 1), multi-state states from 1. For
        ' example, texts "Off", "Low", "High" become 1, 2 and 3.
        Dim i As Integer = If(isBinary, 0, 1)

        For Each state In states
            propertiesMembers.Add(New PropertyEnumMember(i, state))
            i += 1
        Next

        Return propertiesMembers
    End Function


    ' Build the UI
    Private Sub BuildUI()
        ' Dynamically builds the UI from the container.
        Dim builder As New DynamicUIBuilder()
        builder.RootControlBackColor = Me.BackColor
        ' The cast assumes the builder's container builder is a TablePropertyContainerUIBuilder;
        ' any other builder type would throw here.
        DirectCast(builder.PropertyContainerBuilder, TablePropertyContainerUIBuilder).EditorsSpacing = 4

        ' Builds the UI.
        builder.BuildUI(pnlDynamicUI, m_ComponentToEdit)

        ' Resizes the form.
        ClientSize = New Size(ClientSize.Width, pnlDynamicUI.Controls(0).PreferredSize.Height + pnlButtons.Height)
    End Sub

    ' Close the form
    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        ' Keeps the dialog open while the base form reports an input error.
        If IsInError Then
            Return
        End If

        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    ' Read values from network
    Private Function ReadValueFromNetwork(properties As List(Of PropertyIdentifier)) As Dictionary(Of PropertyIdentifier, Object)
        ' Returns Nothing when offline, so SetValuesToComponents leaves the editors at their
        ' defaults and units fall back to NoUnits.
        If Not Me.m_Application.DevicePlatform.DeviceIsOnline Then
            Return Nothing
        End If

        Dim readingResult As Dictionary(Of PropertyIdentifier, Object) = Nothing

        Try
            ' With DoNotThrow, per-property failures come back as [Error] values.
            ' ValidateReadPropertiesResult then turns them into exceptions.
            readingResult = BacnetIPObjectPropertyHelper.ReadObjectProperties(Me.Resource, ReadPropertyErrorMode.DoNotThrow, properties.ToArray)
            ValidateReadPropertiesResult(readingResult)
        Catch ex As ReadPropertyException
            Try
                Resource.ConfigureDevice(m_Application.DevicePlatform)
                System.Threading.Thread.Sleep(1000)
                readingResult = BacnetIPObjectPropertyHelper.ReadObjectProperties(Me.Resource, ReadPropertyErrorMode.DoNotThrow, properties.ToArray)
                ValidateReadPropertiesResult(readingResult)
            Catch ex_ As Exception
                ErrorManager.LogError(ex_)
                readingResult = Nothing
            End Try
        Catch ex As Exception
            ErrorManager.LogError(ex)
            readingResult = Nothing
        Finally
            ' Whatever failed, an online read never returns Nothing, just an empty dictionary.
            If readingResult Is Nothing Then readingResult = New Dictionary(Of PropertyIdentifier, Object)
        End Try
        Return readingResult
    End Function

    ''' <summary>
    ''' Iterates over a snapshot (ToArray) so that entries can be removed from the dictionary inside
    ''' the loop.
    ''' </summary>
    Private Sub ValidateReadPropertiesResult(result As Dictionary(Of PropertyIdentifier, Object))
        ' Check for errors
        For Each pair In result.ToArray()
            If TypeOf pair.Value Is [Error] Then
                Select Case pair.Key
                    ' A failed Units read is dropped, not treated as fatal, so GetObjectUnit later
                    ' returns NoUnits.
                    Case PropertyIdentifier.Units
                        ' It is ok, in this case, we use "no units" in read_only propertywithunit
                        result.Remove(pair.Key)
                    Case Else
                        Throw New Exception(String.Format("failed to read the property {0}", pair.Key.ToString()))
                End Select
            End If
        Next
    End Sub

    Private Sub SetValuesToComponents()
        If Me.m_PropertyValuesFromDevice Is Nothing Then
            Return
        End If

        If Me.m_PropertyValuesFromDevice.ContainsKey(PropertyIdentifier.OutOfService) Then
            m_ComponentToEdit.Properties(OutOfServicePropertyName).FastSetValue(Me.m_PropertyValuesFromDevice(PropertyIdentifier.OutOfService))
        End If

        If Me.m_PropertyValuesFromDevice.ContainsKey(PropertyIdentifier.PriorityArray) Then
            ' The priority editor starts at the effective priority reported by the device's
            ' priority array.
            Me.m_ComponentToEdit.Properties(WritePriorityPropertyName).FastSetValue(DirectCast(Me.m_PropertyValuesFromDevice(PropertyIdentifier.PriorityArray), PriorityArray).GetEffectivePriority())

            ' A non-positive effective priority is replaced with 16, which keeps the editor inside
            ' its 1 to 16 range.
            If Me.m_ComponentToEdit.Properties(WritePriorityPropertyName).Value <= 0 Then
                Me.m_ComponentToEdit.Properties(WritePriorityPropertyName).Value = BacnetIPSetObjectValueForm.DefaultWritePriority
            End If
        End If

        If Me.m_PropertyValuesFromDevice.ContainsKey(PropertyIdentifier.PresentValue) Then
            Dim presentValue = Me.m_PropertyValuesFromDevice(PropertyIdentifier.PresentValue)
            ' A null or empty present value is shown as NaN, which for binary and multi-state
            ' objects matches the "Null" choice.
            Me.m_ComponentToEdit.Properties(BacnetIPSetObjectValueForm.ValuePropertyName).FastSetValue(If(String.IsNullOrEmpty(presentValue), Single.NaN, presentValue))
        End If
    End Sub

    ''' <summary>
    ''' The priority table check uses the form's Resource, while both writes go to the resource
    ''' parameter.
    ''' </summary>
    Public Sub WriteValueToNetwork(resource As IBacnetObjectInfoProvider, isForcingValue As Boolean)
        ' Check if there is a priority array
        Dim hasPriorityArray As Boolean = Me.Resource.HasPriorityTable(BacnetObjectPriorityTableCheckMethod.CheckObjectInstance)

        ' Get old priroty
        Dim oldPriorityProperty As ObjectProperty = m_ComponentToEdit.Properties(WritePriorityPropertyName)
        ' Picks the write priority in order of precedence. For example, SetPriority 0, a priority
        ' table and an editor value of 8 gives 8. Without a table it gives -1. SetPriority 5
        ' always gives 5.
        Dim newPriority As Integer = If(Me.SetPriority > 0, Me.SetPriority, If(hasPriorityArray, oldPriorityProperty.Value, -1))

        ' Update Out Of service
        Dim oosProperty As ObjectProperty = m_ComponentToEdit.Properties(OutOfServicePropertyName)
        ' A forced command overwrites the checkbox value, so HasChanged below reflects the forced
        ' state.
        Select Case Me.OutOfService
            Case OutOfServiceCommand.OutOfServiceTrue
                oosProperty.Value = True
            Case OutOfServiceCommand.OutOfServiceFalse
                oosProperty.Value = False
        End Select


        ' Write OOS
        If isForcingValue OrElse oosProperty.HasChanged Then
            ' The flag is written with -1 for the three trailing arguments, the same as the
            ' present value write except that no priority is passed.
            BacnetIPObjectPropertyHelper.WriteObjectProperty(resource, PropertyIdentifier.OutOfService, oosProperty.Value, -1, -1, -1)
        End If

        ' Write Value

        Dim presentValueProperty As ObjectProperty = m_ComponentToEdit.Properties(ValuePropertyName)
        ' Also writes when a fixed SetPriority differs from the editor's priority. For example,
        ' SetPriority 10 against a displayed 16 writes even if nothing was edited.
        If isForcingValue OrElse presentValueProperty.HasChanged OrElse oldPriorityProperty.HasChanged OrElse oldPriorityProperty.Value <> newPriority Then
            ' The edited Single is converted to the device representation for this object
            ' identifier before it is written.
            Dim presentValueToWrite = Braretix.Gpl.Model.Configuration.Bacnet.BacnetObjectPropertyHelper.GetPresentValueToWrite(Me.Resource.GetObjectIdentifier(), presentValueProperty.Value)
            m_Operationvalue = If(presentValueToWrite Is Nothing, "NaN", presentValueToWrite.ToString())
            BacnetIPObjectPropertyHelper.WriteObjectProperty(resource, PropertyIdentifier.PresentValue, presentValueToWrite, newPriority, -1, -1)
        End If
    End Sub

    Private Function GetDefaultNameToDisplay() As String
        Return Me.Resource.DisplayName
    End Function

#Region "read value from device "



    Private Function GetObjectUnit() As EngineeringUnits
        If Me.m_PropertyValuesFromDevice IsNot Nothing AndAlso Me.m_PropertyValuesFromDevice.ContainsKey(PropertyIdentifier.Units) Then
            ' The units entry read from the device is converted with CInt to the EngineeringUnits
            ' return type.
            Return CInt(Me.m_PropertyValuesFromDevice(PropertyIdentifier.Units))
        Else
            Return EngineeringUnits.NoUnits
        End If
    End Function

    Private Function GetBinaryStateTextList() As List(Of String)
        Dim result As New List(Of String)
        ' The device texts are used only when both are present and the inactive text is not
        ' Nothing. Otherwise the BinaryPV enum names are used.
        If Me.m_PropertyValuesFromDevice IsNot Nothing AndAlso
                Me.m_PropertyValuesFromDevice.ContainsKey(PropertyIdentifier.InactiveText) AndAlso
                Me.m_PropertyValuesFromDevice.ContainsKey(PropertyIdentifier.ActiveText) AndAlso
                Me.m_PropertyValuesFromDevice(PropertyIdentifier.InactiveText) IsNot Nothing Then
            result.AddRange({
                            CStr(Me.m_PropertyValuesFromDevice(PropertyIdentifier.InactiveText)),
                            CStr(Me.m_PropertyValuesFromDevice(PropertyIdentifier.ActiveText))
                        })
        Else
            result.AddRange({BinaryPV.Inactive.ToString(), BinaryPV.Active.ToString()})
        End If
        Return result
    End Function

    Private Function GetMultiStatesStateTextList() As List(Of String)
        Dim result As New List(Of String)
        If Me.m_PropertyValuesFromDevice IsNot Nothing AndAlso Me.m_PropertyValuesFromDevice.ContainsKey(PropertyIdentifier.StateText) Then
            ' Without StateText the list stays empty, so the value choices contain at most the
            ' "Null" entry.
            result.AddRange(DirectCast(Me.m_PropertyValuesFromDevice(PropertyIdentifier.StateText), IEnumerable))
        End If
        Return result
    End Function

#End Region

End Class
