' Reads and writes the present value and out-of-service flag of one BACnet point through a dialog.
' On load it picks an editor from the point's object type (binary, multistate, otherwise analog)
' and fills its choices. When the device is online, it reads the effective priority, value and
' out-of-service flag, saves each into a shared parameters object, and binds the editors to that
' object. Writes happen only through the public WriteValueToNetwork. It sends the out-of-service
' flag and the value at a chosen priority, using HasChanged on the same parameter properties to
' skip unchanged items unless forcing is asked for.
Imports Braretix.Network
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Network.Win
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Network.Data.Bacnet.Services
Imports Braretix.Gpl.Model.CustomEnumerations
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Network.Data.Units
Imports Braretix.Shared.Properties
Imports Braretix.Network.Data

Namespace UIPlatforms.Bacnet

Public Class BacnetObjectSetValueForm
    Inherits ObjectForm

    'Members
#Region "Members"
    Public Const DefaultFormName As String = "Set"

    ''' <summary>
    ''' Shared by the read, bind and write paths: the read methods fill it and call Save,
    ''' FlowLayoutPanel1 binds the editors to it, and the write methods take the user's choices back
    ''' out of it.
    ''' </summary>
    Private m_Parameters As New BacnetObjectSetValueParameters
    ''' <summary>
    ''' Dereferenced by ReadValueFromNetwork and every write method without a null check, so it must
    ''' be assigned before the form is shown.
    ''' </summary>
    Private m_Application As GplApplication
    ''' <summary>
    ''' Used by the Load handler without a check, so it must be assigned before ShowDialog; the
    ''' write methods use the resource passed to them instead.
    ''' </summary>
    Private m_ResourceToEdit As BacnetObjectResource
    Private m_FormName As String = DefaultFormName


#End Region

    Public Sub New()
        InitializeComponent()
        AddHandler Me.Load, AddressOf BacnetObjectSetValueForm_Load
    End Sub

#Region "Property Accessor"


    Public Property Application() As GplApplication
        Get
            Return Me.m_Application
        End Get
        Set(ByVal value As GplApplication)
            Me.m_Application = value
        End Set
    End Property

    Public Property Resource As BacnetObjectResource
        Get
            Return m_ResourceToEdit
        End Get
        Set(value As BacnetObjectResource)
            m_ResourceToEdit = value
        End Set
    End Property


    ' holds the name of the form, as seen in the title bar.
    ' Must be set before the call to ShowDialog
    Public Property FormName As String
        Get
            Return m_FormName
        End Get
        Set(value As String)
            m_FormName = value
        End Set
    End Property


    ''' <summary>
    ''' Zero means the priority editor decides; any other value overrides it in every write, e.g.
    ''' SetPriority 5 writes at 5 whatever the editor shows.
    ''' </summary>
    Private m_SetPriority As Integer = 0
    Public Property SetPriority As Integer
        Get
            Return m_SetPriority
        End Get
        Set(value As Integer)
            m_SetPriority = value
        End Set
    End Property

    ''' <summary>
    ''' With UseFormValue the user edits the flag; with either other command the editor is hidden
    ''' and WriteValueToNetwork overwrites the flag before writing.
    ''' </summary>
    Private m_OutOfService As OutOfServiceCommand = OutOfServiceCommand.UseFormValue
    Public Property OutOfService As OutOfServiceCommand
        Get
            Return m_OutOfService
        End Get
        Set(value As OutOfServiceCommand)
            m_OutOfService = value
            ' Only hides the editor; setting UseFormValue again later does not make it visible.
            If m_OutOfService <> OutOfServiceCommand.UseFormValue Then
                bpeOutOfService.Visible = False
            End If
        End Set
    End Property


#End Region

    'Methods
#Region "Methods"

    ''' <summary>
    ''' Shows the editor of the object's kind (binary, multistate, else analog) and the priority
    ''' row only for points with a priority table, reads the present values from the device and
    ''' binds the editors to them.
    ''' </summary>
    Private Sub BacnetObjectSetValueForm_Load(ByVal sender As Object, ByVal e As EventArgs)
        Me.Text = m_FormName

        Dim objectType As BacnetObjectType = m_ResourceToEdit.GetObjectType()
        epeBinary.ProgrammerVisible = (objectType = BacnetObjectType.Binary)
        epeMultiState.ProgrammerVisible = (objectType = BacnetObjectType.MultiState)
        ' Analog is the fallback, so any object type that is neither binary nor multistate gets
        ' the numeric editor.
        npeAnalog.ProgrammerVisible = Not (epeBinary.ProgrammerVisible OrElse epeMultiState.ProgrammerVisible)
        ' The same HasPriorityTable test decides whether a Null choice is offered and whether the
        ' priority is read from the device.
        npeWritePriority.ProgrammerVisible = m_ResourceToEdit.HasPriorityTable()

        ' The choices are built before the values are read, so the bound editors can match the
        ' read numbers against existing items.
        If epeBinary.ProgrammerVisible Then
            BuildBinaryUI()
        ElseIf epeMultiState.ProgrammerVisible Then
            BuildMultiStateUI()
        Else
            BuildAnalogUI()
        End If

        ' Reading happens before binding so the editors show the device's values; offline, the
        ' read is skipped and the parameters keep their initial values.
        ReadValueFromNetwork()
        FlowLayoutPanel1.ObjectToBind = m_Parameters
        ' Runs last because it depends on which rows were made visible above.
        AdjustFormHeight()
    End Sub

    Private Sub BuildAnalogUI()

        ' Without an ObjectUnit property SetBaseUnits is not called and the units display mode is
        ' left unchanged.
        If m_ResourceToEdit.Properties.Contains("ObjectUnit") Then
            ' The stored property value is cast to EngineeringUnits and looked up, so the analog
            ' parameter knows which units the device value is in.
            Dim unit As Unit = UnitsManager.GetUnit(CType(m_ResourceToEdit.Properties("ObjectUnit").Value, EngineeringUnits))
            Me.m_Parameters.AnalogValue.SetBaseUnits(unit)

            ' A point whose unit is NoUnits shows no unit name next to the number.
            If unit.Id <> EngineeringUnits.NoUnits Then
                npeAnalog.UnitsDisplayMode = UnitsDisplayMode.ShortName
            End If

        End If

    End Sub


    Private Sub BuildMultiStateUI()


        ' The Null choice carries NaN, which WriteMultiStateValue turns into a null write at the
        ' chosen priority.
        If m_ResourceToEdit.HasPriorityTable Then
            Dim customEnumNull As New CustomEnumItem
            customEnumNull.NumericValue = Double.NaN
            customEnumNull.MemberName = "Null"
            customEnumNull.DisplayMode = CustomEnumDisplayMode.CustomName
            epeMultiState.CustomEnumItems.Add(customEnumNull)
        End If

        ' The cast requires the resource to implement IEnumerationResource with a non-null
        ' Enumeration; members that are not FixedValueEnumerationMember are skipped, and numeric
        ' values are kept as configured.
        For Each member In CType(m_ResourceToEdit, IEnumerationResource).Enumeration.Members

            If TypeOf member Is FixedValueEnumerationMember Then
                Dim customEnumItem As New CustomEnumItem

                With CType(member, FixedValueEnumerationMember)
                    customEnumItem.NumericValue = .NumericValue
                    customEnumItem.MemberName = .TextValue
                End With
                customEnumItem.DisplayMode = CustomEnumDisplayMode.CustomName
                epeMultiState.CustomEnumItems.Add(customEnumItem)
            End If

        Next

    End Sub


    Private Sub BuildBinaryUI()

        ' Starts from an empty list so only the items built below are offered.
        epeBinary.CustomEnumItems.Clear()

        ' buld special item "Null"
        If Me.m_ResourceToEdit.HasPriorityTable Then
            Dim binaryCustomEnumNull As New CustomEnumItem
            binaryCustomEnumNull.CustomName = "Null"
            ' 15 is above 1, so WriteBinaryValue sends Nothing for this choice instead of casting
            ' it to BinaryPV.
            binaryCustomEnumNull.NumericValue = 15 'Null for a Bacnet point
            epeBinary.CustomEnumItems.Add(binaryCustomEnumNull)
        End If

        ' build items coming from cfg
        If TypeOf Me.m_ResourceToEdit Is IEnumerationResource AndAlso CType(Me.m_ResourceToEdit, IEnumerationResource).Enumeration IsNot Nothing Then
            For Each member In CType(m_ResourceToEdit, IEnumerationResource).Enumeration.Members
                If TypeOf member Is FixedValueEnumerationMember Then
                    Dim customEnumItem As New CustomEnumItem

                    With CType(member, FixedValueEnumerationMember)
                        ' index in binary point starts at 0
                        customEnumItem.NumericValue = .NumericValue - 1
                        customEnumItem.MemberName = .TextValue
                    End With
                    customEnumItem.DisplayMode = CustomEnumDisplayMode.CustomName
                    epeBinary.CustomEnumItems.Add(customEnumItem)
                End If
            Next

        Else
            ' else use default values 0 and 1

            Dim binaryCustomEnumInactive As New CustomEnumItem
            Dim binaryCustomEnumActive As New CustomEnumItem
            binaryCustomEnumInactive.CustomName = "Inactive"
            binaryCustomEnumInactive.NumericValue = 0 'Inactive for a Bacnet point
            binaryCustomEnumActive.CustomName = "Active"
            binaryCustomEnumActive.NumericValue = 1 'Active for a Bacnet point
            epeBinary.CustomEnumItems.Add(binaryCustomEnumInactive)
            epeBinary.CustomEnumItems.Add(binaryCustomEnumActive)

        End If

    End Sub
    ''' <summary>
    ''' The height is 90 plus 40 for each visible row, e.g. priority and out-of-service both visible
    ''' gives 90 + 40 + 40 = 170.
    ''' </summary>
    Private Sub AdjustFormHeight()

        Me.Height = 90
        If npeWritePriority.ProgrammerVisible Then
            Me.Height += 40
        End If
        If bpeOutOfService.ProgrammerVisible Then
            Me.Height += 40
        End If

    End Sub

    ''' <summary>
    ''' Nothing is written to the device here; closing with OK only reports the result to the
    ''' caller.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        'Disable if at least one text box is in error
        If Me.IsInError Then Return
        Me.DialogResult = Windows.Forms.DialogResult.OK

        Me.Close()

    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub


    Private Sub ReadValueFromNetwork()
        ' When offline, no value or flag is read or saved.
        If Not m_Application.DevicePlatform.DeviceIsOnline Then Return

        If m_ResourceToEdit.HasPriorityTable() Then

            'Get the priority
            Dim priorityArray As PriorityArray = m_Application.DevicePlatform.Device.GetService(Of IBacnetService).ReadObjectProperty(m_ResourceToEdit.GetObjectIdentifier(), PropertyIdentifier.PriorityArray, GetType(PriorityArray))
            ' The effective priority is taken from the point's priority array read just above.
            Dim iPriority = priorityArray.GetEffectivePriority()

            ' The device's priority is saved first, then the editor is given that priority, or 14
            ' when the effective priority is 0 or less, e.g. an effective priority of 0 shows 14.
            m_Parameters.WritePriority.Value = iPriority
            m_Parameters.WritePriority.Save()

            m_Parameters.WritePriority.Value = IIf(iPriority > 0, iPriority, 14)

        End If

        ' value
        If epeBinary.ProgrammerVisible Then
            ReadBinaryValue()
            m_Parameters.BinaryValue.Save()

        ElseIf npeAnalog.ProgrammerVisible Then
            ReadAnalogValue()
            m_Parameters.AnalogValue.Save()

        Else
            ReadMultiStateValue()
            m_Parameters.MultiStateValue.Save()
        End If


    End Sub

    Private Sub ReadBinaryValue()

        Dim bacnetService As IBacnetService = m_Application.DevicePlatform.Device.GetService(Of IBacnetService)
        Dim objectIdentifier As ObjectIdentifier = m_ResourceToEdit.GetObjectIdentifier()
        ' The present value is read as the editor's value type and stored as an integer that
        ' matches the item numbers built in BuildBinaryUI.
        Dim binaryValue As BinaryPV = bacnetService.ReadObjectProperty(objectIdentifier, PropertyIdentifier.PresentValue, m_Parameters.BinaryValue.ValueType)
        ' Every value kind also reads OutOfService, so the flag editor always starts from the
        ' device state.
        Dim isOutOfService As Boolean = bacnetService.ReadObjectProperty(objectIdentifier, PropertyIdentifier.OutOfService, GetType(Boolean))
        m_Parameters.BinaryValue.Value = CInt(binaryValue)
        m_Parameters.BinaryValue.Save()
        m_Parameters.OutOfService.Value = isOutOfService
        m_Parameters.OutOfService.Save()

    End Sub


    Private Sub ReadAnalogValue()

        Dim bacnetService As IBacnetService = m_Application.DevicePlatform.Device.GetService(Of IBacnetService)
        Dim objectIdentifier As ObjectIdentifier = m_ResourceToEdit.GetObjectIdentifier()
        ' The analog reading is stored as read; the conversion to base units happens only when
        ' writing.
        Dim analogValue As Single = bacnetService.ReadObjectProperty(objectIdentifier, PropertyIdentifier.PresentValue, m_Parameters.AnalogValue.ValueType)
        Dim isOutOfService As Boolean = bacnetService.ReadObjectProperty(objectIdentifier, PropertyIdentifier.OutOfService, GetType(Boolean))

        ' save low level info
        m_Parameters.AnalogValue.Value = analogValue
        m_Parameters.AnalogValue.Save()
        m_Parameters.OutOfService.Value = isOutOfService
        m_Parameters.OutOfService.Save()


    End Sub


    Private Sub ReadMultiStateValue()

        Dim bacnetService As IBacnetService = m_Application.DevicePlatform.Device.GetService(Of IBacnetService)
        Dim objectIdentifier As ObjectIdentifier = m_ResourceToEdit.GetObjectIdentifier()
        ' The read value is stored as an integer matching the NumericValue of the multistate
        ' items.
        Dim multistateValue As BinaryPV = bacnetService.ReadObjectProperty(objectIdentifier, PropertyIdentifier.PresentValue, m_Parameters.MultiStateValue.ValueType)
        Dim isOutOfService As Boolean = bacnetService.ReadObjectProperty(objectIdentifier, PropertyIdentifier.OutOfService, GetType(Boolean))

        ' save low level info
        m_Parameters.MultiStateValue.Value = CInt(multistateValue)
        m_Parameters.MultiStateValue.Save()
        m_Parameters.OutOfService.Value = isOutOfService
        m_Parameters.OutOfService.Save()


    End Sub
    ''' <summary>
    ''' With forcingValue true both the flag and the value are written even if nothing changed; in
    ''' each branch the flag is written before the present value.
    ''' </summary>
    Public Sub WriteValueToNetwork(ByVal resource As BacnetObjectResource, ByVal forcingValue As Boolean)

        ' UseFormValue matches neither case, so the user's edited flag is kept.
        Select Case OutOfService
            Case OutOfServiceCommand.OutOfServiceTrue
                m_Parameters.OutOfService.Value = True
            Case OutOfServiceCommand.OutOfServiceFalse
                m_Parameters.OutOfService.Value = False
        End Select


        ' Picks the write method from the visible editor, mirroring the choice made in Load.
        If epeBinary.ProgrammerVisible Then
            WriteBinaryValue(resource, forcingValue)
        ElseIf npeAnalog.ProgrammerVisible Then
            WriteAnalogValue(resource, forcingValue)
        Else
            ' multistate etc
            WriteMultiStateValue(resource, forcingValue)
        End If

    End Sub
    Private Sub WriteBinaryValue(ByVal resource As BacnetObjectResource, ByVal isForcingValue As Boolean)
        Dim bacnetService As IBacnetService = m_Application.DevicePlatform.Device.GetService(Of IBacnetService)
        Dim objectIdentifier As ObjectIdentifier = resource.GetObjectIdentifier


        ' write in oos
        If isForcingValue OrElse m_Parameters.OutOfService.HasChanged Then
            ' The priority is SetPriority when non-zero, otherwise the editor's WritePriority;
            ' e.g. SetPriority 0 and editor 8 writes at 8.
            bacnetService.WriteObjectProperty(objectIdentifier, PropertyIdentifier.OutOfService, m_Parameters.OutOfService.Value, IIf(Me.SetPriority = 0, m_Parameters.WritePriority.Value, Me.SetPriority), -1, -1)
        End If

        ' With SetPriority 0 and an editor priority of 8, 8 differs from 0, so the value is
        ' written even when neither the value nor the priority changed.
        If isForcingValue OrElse m_Parameters.BinaryValue.HasChanged OrElse m_Parameters.WritePriority.HasChanged OrElse (m_Parameters.WritePriority.Value <> Me.SetPriority) Then
            ' Values above 1, such as 15 from the Null item, are written as Nothing; 0 and 1 are
            ' cast to BinaryPV.
            If m_Parameters.BinaryValue.Value > 1 Then
                bacnetService.WriteObjectProperty(objectIdentifier, PropertyIdentifier.PresentValue, Nothing, IIf(Me.SetPriority = 0, m_Parameters.WritePriority.Value, Me.SetPriority), -1, -1)
            Else
                bacnetService.WriteObjectProperty(objectIdentifier, PropertyIdentifier.PresentValue, CType(m_Parameters.BinaryValue.Value, BinaryPV), IIf(Me.SetPriority = 0, m_Parameters.WritePriority.Value, Me.SetPriority), -1, -1)
            End If
        End If

    End Sub

    Private Sub WriteAnalogValue(ByVal resource As BacnetObjectResource, ByVal isForcingValue As Boolean)

        Dim bacnetService As IBacnetService = m_Application.DevicePlatform.Device.GetService(Of IBacnetService)
        Dim objectIdentifier As ObjectIdentifier = resource.GetObjectIdentifier
        Dim newValue As Single

        ' write in oos
        If isForcingValue OrElse m_Parameters.OutOfService.HasChanged Then
            bacnetService.WriteObjectProperty(objectIdentifier, PropertyIdentifier.OutOfService, m_Parameters.OutOfService.Value, IIf(Me.SetPriority = 0, m_Parameters.WritePriority.Value, Me.SetPriority), -1, -1)
        End If

        If isForcingValue OrElse m_Parameters.AnalogValue.HasChanged OrElse m_Parameters.WritePriority.HasChanged() OrElse (m_Parameters.WritePriority.Value <> Me.SetPriority) Then
            ' NaN is written as a null only when the point has a priority table; otherwise it goes
            ' through the base-unit conversion like any other value.
            If resource.HasPriorityTable AndAlso Single.IsNaN(m_Parameters.AnalogValue.Value) Then
                bacnetService.WriteObjectProperty(objectIdentifier, PropertyIdentifier.PresentValue, Nothing, IIf(Me.SetPriority = 0, m_Parameters.WritePriority.Value, Me.SetPriority), -1, -1)

            Else
                ' convert from low level value to BACnet base unit
                newValue = CType(m_Parameters.AnalogValue.BaseValue, Single)
                bacnetService.WriteObjectProperty(objectIdentifier, PropertyIdentifier.PresentValue, newValue, IIf(Me.SetPriority = 0, m_Parameters.WritePriority.Value, Me.SetPriority), -1, -1)
            End If
        End If

    End Sub

    Private Sub WriteMultiStateValue(ByVal resource As BacnetObjectResource, ByVal isForcingValue As Boolean)
        Dim bacnetService As IBacnetService = m_Application.DevicePlatform.Device.GetService(Of IBacnetService)
        Dim objectIdentifier As ObjectIdentifier = resource.GetObjectIdentifier


        ' write in oos
        If isForcingValue OrElse m_Parameters.OutOfService.HasChanged Then
            bacnetService.WriteObjectProperty(objectIdentifier, PropertyIdentifier.OutOfService, m_Parameters.OutOfService.Value, IIf(Me.SetPriority = 0, m_Parameters.WritePriority.Value, Me.SetPriority), -1, -1)
        End If

        If isForcingValue OrElse m_Parameters.MultiStateValue.HasChanged OrElse m_Parameters.WritePriority.HasChanged() OrElse (m_Parameters.WritePriority.Value <> Me.SetPriority) Then
            ' write value
            If Single.IsNaN(m_Parameters.MultiStateValue.Value) Then
                bacnetService.WriteObjectProperty(objectIdentifier, PropertyIdentifier.PresentValue, Nothing, IIf(Me.SetPriority = 0, m_Parameters.WritePriority.Value, Me.SetPriority), -1, -1)
            Else
                ' Any other state number is cast to UInteger before writing.
                bacnetService.WriteObjectProperty(objectIdentifier, PropertyIdentifier.PresentValue, CType(m_Parameters.MultiStateValue.Value, UInteger), IIf(Me.SetPriority = 0, m_Parameters.WritePriority.Value, Me.SetPriority), -1, -1)
            End If

        End If

    End Sub

#End Region

#Region "inner class"
    ' parameters object wich store all values changed on thr UI and send 
    ' it to the object the BacnetobjectsetvalueForm. 

    Public Class BacnetObjectSetValueParameters

        ''' <summary>
        ''' Each property is created with this object as owner and a name equal to its property
        ''' name; WritePriority alone passes Nothing as a third argument, and AnalogValue is a
        ''' 32-bit real scalar that carries units.
        ''' </summary>
        Private m_WritePriority As GenericBacnetProperty(Of Integer) = New GenericBacnetProperty(Of Integer)(Me, "WritePriority", Nothing)
        Private m_AnalogValue As ScalarWithUnitsProperty = New ScalarWithUnitsProperty(Me, "AnalogValue", ScalarPropertyType.Real32Bits)
        Private m_BinaryValue As GenericBacnetProperty(Of Integer) = New GenericBacnetProperty(Of Integer)(Me, "BinaryValue")
        Private m_MultiStateValue As GenericBacnetProperty(Of Single) = New GenericBacnetProperty(Of Single)(Me, "MultiStateValue")
        Private m_OutOfService As GenericBacnetProperty(Of Boolean) = New GenericBacnetProperty(Of Boolean)(Me, "OutOfService")


        ReadOnly Property WritePriority As GenericBacnetProperty(Of Integer)
            Get
                Return m_WritePriority
            End Get
        End Property
        ReadOnly Property AnalogValue As ScalarWithUnitsProperty

            Get
                Return m_AnalogValue

            End Get

        End Property
        ReadOnly Property BinaryValue As GenericBacnetProperty(Of Integer)
            Get
                Return m_BinaryValue
            End Get
        End Property

        ReadOnly Property MultiStateValue As GenericBacnetProperty(Of Single)
            Get
                Return m_MultiStateValue
            End Get
        End Property
        ReadOnly Property OutOfService As GenericBacnetProperty(Of Boolean)
            Get
                Return m_OutOfService
            End Get
        End Property
    End Class

#End Region

End Class

End Namespace
