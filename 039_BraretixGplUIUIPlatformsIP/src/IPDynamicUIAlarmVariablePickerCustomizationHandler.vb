' Adds a variable picker next to the editors of an IP alarm's three event message texts and an
' email recipient's subject and body. CanCustomizePropertyEditor decides which properties qualify,
' and CustomizePropertyEditor chooses the object type the picker is given before adding the picker
' as an extra control.
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Shared.Properties
Imports Braretix.Network.Win
Imports Braretix.Network.Win.ObjectTree
Imports Braretix.Network.Data.Bacnet

''' <summary>
''' This customization handler manually inserts a variable picker for editing the text content of alarms and recipient subject/body.
''' </summary>
Public Class IPDynamicUIAlarmVariablePickerCustomizationHandler
    Inherits DynamicUICustomizationHandler

    Public Sub New(ByVal dynamicUIControl As PropertyContainerDynamicUI)
        MyBase.New(dynamicUIControl)
    End Sub

    Public Overrides ReadOnly Property CustomizesPropertyEditors As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides Function CanCustomizePropertyEditor(ByVal prop As ObjectProperty, ByVal editor As PropertyEditor) As Boolean
        ' Select Case True runs the first Case whose type test holds; the property must be one of
        ' the owner's own text properties, so other properties of an alarm or recipient are
        ' refused.
        Select Case True
            Case TypeOf prop.Owner Is BacnetIPAlarm
                Return {DirectCast(prop.Owner, BacnetIPAlarm).ToNormalEventMessageTextConfig,
                        DirectCast(prop.Owner, BacnetIPAlarm).ToFaultEventMessageTextConfig,
                        DirectCast(prop.Owner, BacnetIPAlarm).ToOffNormalEventMessageTextConfig}.Contains(prop)
            Case TypeOf prop.Owner Is BacnetIPEmailRecipient
                Return {DirectCast(prop.Owner, BacnetIPEmailRecipient).Subject,
                        DirectCast(prop.Owner, BacnetIPEmailRecipient).Body}.Contains(prop)
            Case Else
                Return False
        End Select
    End Function

    Public Overrides Sub CustomizePropertyEditor(ByVal prop As ObjectProperty, ByVal editor As PropertyEditor)
        If NotifyPropertyEditorCustomizing(prop, editor) Then
            ' For an alarm, the type comes from its resource when that is a
            ' BacnetIPObjectResource; with no resource the value stays at its default. Recipients
            ' always use the notification class type.
            Dim objType As ObjectType = Nothing

            Select Case True
                Case TypeOf prop.Owner Is BacnetIPAlarm
                    Dim ro = DirectCast(DirectCast(prop.Owner, BacnetIPAlarm).Resource, BacnetIPObjectResource)

                    If ro IsNot Nothing Then
                        objType = ro.ObjectType
                    End If

                Case TypeOf prop.Owner Is BacnetIPEmailRecipient
                    objType = ObjectType.NotificationClass
            End Select

            ' Insert the variable picker
            Dim varPicker As New BacnetIPAlarmMessageVariablePicker(editor, objType)
            editor.ExtraControls.Add(varPicker)
        End If
    End Sub

End Class
