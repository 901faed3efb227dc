' Abstract base for the synchronization settings of a binding; ControlElementSynchronization
' derives from it, and the JSON writer and reader named in its attributes handle persistence.
Imports System.Runtime.Serialization
Imports Braretix.Shared.ObjectRead.Json
Imports Braretix.Shared.ObjectWrite.Json
Imports Braretix.Shared.Properties

Namespace Configuration.IP2
  ''' <summary>
  ''' Abstract base class for IP2 binding synchronization configuration
  ''' </summary>
  <Serializable>
  <ObjectJsonWriter(GetType(BindingSynchronizationJsonWriter))>
  <ObjectJsonReader(GetType(BindingSynchronizationJsonReader))>
  Public MustInherit Class BindingSynchronization
    Inherits Component

    ''' <summary>
    ''' Overridden only to add Browsable(False), which hides the name from property grids; the value
    ''' still comes from the base.
    ''' </summary>
    <System.ComponentModel.Browsable(False)>
    Public Overrides ReadOnly Property Name As GenericProperty(Of String)
      Get
        Return MyBase.Name
      End Get
    End Property

    Public Sub New()
      MyBase.New()
    End Sub

    ''' <summary>
    ''' Deserialization constructor that hands the stream data to the base.
    ''' </summary>
    Public Sub New(info As SerializationInfo, context As StreamingContext)
      MyBase.New(info, context)
    End Sub

  End Class
End Namespace
