Imports Braretix.Gpl.Model.Configuration.IP2.SmartSense
Imports Braretix.Shared.Json
Imports Braretix.Shared.Properties

Namespace Configuration.IP2.Synchronization.SmartSense
    ''' <summary>
    ''' The attribute provider for the json serialization
    ''' </summary>
    Public Class IP2SmartSenseObjectResourceJsonAttributeProvider
        Inherits IP2ObjectResourceJsonAttributeProvider

#Region "Constants"
        ''' <summary>
        ''' The context fo providing attributes for the input Smart Sense object
        ''' </summary>
        Public Const SmartSenseInputContext As String = "SmartSenseInput"
        ''' <summary>
        ''' The context fo providing attributes for the bacnet object
        ''' </summary>
        Public Const BacnetContext As String = "Bacnet"
#End Region

#Region "Object properties"
        ''' <summary>
        ''' The context is set only by a constructor and cannot change afterwards.
        ''' </summary>
        Private _ProviderContext As String
        ''' <summary>
        ''' Gets the provider context according to which the attributes are returned.
        ''' </summary>
        ''' <value>The provider context.</value>
        Public ReadOnly Property ProviderContext() As String
            Get
                Return _ProviderContext
            End Get
        End Property
#End Region

#Region "Constructors"
        ''' <summary>
        ''' Initialize a new instance of the <see cref="IP2SmartSenseObjectResourceJsonAttributeProvider"/>. class.
        ''' </summary>
        Public Sub New()
            ' An empty context matches neither branch in GetPropertiesAttributes, so only the
            ' common attributes are applied.
            Me.New(String.Empty)
        End Sub

        ''' <summary>
        ''' Initialize a new instance of the <see cref="IP2SmartSenseObjectResourceJsonAttributeProvider"/>. class.
        ''' </summary>
        ''' <param name="context">The provider context.</param>
        Public Sub New(ByVal context As String) 
            _ProviderContext = context
        End Sub
#End Region


#Region "Implementation of IDynamicAttributeProvider"

        ''' <summary>
        ''' Get if the requested property type can be serialized
        ''' </summary>
        ''' <param name="objectType">The type of object requested</param>
        Public Overrides Function CanProvide(objectType As Type) As Boolean
            Return GetType(IP2SmartSenseObjectResource).IsAssignableFrom(objectType)
        End Function

        ''' <summary>
        ''' Retrieve the attributes for the specified object
        ''' </summary>
        ''' <remarks>Override to be able to specify custom property attributes according to context</remarks>
        Public Overrides Sub GetPropertiesAttributes(container As IObjectPropertyContainer, propertyAttributes As DynamicAttributesDictionary(Of ObjectProperty))
            MyBase.GetPropertiesAttributes(container, propertyAttributes)

            Dim typedObject = TryCast(container, IP2SmartSenseObjectResource)
            If typedObject IsNot Nothing Then
                ' ObjectName and ObjectUnit are forced visible, and ObjectUnit is named "units"
                ' further down.
                propertyAttributes.AddAttribute(typedObject.ObjectName, New JsonVisibleAttribute(True))
                propertyAttributes.AddAttribute(typedObject.ObjectUnit, New JsonVisibleAttribute(True))
                ' The default value and the Reportable* properties are hidden in every context.
                propertyAttributes.AddAttribute(typedObject.DefaultValue, New JsonVisibleAttribute(False))
                propertyAttributes.AddAttribute(typedObject.ReportableAlarmImage, New JsonVisibleAttribute(False))
                propertyAttributes.AddAttribute(typedObject.ReportableFormat, New JsonVisibleAttribute(False))
                propertyAttributes.AddAttribute(typedObject.ReportablePresentValue, New JsonVisibleAttribute(False))
                propertyAttributes.AddAttribute(typedObject.ReportableTrendLogImage, New JsonVisibleAttribute(False))

                ' These names apply in every context. Each context then decides whether the
                ' properties are visible.
                propertyAttributes.AddAttribute(typedObject.InputType, New JsonPropertyNameAttribute("input-type"))
                propertyAttributes.AddAttribute(typedObject.BroadcastMode, New JsonPropertyNameAttribute("broadcast-mode"))
                propertyAttributes.AddAttribute(typedObject.CovPeriod, New JsonPropertyNameAttribute("cov-max-send-time"))
                propertyAttributes.AddAttribute(typedObject.CovMinSendTime, New JsonPropertyNameAttribute("cov-min-send-time"))
                propertyAttributes.AddAttribute(typedObject.CovIncrement, New JsonPropertyNameAttribute("cov-increment"))
                propertyAttributes.AddAttribute(typedObject.ObjectUnit, New JsonPropertyNameAttribute("units"))
                propertyAttributes.AddAttribute(typedObject.AlarmProperty, New JsonPropertyNameAttribute("alarm"))

                ' The context strings must equal the values passed in the writers' class
                ' attributes. The BACnet writer passes the literal "Bacnet", so changing
                ' BacnetContext breaks that match. Any other context adds nothing further.
                Select Case ProviderContext
                    Case SmartSenseInputContext
                        ' The input request hides input type, broadcast, COV and alarm properties
                        ' and names ObjectName "name".
                        GetSmartSenseInputPropertiesAttributes(typedObject, propertyAttributes)
                    Case BacnetContext
                        ' The BACnet request shows broadcast, COV and alarm properties again and
                        ' still hides the input type.
                        GetBacnetPropertiesAttributes(typedObject, propertyAttributes)
                End Select

            End If
        End Sub


        ''' <param name="resource">The object to provide the attributes for</param>
        ''' <param name="propertyAttributes">The attributes dictionary to fill</param>
        Private Sub GetSmartSenseInputPropertiesAttributes(ByVal resource As IP2SmartSenseObjectResource, ByVal propertyAttributes As DynamicAttributesDictionary(Of ObjectProperty))
            ' Not serialised
            propertyAttributes.AddAttribute(resource.InputType, New JsonVisibleAttribute(False))
            ' These properties are named for the BACnet request but are left out of the input
            ' request.
            propertyAttributes.AddAttribute(resource.BroadcastMode, New JsonVisibleAttribute(False))
            propertyAttributes.AddAttribute(resource.CovMinSendTime, New JsonVisibleAttribute(False))
            propertyAttributes.AddAttribute(resource.CovPeriod, New JsonVisibleAttribute(False))
            propertyAttributes.AddAttribute(resource.CovIncrement, New JsonVisibleAttribute(False))
            propertyAttributes.AddAttribute(resource.AlarmProperty, New JsonVisibleAttribute(False))

            ' In this context ObjectName is written as "name".
            propertyAttributes.AddAttribute(resource.ObjectName, New JsonPropertyNameAttribute("name"))
        End Sub

        ''' <param name="resource">The object to provide the attributes for</param>
        ''' <param name="propertyAttributes">The attributes dictionary to fill</param>
        Private Sub GetBacnetPropertiesAttributes(ByVal resource As IP2SmartSenseObjectResource, ByVal propertyAttributes As DynamicAttributesDictionary(Of ObjectProperty))
            ' Not serialised
            propertyAttributes.AddAttribute(resource.InputType, New JsonVisibleAttribute(False))

            ' The visibility is set explicitly to True so these properties appear in the BACnet
            ' JSON.
            propertyAttributes.AddAttribute(resource.BroadcastMode, New JsonVisibleAttribute(True))
            propertyAttributes.AddAttribute(resource.CovMinSendTime, New JsonVisibleAttribute(True))
            propertyAttributes.AddAttribute(resource.CovPeriod, New JsonVisibleAttribute(True))
            propertyAttributes.AddAttribute(resource.CovIncrement, New JsonVisibleAttribute(True))
            propertyAttributes.AddAttribute(resource.AlarmProperty, New JsonVisibleAttribute(True))
        End Sub

#End Region
    End Class

End Namespace
