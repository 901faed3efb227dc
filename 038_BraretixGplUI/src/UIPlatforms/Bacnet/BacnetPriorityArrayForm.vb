' A dialog that shows, edits and writes the BACnet priority array and present value of one object
' resource on the online device. On load, one Single property per CommandPriority is built on an
' in-memory Component, filled from the device and then turned into editors by DynamicUIBuilder.
' Properties are looked up by their display name, so GetDisplayName must return the same key when
' they are created, read and written. Only properties whose values changed are written, each at
' its own priority, and Write then reads the values back.
Imports System.ComponentModel
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Network.Data.Bacnet.Services
Imports Braretix.Network.Data.Utils
Imports Braretix.Network.Win.UIGeneration
Imports Braretix.Network.Win
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Runtime


Namespace UIPlatforms.Bacnet
    Public Class BacnetPriorityArrayForm
        Inherits ObjectForm

        Public Const DefaultFormName As String = ""

        ''' <summary>
        ''' This text is put in front of the window title on load, so it must be set before the form
        ''' is shown.
        ''' </summary>
        Private m_FormName As String = DefaultFormName

        Public Property Application As GplApplication

        Public Property Resource() As BacnetObjectResource

        Public Property FormName() As String
            Get
                Return m_FormName
            End Get
            Set(ByVal value As String)
                m_FormName = value
            End Set
        End Property

        Private m_Component As Braretix.Shared.Properties.Component
        Private ReadOnly Property Component() As Braretix.Shared.Properties.Component
            Get
                Return m_Component
            End Get
        End Property

        ''' <summary>
        ''' The order matters: ReadValueFromNetwork needs the Component's properties to exist, and
        ''' BuildUI creates editors for a Component that already holds the values read from the
        ''' device.
        ''' </summary>
        Private Sub BacnetObjectSetValueForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load

            Text = $"{FormName} {Resource.GetDefaultNameToDisplay()} Priority Array Values"

            btnRead.Image = GplApplication.GetResourceImage("RepeatHS")

            CreateComponentToEdit()

            ReadValueFromNetwork()

            BuildUI()

        End Sub

        ''' <summary>
        ''' Builds one property per CommandPriority value, keyed by its display name. Binary and
        ''' multi-state objects get a drop-down of their states, and other object types get a plain
        ''' numeric editor.
        ''' </summary>
        Private Sub CreateComponentToEdit()

            m_Component = New Braretix.Shared.Properties.Component

            ' The component's Name property is hidden, so only the priority rows appear in the
            ' generated UI.
            Component.Name.AddAttribute(New BrowsableAttribute(False))

            For Each priority As CommandPriority In [Enum].GetValues(GetType(CommandPriority))

                Dim p As ObjectProperty = New GenericProperty(Of Single)(Component, GetDisplayName(priority))

                Select Case Resource.GetObjectType()
                    Case BacnetObjectType.Binary
                        p.AddAttribute(New CustomEnumProviderAttribute(Function() GetBinaryMembers()))

                    Case BacnetObjectType.MultiState
                        p.AddAttribute(New CustomEnumProviderAttribute(Function() GetMultiStateMembers()))

                End Select

                Component.AddProperty(p)

            Next

            ' The ManualLifeSafety row and the "Present value" row (CommandPriority.Invalid) are
            ' made read-only, so the user cannot edit them and WriteValueToNetwork does not write
            ' them.
            Component.Properties.Item(GetDisplayName(CommandPriority.ManualLifeSafety)).AddAttribute(New OperationalAttribute(False, PropertyOperationState.ReadOnly))
            Component.Properties.Item(GetDisplayName(CommandPriority.Invalid)).AddAttribute(New OperationalAttribute(False, PropertyOperationState.ReadOnly))

        End Sub

        Private Sub BuildUI()

            Dim builder As New DynamicUIBuilder With {.RootControlBackColor = BackColor}

            AddHandler builder.EditorCreator.EditorCreated, AddressOf OnEditorCreated

            DirectCast(builder.PropertyContainerBuilder, TablePropertyContainerUIBuilder).EditorsSpacing = 4

            builder.BuildUI(pnlDynamicUI, Me.Component)

            ' The form is sized to the generated root control, which is the first child of
            ' pnlDynamicUI, plus the height of the button panel.
            ClientSize = New Size(pnlDynamicUI.Controls(0).PreferredSize.Width, pnlDynamicUI.Controls(0).PreferredSize.Height + pnlButtons.Height)

            ' The content is centred horizontally with a left padding. For example, a Width of 400
            ' and a preferred width of 300 give a padding of (400 - 300) \ 2 = 50.
            pnbase.Padding = New Padding((Width - pnlDynamicUI.Controls(0).PreferredSize.Width) \ 2, 0, 0, 0)

        End Sub

        Private Sub OnEditorCreated(ByVal sender As Object, ByVal e As EditorCreatedEventArgs)

            ' An empty numeric editor writes Nothing rather than an empty string, so the user can
            ' clear a priority slot.
            If TypeOf e.Editor Is NumericPropertyEditor Then
                DirectCast(e.Editor, NumericPropertyEditor).WriteEmptyStringAsNull = True
            End If

        End Sub

        ''' <summary>
        ''' Returns the key and label for a priority: "Present value" for Invalid, otherwise the
        ''' enum field's Description, with the enum name as the fallback.
        ''' </summary>
        Private Function GetDisplayName(ByVal value As CommandPriority) As String

            If value = CommandPriority.Invalid Then
                Return "Present value"
            End If

            Dim field As Reflection.FieldInfo = value.[GetType]().GetField(value.ToString())

            If field Is Nothing Then
                Return value.ToString()
            End If

            Dim descAttribute As DescriptionAttribute = DirectCast(Attribute.GetCustomAttribute(field, GetType(DescriptionAttribute)), DescriptionAttribute)
            Return If(descAttribute IsNot Nothing, descAttribute.Description, value.ToString())

        End Function

        ''' <summary>
        ''' After a write, the values are read back so the form shows what the device now holds and
        ''' the changed state is reset.
        ''' </summary>
        Private Sub btnWrite_Click(sender As Object, e As EventArgs) Handles btnWrite.Click
            If IsInError Then
                Return
            End If

            WriteValueToNetwork()

            ReadValueFromNetwork()
        End Sub

        Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnCabcel.Click
            DialogResult = DialogResult.Cancel
            Close()
        End Sub

        Private Sub btnRead_Click(sender As Object, e As EventArgs) Handles btnRead.Click
            ReadValueFromNetwork()
        End Sub

        Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
            If IsInError Then
                Exit Sub
            End If

            WriteValueToNetwork()

            DialogResult = DialogResult.OK

            Close()

        End Sub


        ''' <summary>
        ''' Nothing happens when the device is offline or the resource has no priority table, and
        ''' the properties keep their current values.
        ''' </summary>
        Private Sub ReadValueFromNetwork()

            If Not Application.DevicePlatform.DeviceIsOnline OrElse Not Resource.HasPriorityTable() Then
                Return
            End If

            Dim props As New List(Of PropertyIdentifier) From {
                PropertyIdentifier.PriorityArray,
                PropertyIdentifier.PresentValue
            }

            Dim helper As ReadPropertyHelper = Application.DevicePlatform.Device.GetService(Of IBacnetService)().CreateReadPropertyHelper()

            ' With this mode, a failure on either property throws, so the code below can assume
            ' both entries are present whenever lst is set.
            helper.ThrowErrorMode = ReadPropertyErrorMode.ThrowIfAnyFailed

            Dim lst As Dictionary(Of PropertyIdentifier, Object) = Nothing

            Try

                lst = helper.ReadObjectProperties(Resource.GetObjectIdentifier(), props.ToArray())

            Catch pe As ReadPropertyException

                ' After a failed read, the resource is configured on the device and there is a
                ' one-second wait before a single retry. If the retry also fails, the error is
                ' only logged.
                Try

                    Resource.ConfigureDevice(Application.DevicePlatform)

                    Threading.Thread.Sleep(1000)

                    lst = helper.ReadObjectProperties(Resource.GetObjectIdentifier(), props.ToArray())

                Catch e As Exception

                    ErrorManager.LogError(e)

                End Try

            Catch ex As Exception

                ErrorManager.LogError(ex)

            End Try


            ' A read that failed in every attempt leaves lst as Nothing, and the form then keeps
            ' its previous values.
            If lst Is Nothing Then
                Return
            End If

            Dim priorityArrayValue As PriorityArray = DirectCast(lst(PropertyIdentifier.PriorityArray), PriorityArray)

            Dim presentValue As Object = Nothing

            For Each priority As CommandPriority In [Enum].GetValues(GetType(CommandPriority))

                Dim prop As ObjectProperty = Component.Properties.Item(GetDisplayName(priority))

                ' Priorities above Invalid read slot CInt(priority) - 1 of the array, so a
                ' priority with value 8 reads index 7. Invalid takes the object's PresentValue
                ' instead.
                presentValue = If(priority > CommandPriority.Invalid, DirectCast(priorityArrayValue.Priorities, PowerList(Of PriorityValue))(CInt(priority) - 1).EffectiveValue(), DirectCast(lst.Item(PropertyIdentifier.PresentValue), Object))

                ' A Nothing or empty value becomes NaN, which is also the value of the "Null"
                ' entry in the state lists.
                prop.FastSetValue(If([String].IsNullOrEmpty(CStr(presentValue)), Single.NaN, presentValue))

                ' Save commits the read value on the property, and WriteValueToNetwork later
                ' checks that value through HasChanged.
                prop.Save()

            Next

        End Sub

        ''' <summary>
        ''' Only edited properties are written. Each one is written to PresentValue, with the
        ''' command priority equal to the enum value of its row.
        ''' </summary>
        Private Sub WriteValueToNetwork()

            Dim objectId As ObjectIdentifier = Resource.GetObjectIdentifier()

            Dim service As IBacnetService = Application.DevicePlatform.Device.GetService(Of IBacnetService)()

            For Each priority As CommandPriority In [Enum].GetValues(GetType(CommandPriority))

                Dim prop As ObjectProperty = Component.Properties.Item(GetDisplayName(priority))

                If prop.HasChanged Then
                    service.WriteObjectProperty(objectId, PropertyIdentifier.PresentValue, BacnetObjectPropertyHelper.GetPresentValueToWrite(Resource.GetObjectIdentifier(), prop.Value), CInt(priority), -1, -1)
                End If

            Next

        End Sub

        ''' <summary>
        ''' The list starts with the "Null" entry (NaN), followed by the binary states numbered from
        ''' 0. For example, states {"Off","On"} give Null, 0 = Off and 1 = On.
        ''' </summary>
        Private Function GetBinaryMembers() As List(Of PropertyEnumMember)

            Dim lst As New List(Of PropertyEnumMember)

            Dim i As Integer = 0

            lst.Add(New PropertyEnumMember(Double.NaN, "Null"))


            Dim states As List(Of String) = EnumStatesHelper.GetBinaryStatesFromFormat(Resource.ResourceFormat, Application.ProjectManager.Project)

            For Each s As String In states
                lst.Add(New PropertyEnumMember(i, s))
                i += 1
            Next

            Return lst
        End Function

        ''' <summary>
        ''' The list starts with the "Null" entry (NaN), followed by the multi-state values numbered
        ''' from 1. For example, {"Low","High"} give Null, 1 = Low and 2 = High.
        ''' </summary>
        Private Function GetMultiStateMembers() As List(Of PropertyEnumMember)

            Dim lst As New List(Of PropertyEnumMember)
            Dim i As Integer = 1

            lst.Add(New PropertyEnumMember(Double.NaN, "Null"))


            Dim states As List(Of String) = EnumStatesHelper.GetStatesFromFormat(Resource.ResourceFormat, Application.ProjectManager.Project)

            For Each s As String In states
                lst.Add(New PropertyEnumMember(i, s))
                i += 1
            Next

            Return lst
        End Function


    End Class

End Namespace
