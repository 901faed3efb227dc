' Rebuilds the dynamic UI whenever a SimpleVariable's value type actually changes, and adjusts its
' Value and unit editors. Any of the four accepted properties (SimpleValueType, Value, SiUnit,
' UsUnit) causes the owning variable to be registered once. Registration hooks the variable's
' SimpleValueType.ValueChanged event. A HashSet tracks registered variables so each hook is added
' once and removed on Dispose.
Imports Braretix.Gpl.Model.Configuration.Variables
Imports Braretix.Shared.Properties
Imports Braretix.Network.Win
Imports Braretix.Network.Win.ObjectTree

Namespace UIPlatforms.Common.Configuration
    ''' <summary>
    ''' Customization handler that will trigger a rebuild of <see cref="SimpleVariable"/> variables UI when
    ''' <see cref="SimpleVariable.SimpleValueType"/> value changes
    ''' </summary>
    Public Class CommonDynamicUISimpleVariableCustomizationHandler
        Inherits DynamicUICustomizationHandler

        ''' <summary>
        ''' Guarantees one ValueChanged subscription per variable, however many of its editors are
        ''' customized.
        ''' </summary>
        Private m_RegisteredVariables As HashSet(Of SimpleVariable)

        Public Overrides ReadOnly Property CustomizesPropertyEditors As Boolean
            Get
                Return True
            End Get
        End Property

        Public Sub New(dynamicUIControl As PropertyContainerDynamicUI)
            MyBase.New(dynamicUIControl)

            m_RegisteredVariables = New HashSet(Of SimpleVariable)
        End Sub

        Public Overrides Sub Dispose()
            ' Iterates over a copy, because UnregisterVariableHandlers removes items from the set
            ' during the loop.
            For Each variable As SimpleVariable In m_RegisteredVariables.ToList()
                UnregisterVariableHandlers(variable)
            Next

            MyBase.Dispose()
        End Sub

        Public Overrides Function CanCustomizePropertyEditor(prop As ObjectProperty, editor As PropertyEditor) As Boolean
            If TypeOf (prop.Owner) IsNot SimpleVariable Then Return False

            Dim variable As SimpleVariable = prop.Owner

            ' VB cases do not fall through: an empty matching Case leaves the Select and reaches
            ' Return True. For example, prop Is variable.SiUnit gives True, while any other
            ' property of the variable gives False.
            Select Case True
                Case prop Is variable.SimpleValueType
                Case prop Is variable.Value
                Case prop Is variable.SiUnit
                Case prop Is variable.UsUnit
                Case Else
                    Return False
            End Select

            Return True

        End Function

        Public Overrides Sub CustomizePropertyEditor(prop As ObjectProperty, editor As PropertyEditor)
            Dim variable As SimpleVariable = TryCast(prop.Owner, SimpleVariable)
            If variable IsNot Nothing Then
                ' Runs for every accepted property, and the HashSet check prevents duplicate
                ' hooks.
                RegisterVariableHandlers(variable)

                Select Case True
                    Case prop Is variable.Value
                        CustomizeValueEditor(prop, editor)

                    Case prop Is variable.SiUnit
                        ' Unit id is capped at 500 for both SI and US unit editors.
                        CType(editor, UnitPropertyEditor).MaximumUnitIdValue = 500

                    Case prop Is variable.UsUnit
                        CType(editor, UnitPropertyEditor).MaximumUnitIdValue = 500
                End Select
            End If
        End Sub

        Private Sub CustomizeValueEditor(prop As ObjectProperty, editor As PropertyEditor)
            ' The editor's PropertyName is set to "Value" regardless of the property's own name.
            editor.PropertyName = "Value"
        End Sub

#Region "Private"

        Private Sub RegisterVariableHandlers(variable As SimpleVariable)
            If Not m_RegisteredVariables.Contains(variable) Then
                AddHandler variable.SimpleValueType.ValueChanged, AddressOf OnValueTypeChanged

                m_RegisteredVariables.Add(variable)
            End If
        End Sub

        Private Sub UnregisterVariableHandlers(variable As SimpleVariable)
            If m_RegisteredVariables.Contains(variable) Then
                RemoveHandler variable.SimpleValueType.ValueChanged, AddressOf OnValueTypeChanged

                m_RegisteredVariables.Remove(variable)
            End If
        End Sub

        Private Sub OnValueTypeChanged(sender As Object, e As PropertyValueChangedEventArgs)
            ' Acts only when the root event's property is its owner's SimpleValueType, so events
            ' from other properties are ignored.
            If TypeOf (e.RootEvent.Property.Owner) Is SimpleVariable AndAlso e.RootEvent.Property Is CType(e.RootEvent.Property.Owner, SimpleVariable).SimpleValueType Then
                ' Skips the rebuild when the event fired without a real value change.
                If e.RootEvent.ValueChanged Then
                    'Rebuild UI
                    RebuildUI()
                End If

            End If
        End Sub

        Private Sub RebuildUI()
            ' The rebuild is asynchronous; this handler does not wait for it to finish.
            DynamicUIControl.BuildUIAsync()
        End Sub

#End Region

    End Class
End Namespace
