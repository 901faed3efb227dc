' Suspends layout and queues a resume whenever a PowerList(Of T) shown in the UI is about to
' insert or remove an element. CanCustomizePropertyEditor accepts a property only if its current
' value is a PowerList and it has not been registered yet. CustomizePropertyEditor then attaches
' handlers to the list's Inserting and Removing events through reflection. It stores the returned
' delegates and the list instance in a RegisteredProperty, keyed by the property. Dispose uses
' those stored values to detach the handlers and then empties the dictionary.
Imports Braretix.Shared.Tools
Imports Braretix.Shared.Properties
Imports Braretix.Network.Win
Imports Braretix.Network.Win.ObjectTree
Imports Braretix.Shared.Collections

Namespace UIPlatforms.Common.Configuration

    ''' <summary>
    ''' Handler that will trigger UI rebuild when member of the <see cref="PowerList(Of T)"/> is changing
    ''' This handler will only handle properties which value inherit from the <see cref="PowerList(Of T)"/> class,
    ''' though it can be inherited
    ''' </summary>
    Public Class CommonDynamicUIPowerListMemberChangingCustomizationHandler
        Inherits DynamicUICustomizationHandler

        ''' <summary>
        ''' Holds one entry per ObjectProperty. Each entry keeps the list instance its handlers were
        ''' attached to.
        ''' </summary>
        Private m_RegisteredProperties As Dictionary(Of ObjectProperty, RegisteredProperty)

        Private ReadOnly Property RegisteredProperties As Dictionary(Of ObjectProperty, RegisteredProperty)
            Get
                Return m_RegisteredProperties
            End Get
        End Property

        Public Overrides ReadOnly Property CustomizesPropertyEditors As Boolean
            Get
                Return True
            End Get
        End Property

        Public Sub New(dynamicUIControl As PropertyContainerDynamicUI)
            MyBase.New(dynamicUIControl)

            m_RegisteredProperties = New Dictionary(Of ObjectProperty, RegisteredProperty)
        End Sub

        Public Overrides Function CanCustomizePropertyEditor(prop As [Shared].Properties.ObjectProperty, editor As PropertyEditor) As Boolean
            ' The ContainsKey test keeps Dictionary.Add in RegisterListHandlers from throwing on a
            ' duplicate key.
            Return IsPropertyInheritedFromPowerList(prop) AndAlso Not RegisteredProperties.ContainsKey(prop)
        End Function

        Private Function IsPropertyInheritedFromPowerList(prop As ObjectProperty) As Boolean
            ' A Nothing value is rejected before GetType is called. The comparison uses the open
            ' generic definition, so a list of any element type qualifies.
            Return prop.Value IsNot Nothing AndAlso ReflectionTools.IsTypeOf(prop.Value.GetType, GetType(PowerList(Of )))
        End Function

        Public Overrides Sub CustomizePropertyEditor(prop As [Shared].Properties.ObjectProperty, editor As PropertyEditor)
            RegisterListHandlers(prop)
        End Sub

        ''' <summary>
        ''' AddGenericHandler passes this method's name as a string, so renaming the method requires
        ''' changing that string too.
        ''' </summary>
        Protected Sub OnCollectionElementChanging(sender As Object, e As EventArgs)
            If DynamicUIControl IsNot Nothing Then
                If DynamicUIControl.LayoutLogic IsNot Nothing Then
                    ' If a resume is already queued, nothing happens, so a burst of inserts or
                    ' removes gives one suspend and one queued resume instead of one per element.
                    If Not DynamicUIControl.LayoutLogic.IsResumeQueuing Then
                        DynamicUIControl.LayoutLogic.SuspendLayout()
                        DynamicUIControl.LayoutLogic.QueueResumeLayout()
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Handlers are removed from the list instance they were attached to, using the delegates
        ''' stored at registration.
        ''' </summary>
        Public Overrides Sub Dispose()
            ' The dictionary is only read inside the loop; it is cleared afterwards, because
            ' changing it during For Each would throw.
            For Each reg As RegisteredProperty In RegisteredProperties.Values
                Dim currentReg = RegisteredProperties(reg.Property)
                ReflectionTools.UnregisterEventHandler(currentReg.Target, "Inserting", currentReg.InsertingHandler)
                ReflectionTools.UnregisterEventHandler(currentReg.Target, "Removing", currentReg.RemovingHandler)
            Next

            RegisteredProperties.Clear()

            MyBase.Dispose()
        End Sub

#Region "Private"

        Private Sub RegisterListHandlers(ByVal prop As ObjectProperty)
            ' Both handlers are attached before the entry is added, and their delegates are kept
            ' so Dispose can detach exactly these instances.
            RegisteredProperties.Add(prop, New RegisteredProperty(prop, AddGenericHandler(prop, "Inserting"), AddGenericHandler(prop, "Removing")))
        End Sub

        Private Function AddGenericHandler(prop As ObjectProperty, eventName As String) As [Delegate]
            ' The returned delegate is the only handle Dispose has to unregister this
            ' subscription.
            Return ReflectionTools.RegisterEventHandler(prop.Value, eventName, Me,
                                   "OnCollectionElementChanging")
        End Function

#End Region

        ''' <summary>
        ''' Wrapper around <see cref="ObjectProperty"/> and associated <see cref="PowerList(Of T)"/> events
        ''' </summary>
        Private Class RegisteredProperty
            Public Property [Property] As [Shared].Properties.ObjectProperty
            Public InsertingHandler As [Delegate]
            Public RemovingHandler As [Delegate]
            Public Target As Object

            Public Sub New(prop As ObjectProperty, insertinghandler As [Delegate], removinghandler As [Delegate])
                Me.Property = prop
                ' Captures the list at registration time, so unregistration targets that instance
                ' even if the property later holds another value.
                Me.Target = prop.Value
                Me.InsertingHandler = insertinghandler
                Me.RemovingHandler = removinghandler
            End Sub
        End Class

    End Class

End Namespace
