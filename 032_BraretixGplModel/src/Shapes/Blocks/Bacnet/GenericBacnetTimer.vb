' Defines a generic BACnet timer block built on GenericResourceBlock, with a fixed display name
' and a fixed memory element code. It maps to BacnetTimer as its prime block type. Both
' constructors add InitValue and Reset inputs and set the priority of the inherited main input.
' They then rebuild the list of inputs that need no index. InitValue's default of 0.0 is tied to
' the Reset port through a conditional link.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Runtime.Serialization
Imports System.Windows.Forms
Imports Braretix.Gpl.Info.Serialization
Imports Braretix.Network.Data.Units
Imports Braretix.Shared.Tools

Namespace Shapes.Blocks.Bacnet

   <Serializable()> _
   <SinglePlatformRequirement("Bacnet")> _
   <ContextualHelp(944)> _
   Public Class GenericBacnetTimer
      Inherits GenericResourceBlock

#Region " Overridden properties "

      Public Overrides ReadOnly Property ProgrammaticName() As String
         Get
            ' The name is fixed and does not depend on any bound resource.
            Return "Generic Timer"
         End Get
      End Property

      Protected Overrides Function InternalGetImage() As Image
         Return GetBlockImage("Timer")
      End Function

#End Region

#Region " Properties "

      <Browsable(False)> _
      Public Overrides ReadOnly Property InputMemoryElement() As Integer
         Get
            ' The input and output memory elements return the same code.
            Return 46 'timer

         End Get
      End Property

      <Browsable(False)> _
      Public Overrides ReadOnly Property OutputMemoryElement() As Integer
         Get
            Return 46 'timer
         End Get
      End Property

      <Browsable(False)> _
      Public ReadOnly Property ResetInput() As InputPort
         Get
            Return Me.InputPorts("Reset")
         End Get
      End Property

      <Browsable(False)> _
      Public ReadOnly Property InitValueInput() As InputPort
         Get
            Return Me.InputPorts("InitValue")
         End Get
      End Property


#End Region

#Region " Methods "

      ''' <summary>
      ''' Default Ctor.
      ''' </summary>
      Public Sub New()
         MyBase.New()
         Me.Width = 120
         Me.CreatePorts()
      End Sub

      ''' <summary>
      ''' Serialization Ctor.
      ''' </summary>
      Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
         MyBase.New(info, context)
         ' Rebuilding ports on deserialization also rebuilds the list of inputs not needing an
         ' index, since that list holds the port instances just created.
         Me.CreatePorts()
      End Sub

      ''' <summary>
      ''' Create the ports.
      ''' </summary>
      Private Sub CreatePorts()

         Me.InputPorts.Add(New InputPort(Me, "InitValue", PortType.Numeric, False, 3))
         Me.InputPorts.Add(New InputPort(Me, "Reset", PortType.Numeric, False, 4))
         ' InputInput is inherited from the base block; only its priority is changed here.
         Me.InputInput.SetPriority(5)

         ' This must run after Reset is added, because the list stores the port returned by the
         ' ResetInput lookup.
         Me.SetListOfInputsNotNeedingIndex()

         'The InitValue is enabled only when the Reset is connected
         Me.InitValueInput.DefaultValue = New DefaultValueInfo(0.0)
         ' Reset must already exist when it is linked here, so this line comes after both Add
         ' calls.
         Me.InitValueInput.DefaultValue.ConditionalLinkedPorts.Add(Me.ResetInput)

      End Sub

      Public Function IsInitValueConnected() As Boolean
         ' This reports only the physical connection of InitValue, independent of its conditional
         ' default.
         Return Me.InitValueInput.IsConnectedPhysically()
      End Function

      Public Function IsResetConnected() As Boolean
         Return Me.ResetInput.IsConnectedPhysically()
      End Function

      Public Sub SetListOfInputsNotNeedingIndex()
         Dim list As New List(Of InputPort)
         list.Add(Me.NumberInput)
         list.Add(Me.ResetInput)
         ' Each call replaces the whole list, so calling it again does not duplicate entries.
         Me.ListOfInputsNotNeedingIndex = list
      End Sub

#End Region

#Region " IClonable members "

      Public Overrides Function Clone() As Shape
         ' The default constructor gives the copy its own ports and index-free input list before
         ' the shape state is copied.
         Dim shp As New GenericBacnetTimer
         Me.CopyShapeProperties(shp)
         Return shp
      End Function

#End Region

#Region " IPrimeBlock member "

      Public Overrides Function GetPrimeBlockType() As System.Type
         ' This always returns BacnetTimer, whatever resource the block is bound to.
         Return GetType(BacnetTimer)
      End Function

#End Region

   End Class

End Namespace
