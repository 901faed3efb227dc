#Region "Imports directives"

Imports System.ComponentModel
Imports System.Xml

#End Region

Namespace Properties

	''' <summary>
	''' Defines an object that can expose a collection of ObjectProperty objects and acti as a container for these properties
	''' </summary>
#Region "Expose members to handle the container identity, its child objects and the cancellable state"
	''' <summary>
	''' Inherits ICancellableState, so Save, Cancel and HasChanged apply to the whole container.
	''' </summary>
	Public Interface IObjectPropertyContainer
		Inherits ICancellableState

#Region "Provides an identity to the container"

		''' <summary>
		''' Get or set the value of the property that serves to identify the property container
		''' </summary>
		''' <value></value>
		''' <returns></returns>
		''' <remarks>It should never be modified outside the property if normal operation is to be supported</remarks>
		Property Name() As String

#End Region

#Region "Expose property container handling members"

		''' <summary>
		''' Gets a value indicating that the collection of ObjectProperty objects can be enumerated
		''' </summary>
		''' <value></value>
		''' <returns></returns>
		''' <remarks></remarks>
		ReadOnly Property HasChildren() As Boolean
		''' <summary>
		''' Gets the collection of ObjectProperty objects that defines the properties of the object as exposed to external components.
		''' </summary>
		''' <value></value>
		''' <returns></returns>
		''' <remarks></remarks>
		ReadOnly Property Properties() As ObjectPropertyCollection(Of ObjectProperty)

		''' <summary>
		''' Determines the name of a property in the object that hosts the collection of ObjectProperty objects
		''' </summary>
		''' <param name="prop">the property that the name is requested for</param>
		''' <returns>the name of the property</returns>
		''' <remarks>The default implementation of this interface uses the result of the PropertyAttributes.GetMemberName call</remarks>
		Function GetPropertyName(ByVal prop As ObjectProperty) As String

		''' <summary>
		''' The implementer decides the path syntax and the result when no property matches.
		''' </summary>
		Function GetPropertyFromPath(ByVal path As String) As ObjectProperty

#End Region

#Region "Cancellable state processing"
		''' <summary>
		''' These three calls match the changing, changed and cancelled event arguments. An
		''' implementer can route them to the delegates declared below.
		''' </summary>
		Sub NotifyPropertyValueChanging(ByVal prop As ObjectProperty,
																	  ByVal changeEvent As PropertyValueChangingEventArgs)
		Sub NotifyPropertyValueChanged(ByVal prop As ObjectProperty,
																	 ByVal changeEvent As PropertyValueChangedEventArgs)
		Sub NotifyPropertyValueChangeCancelled(ByVal prop As ObjectProperty,
																					 ByVal changeEvent As PropertyValueChangeCancelledEventArgs)
#End Region

#Region "Provides the means to serialize and de-serialize the content of the property container"

		''' <summary>
    ''' Creates a string containing the xml that represents the collection of properties 
    ''' </summary>
    ''' <returns>A string containing the representation of the collection of property</returns>
    ''' <remarks>It uses the XmlWriter to create the xml string from the content of 
    ''' a stream.</remarks>
		Function ToXml() As String

		''' <summary>
    ''' Creates a string containing the xml that represents the collection of properties 
    ''' </summary>
    ''' <returns>A string containing the representation of the collection of property</returns>
    ''' <remarks>It uses the XmlWriter to create the xml string from the content of 
    ''' a stream.</remarks>
		Function ToXml(ByVal nameResolver As XmlTypeNameResolver) As String

		''' <summary>
		''' Single-argument form of WriteToXmlNode. The two-argument overload also decides whether a
		''' container node is created.
		''' </summary>
		Function WriteToXmlNode(ByVal parentNode As XmlNode) As XmlNode

		''' <summary>
		''' Writes the content of the current object in the XmlNode parentNode object
		''' or creates a container node if selected
		''' </summary>
		''' <param name="parentNode"></param>
		''' <param name="createContainerNode"></param>
		''' <returns></returns>
		''' <remarks>Should return the container node</remarks>
		Function WriteToXmlNode(ByVal parentNode As XmlNode,
													  ByVal createContainerNode As Boolean) As XmlNode

		''' <summary>
    ''' Initializes the configuration of the collection based on a given input file name
    ''' </summary>
    ''' <param name="fileName"></param>
    ''' <remarks></remarks>
		Sub ReadFromXmlNode(ByVal parentNode As XmlNode)

		''' <summary>
		''' Initializes the configuration of seld properties from parentNode
		''' </summary>
    ''' <param name="fileName"></param>
    ''' <remarks></remarks>
		Sub ReadFromXmlNode(ByVal parentNode As XmlNode, _
												ByVal inContainerNode As Boolean)

		''' <summary>
    ''' Initializes the configuration of the collection from a string
    ''' </summary>
    ''' <param name="fileName"></param>
    ''' <remarks></remarks>
		Sub ReadFromXml(ByVal xmlText As String)

		''' <summary>
    ''' Initializes the configuration of the collection from a string
    ''' </summary>
    ''' <param name="fileName"></param>
    ''' <remarks></remarks>
		Sub ReadFromXml(ByVal xmlText As String,
										ByVal nameResolver As XmlTypeNameResolver)

#End Region

#Region "Property values handling"

		''' <summary>
		''' Runs over the container's properties as a whole rather than over one value.
		''' </summary>
		Sub ValidateProperties()

#End Region

#Region "Defines and exposes events to handle the values of properties"

		''' <summary>
		''' Only delegate types are declared here and no events. Each implementer declares its own
		''' events using these signatures.
		''' </summary>
		Delegate Sub PropertyValueChangingEventHandler(ByVal sender As Object, _
																												 ByVal e As PropertyValueChangingEventArgs)

		Delegate Sub PropertyChangedEventHandler(ByVal sender As Object, _
																						 ByVal e As PropertyValueChangedEventArgs)

		Delegate Sub PropertyChangeCancelledEventHandler(ByVal sender As Object, _
																						 ByVal e As PropertyValueChangeCancelledEventArgs)

		Event PropertyValueChanging As PropertyValueChangingEventHandler
		Event PropertyChanged As PropertyChangedEventHandler
		Event PropertyChangeCancelled As PropertyChangeCancelledEventHandler

#End Region

	End Interface

#End Region

End Namespace
