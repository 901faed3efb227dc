' Keeps a view-side ObjectProperty and a model-side ObjectProperty in step in both directions.
' Their ValueChanged and ValueChanging events are handled through WithEvents fields. A change on
' one side is written to the other, either by a plain value copy or by a named method on the
' owning ComponentViewModel found through reflection. The m_Manual flag is raised around each
' write so that the event the write raises on the opposite property is ignored instead of echoing
' back. Construction pushes the model value to the view at once, and Dispose detaches both
' properties.
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Units
Imports Braretix.Shared.Properties
Imports System.Reflection

Namespace Configuration.Common.ViewModel

    Public Class PropertyBindingClass
        Implements IDisposable

        Private WithEvents m_ViewProperty As ObjectProperty
        Private WithEvents m_ModelProperty As ObjectProperty

        ''' <summary>
        ''' Re-entrancy guard shared by all four event handlers and InitializeValues; while True,
        ''' incoming change events are ignored.
        ''' </summary>
        Private m_Manual As Boolean = False

        Private m_Owner As ComponentViewModel
        Private m_MethodeViewToModel As String = String.Empty
        Private m_MethodeModelToView As String = String.Empty

        Private m_Disposed As Boolean

        Public ReadOnly Property Disposed As Boolean
            Get
                Return m_Disposed
            End Get
        End Property

        Public ReadOnly Property Owner As ComponentViewModel
            Get
                Return m_Owner
            End Get
        End Property

        Public ReadOnly Property MethodeViewToModel As String
            Get
                Return m_MethodeViewToModel
            End Get
        End Property

        Public ReadOnly Property MethodeModelToView As String
            Get
                Return m_MethodeModelToView
            End Get
        End Property


        Friend Property Manual As Boolean
            Get
                Return m_Manual
            End Get
            Set(ByVal value As Boolean)
                m_Manual = value
            End Set
        End Property

        Public ReadOnly Property ViewProperty As ObjectProperty
            Get
                Return m_ViewProperty
            End Get
        End Property

        Public ReadOnly Property ModelProperty As ObjectProperty
            Get
                Return m_ModelProperty
            End Get
        End Property


        Public Sub New(ByVal owner As ComponentViewModel, ByVal viewProp As ObjectProperty, ByVal modelProp As ObjectProperty)
            Me.New(owner, viewProp, modelProp, String.Empty, String.Empty)
        End Sub

        ''' <summary>
        ''' The two method names are looked up on the owner's runtime type when a write happens, not
        ''' here. An empty name selects FastSetValue instead.
        ''' </summary>
        Public Sub New(ByVal owner As ComponentViewModel, ByVal viewProp As ObjectProperty, ByVal modelProp As ObjectProperty, ByVal methodeFromModelToView As String, ByVal methodeFromViewToModel As String)
            m_Owner = owner
            m_MethodeModelToView = methodeFromModelToView
            m_MethodeViewToModel = methodeFromViewToModel
            m_ViewProperty = viewProp
            m_ModelProperty = modelProp

            InitializeValues()
        End Sub

        ''' <summary>
        ''' With no model property there is nothing to copy, so a view value that is itself a
        ''' ComponentViewModel is asked to reinitialize its own bindings. Errors from the initial
        ''' model-to-view write are only printed to the console, so a bad binding does not stop
        ''' construction.
        ''' </summary>
        Friend Sub InitializeValues()
            m_Manual = True
            If (m_ModelProperty Is Nothing) Then
                If (TypeOf m_ViewProperty.Value Is ComponentViewModel) Then
                    CType(m_ViewProperty.Value, ComponentViewModel).ReinitializeValues()
                End If
            Else
                Try
                    WriteFromModelToView()
                Catch ex As Exception
                    Console.WriteLine(ex.ToString())
                Finally
                    m_Manual = False
                End Try
            End If
        End Sub

        Private Sub m_ObjectProperty_ValueChangeCancelled(ByVal sender As Object, ByVal e As PropertyValueChangeCancelledEventArgs) Handles m_ViewProperty.ValueChangeCancelled

        End Sub

        Private Sub OnObjectPropertyValueChanged(ByVal sender As Object, ByVal e As PropertyValueChangedEventArgs) Handles m_ViewProperty.ValueChanged
            If (Manual) = True Then
                'not care about update (avoid infinite loop
                Return
            End If

            ' When the new value equals the old one, the write is skipped. A Nothing new value is
            ' never treated as equal, so it is always written.
            If (e.NewValue IsNot Nothing) AndAlso e.NewValue.Equals(e.OldValue) = True Then
                Return
            End If


            ' The guard is raised only for a non-null new value, so writing Nothing does not
            ' suppress the echo event from the model side.
            m_Manual = (e.NewValue IsNot Nothing)
            Try
                WriteFromViewToModel()
            Catch exp As Exception
                ' The owning view model gets a chance to absorb the error; the exception is
                ' rethrown when there is no such owner or when its filter returns False.
                Dim parent = TryCast(m_ViewProperty.Owner, ComponentViewModel)
                If parent Is Nothing OrElse parent.FilterErrorWhenViewModelValueChanged(exp, e) = False Then
                    Throw
                End If
            Finally
                m_Manual = False
            End Try
        End Sub

        ''' <summary>
        ''' Forwards the pending-change notification to the model property, with the guard raised so
        ''' the model's own ValueChanging event does not come back here.
        ''' </summary>
        Private Sub OnObjectPropertyValueChanging(ByVal sender As Object, ByVal e As PropertyValueChangingEventArgs) Handles m_ViewProperty.ValueChanging
            If (m_Manual) = True Then
                Return
            End If
            m_Manual = True
            Try
                m_ModelProperty.OnValueChanging(e)
            Finally
                m_Manual = False
            End Try
        End Sub

        Private Sub m_ResourceProperty_ValueChangeCancelled(ByVal sender As Object, ByVal e As PropertyValueChangeCancelledEventArgs) Handles m_ModelProperty.ValueChangeCancelled

        End Sub

        ''' <summary>
        ''' Mirror of the view handler for the model side, except that exceptions from the write are
        ''' not filtered and always propagate.
        ''' </summary>
        Private Sub OnResourcePropertyValueChanged(ByVal sender As Object, ByVal e As PropertyValueChangedEventArgs) Handles m_ModelProperty.ValueChanged
            If (Manual) = True Then
                'not care about update (avoid infinite loop
                Return
            End If

            If (e.NewValue IsNot Nothing) AndAlso e.NewValue.Equals(e.OldValue) = True Then
                Return
            End If

            m_Manual = (e.NewValue IsNot Nothing)
            Try
                WriteFromModelToView()
            Finally
                m_Manual = False
            End Try
        End Sub

        Private Sub OnResourcePropertyValueChanging(ByVal sender As Object, ByVal e As PropertyValueChangingEventArgs) Handles m_ModelProperty.ValueChanging
            If (m_Manual) = True Then
                Return
            End If

            'modele -> vue
            m_Manual = True
            Try
                m_ViewProperty.OnValueChanging(e)
            Finally
                m_Manual = False
            End Try
        End Sub

        ''' <summary>
        ''' A named method is invoked on the owner with (view, model) in that order, the same order
        ''' used by WriteFromViewToModel. An unknown name leaves method as Nothing, so Invoke fails
        ''' with a NullReferenceException. TargetInvocationException is unwrapped so callers and the
        ''' error filter see the exception thrown inside the method.
        ''' </summary>
        Protected Overridable Sub WriteFromModelToView()
            If String.IsNullOrEmpty(Me.MethodeModelToView) Then
                FastSetValue(m_ModelProperty, m_ViewProperty)
            Else
                Dim flags As BindingFlags = BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.FlattenHierarchy
                Dim method = FindMethod(Me.Owner.GetType(), Me.MethodeModelToView, flags)
                Try
                    method.Invoke(Me.Owner, New Object() {Me.ViewProperty, Me.ModelProperty})
                Catch exp As TargetInvocationException
                    Throw exp.InnerException
                End Try
            End If
        End Sub

        Protected Overridable Sub WriteFromViewToModel()
            If String.IsNullOrEmpty(Me.MethodeViewToModel) Then
                FastSetValue(Me.ViewProperty, m_ModelProperty)
            Else
                Dim flags As BindingFlags = BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic
                Dim method = FindMethod(Me.Owner.GetType(), Me.MethodeViewToModel, flags)
                Try
                    method.Invoke(Me.Owner, New Object() {Me.ViewProperty, Me.ModelProperty})
                Catch exp As TargetInvocationException
                    Throw exp.InnerException
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Walks from the given type up through each base type, asking only for methods declared on
        ''' that exact type. A private method on a base class is therefore found, and the most
        ''' derived declaration wins. Returns Nothing when no type in the chain declares the name.
        ''' </summary>
        Private Shared Function FindMethod(ByVal type As Type, ByVal name As String, ByVal flags As BindingFlags) As MethodInfo
            Dim method As MethodInfo = Nothing
            While method Is Nothing AndAlso type IsNot Nothing
                method = type.GetMethod(name, flags Or BindingFlags.DeclaredOnly)
                type = type.BaseType
            End While
            Return method
        End Function

        ''' <summary>
        ''' The value is copied only when unit handling cannot conflict: either side lacks
        ''' IPropertyWithUnits, either side has no Units, or both use the same measurement system.
        ''' For example, a metric source bound to an imperial destination copies nothing.
        ''' </summary>
        Private Sub FastSetValue(ByVal propFrom As ObjectProperty, ByVal propTo As ObjectProperty)
            Dim source = TryCast(propFrom, Braretix.Network.Data.IPropertyWithUnits)
            Dim dest = TryCast(propTo, Braretix.Network.Data.IPropertyWithUnits)
            If (((source Is Nothing) OrElse (dest Is Nothing)) _
                        OrElse (((source.Units Is Nothing) OrElse (dest.Units Is Nothing)) _
                        OrElse (source.Units.MeasurementSystem = dest.Units.MeasurementSystem))) Then
                propTo.FastSetValue(propFrom.Value)
            End If
        End Sub

        ''' <summary>
        ''' Setting the WithEvents fields to Nothing removes the Handles subscriptions, so a
        ''' disposed binding no longer reacts to either property. m_Disposed is set even on the
        ''' non-disposing path.
        ''' </summary>
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If Not Disposed Then
                If disposing Then
                    m_ViewProperty = Nothing
                    m_ModelProperty = Nothing
                End If
            End If
            m_Disposed = True
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

    End Class

End Namespace
