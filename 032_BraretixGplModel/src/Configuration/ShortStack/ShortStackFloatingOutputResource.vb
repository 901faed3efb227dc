' Models a floating output for the ShortStack platform, which is driven through two hardware
' outputs: one that opens and one that closes. InitializeProperties builds the settings and their
' defaults. Each save (InternalSave) reconciles the linked hardware outputs: the outputs at the
' CloseOutput and OpenOutput indexes are updated or created and marked Floating, and any other
' linked output is unassigned and unlinked. Unlinked outputs wait in a shared list until
' InternalConfigureDevice pushes them to the device. Two detached temporary outputs hold the
' pair's settings between saves. InsertIntoProject copies the resource into another project and
' links the pair only when both indexes are free there.
Imports System.ComponentModel
Imports System.Drawing
Imports Braretix.Gpl.Model.CodeLibrary
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration.ShortStack
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Platforms.ShortStack
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Units
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Runtime

Namespace Configuration.ShortStack
  <Serializable()> _
  <Description("Floating Output")> _
  <IncludeInStatistics(True)> _
  <DefaultResourceMode(ResourceMode.MultipleIndexes Or ResourceMode.MultipleResources Or ResourceMode.SharingAllowed Or ResourceMode.InactiveAllowed Or ResourceMode.Dynamic Or ResourceMode.AlwaysActive)> _
  <ResourceConfigurationInfo("HardwareOutputFloating")> _
  Public Class ShortStackFloatingOutputResource
    Inherits ShortStackResource
    Implements ICustomProjectResourceInsertion

#Region "  Fields  "
    ''' <summary>
    ''' Not serialized, so after deserialization this is Nothing until the TemporaryOpenOutput
    ''' getter rebuilds it.
    ''' </summary>
    <NonSerialized()> Private m_TemporaryOpenOutput As ShortStackHardwareOutputResource
    <NonSerialized()> Private m_TemporaryCloseOutput As ShortStackHardwareOutputResource
    ''' <summary>
    ''' Filled by InternalSave with the outputs that are no longer used. It is kept for
    ''' InternalConfigureDevice only while the device is online; otherwise it is cleared at the end
    ''' of the save.
    ''' </summary>
    <NonSerialized()> Private m_OutputResourcesToDelete As PowerList(Of ShortStackHardwareOutputResource)
#End Region

#Region "  Properties  "
    ''' <summary>
    ''' Each accessor looks its property up by the name registered in InitializeProperties, so the
    ''' two strings must stay identical.
    ''' </summary>
    Public ReadOnly Property OutputSource As ScalarProperty
      Get
        Return CType(Properties("OutputSource"), ScalarProperty)
      End Get
    End Property

    ''' <summary>
    ''' Signed 8-bit index of the closing hardware output. -1 means none is chosen:
    ''' ValidateConfiguration rejects it and InternalSave then skips all hardware output
    ''' reconciliation.
    ''' </summary>
    Public ReadOnly Property CloseOutput As ScalarProperty
      Get
        Return CType(Properties("CloseOutput"), ScalarProperty)
      End Get
    End Property

    Public ReadOnly Property OpenOutput As ScalarProperty
      Get
        Return CType(Properties("OpenOutput"), ScalarProperty)
      End Get
    End Property

    Public ReadOnly Property MinPulseOn As ScalarWithUnitsProperty
      Get
        Return CType(Properties("MinPulseOn"), ScalarWithUnitsProperty)
      End Get
    End Property
    Public ReadOnly Property MinPulseOff As ScalarWithUnitsProperty
      Get
        Return CType(Properties("MinPulseOff"), ScalarWithUnitsProperty)
      End Get
    End Property
    Public ReadOnly Property ResyncDeadBand As ScalarWithUnitsProperty
      Get
        Return CType(Properties("ResyncDeadBand"), ScalarWithUnitsProperty)
      End Get
    End Property
    Public ReadOnly Property DriveTime As ScalarWithUnitsProperty
      Get
        Return CType(Properties("DriveTime"), ScalarWithUnitsProperty)
      End Get
    End Property
    ''' <summary>
    ''' Kept out of the binary stream. Its value reaches the device as bit 1 of Options, set in
    ''' WriteDataPropertyToStream.
    ''' </summary>
    Public ReadOnly Property Direction As EnumerationProperty(Of FloatingOutputDirection)
      Get
        Return CType(Properties("Direction"), EnumerationProperty(Of FloatingOutputDirection))
      End Get
    End Property
    ''' <summary>
    ''' Bit 0 is named ReverseAction and bit 1 Direction; bit 1 is overwritten from Direction
    ''' whenever Options is written to the stream.
    ''' </summary>
    Public ReadOnly Property Options As BitFieldProperty
      Get
        Return CType(Properties("Options"), BitFieldProperty)
      End Get
    End Property

    ''' <summary>
    ''' This is a detached hardware output with index -1 that holds the close output's settings
    ''' while no real output is bound. It is built lazily: with no linked output that matches
    ''' CloseOutput it gets a Maximum of 10, otherwise it is a copy of that output.
    ''' </summary>
    Public ReadOnly Property TemporaryCloseOutput As ShortStackHardwareOutputResource
      Get
        ' Once built, the cached output is never rebuilt, so a later change to CloseOutput does
        ' not refresh it from the newly linked output.
        If m_TemporaryCloseOutput Is Nothing Then
          m_TemporaryCloseOutput = New ShortStackHardwareOutputResource(-1)
          m_TemporaryCloseOutput.SetResourceManager(ResourceManager, True)
          ' The linked output whose index matches CloseOutput is used. If none matches, the
          ' default values are used.
          Dim associatedResource As ShortStackHardwareOutputResource = GetHardwareOutputResource(CInt(Me.CloseOutput.Value))
          If associatedResource Is Nothing Then
            'Initialize properties to default values
            m_TemporaryCloseOutput.Maximum.Value = 10
          Else
            'Reinitialize properties using associated HardwareOutput resource
            m_TemporaryCloseOutput.CopyFrom(associatedResource)
            m_TemporaryCloseOutput.Name = associatedResource.Name
          End If
        End If
        Return m_TemporaryCloseOutput
      End Get
    End Property

    ''' <summary>
    ''' Mirrors TemporaryCloseOutput for the open side: it is built lazily with index -1, and either
    ''' gets Maximum 10 or is a copy of the linked output whose index matches OpenOutput.
    ''' </summary>
    Public ReadOnly Property TemporaryOpenOutput As ShortStackHardwareOutputResource
      Get
        If m_TemporaryOpenOutput Is Nothing Then
          m_TemporaryOpenOutput = New ShortStackHardwareOutputResource(-1)
          m_TemporaryOpenOutput.SetResourceManager(ResourceManager, True)

          ' Same rule as for the close output, with the linked output matching OpenOutput.
          Dim associatedResource As ShortStackHardwareOutputResource = GetHardwareOutputResource(CInt(Me.OpenOutput.Value))
          If associatedResource Is Nothing Then
            'Initialize properties to default values
            m_TemporaryOpenOutput.Maximum.Value = 10
          Else
            'Reinitialize properties using associated HardwareOutput resource
            m_TemporaryOpenOutput.CopyFrom(associatedResource)
            m_TemporaryOpenOutput.Name = associatedResource.Name
          End If
        End If
        Return m_TemporaryOpenOutput
      End Get
    End Property


    ''' <summary>
    ''' A name of up to 32 characters that UpdateOpenOutput applies to the real open hardware
    ''' output. It is not part of the binary stream.
    ''' </summary>
    Public ReadOnly Property OpenOutputName As StringProperty
      Get
        Return CType(Me.Properties("OpenOutputName"), StringProperty)
      End Get
    End Property
    Public ReadOnly Property CloseOutputName As StringProperty
      Get
        Return CType(Me.Properties("CloseOutputName"), StringProperty)
      End Get
    End Property

#End Region

#Region "  Methods  "

#Region "  Constructors  "

    ''' <summary>
    ''' Creates a new instance of the class <see cref="ShortStackFloatingOutputResource"/>.
    ''' </summary>
    ''' <param name="index">The resource index.</param>
    Public Sub New(index As Integer)
      MyBase.New(index)
    End Sub


    ''' <summary>
    ''' Creates a new instance of the class <see cref="ShortStackFloatingOutputResource"/>.
    ''' </summary>
    ''' <param name="info">The SerializationInfo object to initialize the resource from.</param>
    ''' <param name="context">The StreamingContext describing the serialization.</param>
    Protected Sub New(info As System.Runtime.Serialization.SerializationInfo, _
                      context As System.Runtime.Serialization.StreamingContext)
      MyBase.New(info, context)
    End Sub
#End Region

#Region "Configurable Resource"
    Protected Overrides Sub InitializeProperties()

      ' Both output indexes are signed so they can hold -1 for an output that is not yet chosen.
      Me.Properties.Add(New ScalarProperty(Me, "CloseOutput", ScalarPropertyType.SignedInteger8Bits))
      Me.Properties.Add(New StringProperty(Me, "CloseOutputName", 32))
      Me.Properties.Add(New ScalarProperty(Me, "OpenOutput", ScalarPropertyType.SignedInteger8Bits))
      Me.Properties.Add(New StringProperty(Me, "OpenOutputName", 32))

      Me.Properties.Add(New ScalarWithUnitsProperty(Me, "MinPulseOn", ScalarPropertyType.UnsignedInteger16Bits, UnitsManager.GetUnit(EngineeringUnits.Milliseconds)))
      Me.Properties.Add(New ScalarWithUnitsProperty(Me, "MinPulseOff", ScalarPropertyType.UnsignedInteger16Bits, UnitsManager.GetUnit(EngineeringUnits.Milliseconds)))
      Me.Properties.Add(New ScalarWithUnitsProperty(Me, "ResyncDeadBand", ScalarPropertyType.Real32Bits, UnitsManager.GetUnit(EngineeringUnits.Percent)))
      Me.Properties.Add(New ScalarWithUnitsProperty(Me, "DriveTime", ScalarPropertyType.UnsignedInteger32Bits, UnitsManager.GetUnit(EngineeringUnits.Milliseconds)))

      Me.Properties.Add(New EnumerationProperty(Of FloatingOutputDirection)(Me, "Direction", 2))
      Me.Properties.Add(New BitFieldProperty(Me, "Options", 16))

      Me.Properties.Add(New ScalarProperty(Me, "OutputSource", ScalarPropertyType.UnsignedInteger8Bits))

      ' These two bit names are the ones CopyTo and WriteDataPropertyToStream rely on by position
      ' (0 and 1).
      Options.Bits(0).ChangeName("ReverseAction")
      Options.Bits(1).ChangeName("Direction")

      ' Both indexes start unassigned, so a fresh resource fails ValidateConfiguration until the
      ' user picks the two outputs.
      CloseOutput.Value = -1
      OpenOutput.Value = -1
      MinPulseOn.Value = 500
      MinPulseOff.Value = 10000
      ResyncDeadBand.Value = 5
      OutputSource.Value = 0
      DriveTime.Units = UnitsManager.GetUnit(EngineeringUnits.TimeSeconds)
      MinPulseOff.Units = UnitsManager.GetUnit(EngineeringUnits.TimeSeconds)
      MinPulseOn.Units = UnitsManager.GetUnit(EngineeringUnits.TimeSeconds)

      DriveTime.Value = 95

      ' These stay editable in the model but are not written to the device image; Direction
      ' travels inside Options instead.
      Direction.IncludeInBinaryStream = False
      CloseOutputName.IncludeInBinaryStream = False
      OpenOutputName.IncludeInBinaryStream = False
      OutputSource.IncludeInBinaryStream = False

      ' Freezing the units keeps the seconds and percent chosen above.
      MinPulseOff.FreezeUnits = True
      DriveTime.FreezeUnits = True
      MinPulseOn.FreezeUnits = True
      ResyncDeadBand.FreezeUnits = True

      ' Commits the defaults; with both indexes at -1, InternalSave does no hardware output work
      ' here.
      Me.Save()
    End Sub

    ''' <summary>
    ''' Gives the two output names a value. A new resource gets generic labels. For an existing
    ''' resource, an empty name is filled from the linked output at that index, or from the generic
    ''' label if no output is linked, and only that property is saved.
    ''' </summary>
    Protected Overrides Sub InternalSetupResource()
      MyBase.InternalSetupResource()

      If IsNew Then
        OpenOutputName.Value = "Open Output"
        CloseOutputName.Value = "Close Output"
      Else
        If String.IsNullOrEmpty(OpenOutputName.Value) Then
          Dim outputR As ShortStackHardwareOutputResource = GetHardwareOutputResource(CInt(OpenOutput.Value))
          If outputR IsNot Nothing Then
            OpenOutputName.Value = outputR.Name
          Else
            OpenOutputName.Value = "Open Output"
          End If
          OpenOutputName.Save()
        End If
        If String.IsNullOrEmpty(CloseOutputName.Value) Then
          Dim outputR As ShortStackHardwareOutputResource = GetHardwareOutputResource(CInt(CloseOutput.Value))
          If outputR IsNot Nothing Then
            CloseOutputName.Value = outputR.Name
          Else
            CloseOutputName.Value = "Close Output"
          End If
          CloseOutputName.Save()
        End If

      End If

    End Sub
    ''' <summary>
    ''' IsConfigurationSupported returns True for every resource, so the result is whatever the base
    ''' check decides.
    ''' </summary>
    Public Overrides Function CanCopyTo(resource As ConfigurableResource) As Boolean
      If Not MyBase.CanCopyTo(resource) Then
        Return False
      End If

      Return IsConfigurationSupported(resource)
    End Function

    ''' <summary>
    ''' Targets that are not floating outputs are ignored. The output indexes are copied only across
    ''' projects, and only when the target project's hardware output at that index is inactive;
    ''' within one project the target keeps its own indexes.
    ''' </summary>
    Public Overrides Sub CopyTo(resource As ConfigurableResource)
      Dim outputFR As ShortStackFloatingOutputResource = TryCast(resource, ShortStackFloatingOutputResource)
      If outputFR IsNot Nothing Then
        If Not Me.Project Is outputFR.Project Then
          Dim openHR As ShortStackHardwareOutputResource = Nothing
          Dim closeHR As ShortStackHardwareOutputResource = Nothing
          ' Any exception leaves both openHR and closeHR as Nothing: the close creation either
          ' never runs or fails before assignment, and the catch clears openHR. Neither index is
          ' then copied.
          Try
            openHR = CType(outputFR.Project.ResourceManager.CreateInactiveResource(GetType(ShortStackHardwareOutputResource), CInt(OpenOutput.Value)), ShortStackHardwareOutputResource)
            closeHR = CType(outputFR.Project.ResourceManager.CreateInactiveResource(GetType(ShortStackHardwareOutputResource), CInt(CloseOutput.Value)), ShortStackHardwareOutputResource)
          Catch ex As Exception
            openHR = Nothing
          End Try
          If openHR IsNot Nothing AndAlso Not openHR.Active Then
            outputFR.OpenOutput.Value = Me.OpenOutput.Value
          End If
          If closeHR IsNot Nothing AndAlso Not closeHR.Active Then
            outputFR.CloseOutput.Value = Me.CloseOutput.Value
          End If
        End If
        ' Timing, direction, option bits, source and names are always copied, whichever branch ran
        ' above.
        outputFR.MinPulseOn.Value = Me.MinPulseOn.Value
        outputFR.MinPulseOff.Value = Me.MinPulseOff.Value
        outputFR.DriveTime.Value = Me.DriveTime.Value
        outputFR.ResyncDeadBand.Value = Me.ResyncDeadBand.Value
        outputFR.Direction.Value = Me.Direction.Value
        outputFR.Options.Bits(0).Value = Me.Options.Bits(0).Value
        outputFR.Options.Bits(1).Value = Me.Options.Bits(1).Value
        outputFR.OutputSource.Value = Me.OutputSource.Value
        outputFR.OpenOutputName.Value = Me.OpenOutputName.Value
        outputFR.CloseOutputName.Value = Me.CloseOutputName.Value


        ' Accessing the target's temporary outputs builds them if needed. Only their range and COV
        ' settings are copied, and each is saved before the target itself.
        outputFR.TemporaryCloseOutput.Minimum.Value = Me.TemporaryCloseOutput.Minimum.Value
        outputFR.TemporaryCloseOutput.Maximum.Value = Me.TemporaryCloseOutput.Maximum.Value
        outputFR.TemporaryCloseOutput.CovPeriod.Value = Me.TemporaryCloseOutput.CovPeriod.Value
        outputFR.TemporaryCloseOutput.CovMinSendTime.Value = Me.TemporaryCloseOutput.CovMinSendTime.Value
        outputFR.TemporaryCloseOutput.CovIncrement.Value = Me.TemporaryCloseOutput.CovIncrement.Value
        outputFR.TemporaryCloseOutput.Save()

        outputFR.TemporaryOpenOutput.Minimum.Value = Me.TemporaryOpenOutput.Minimum.Value
        outputFR.TemporaryOpenOutput.Maximum.Value = Me.TemporaryOpenOutput.Maximum.Value
        outputFR.TemporaryOpenOutput.CovPeriod.Value = Me.TemporaryOpenOutput.CovPeriod.Value
        outputFR.TemporaryOpenOutput.CovMinSendTime.Value = Me.TemporaryOpenOutput.CovMinSendTime.Value
        outputFR.TemporaryOpenOutput.CovIncrement.Value = Me.TemporaryOpenOutput.CovIncrement.Value
        outputFR.TemporaryOpenOutput.Save()

        outputFR.Save()

      End If
    End Sub

    Public Overrides Sub ValidateConfiguration(platform As Platform)
      MyBase.ValidateConfiguration(platform)

      ' -1 is the unassigned marker set in InitializeProperties and by InsertIntoProject when the
      ' pair could not be linked.
      If CloseOutput.Value = -1 Then
        Throw New InvalidConfigurationException(My.Resources.Model_Strings.NeuronChipFloatingOutput_ValidateConfiguration_InvalidCloseOutput)
      End If

      If OpenOutput.Value = -1 Then
        Throw New InvalidConfigurationException(My.Resources.Model_Strings.NeuronChipFloatingOutput_ValidateConfiguration_InvalidOpenOutput)
      End If
    End Sub

    Private Function IsConfigurationSupported(resource As ConfigurableResource) As Boolean
      Return True
    End Function

    ''' <summary>
    ''' oldLength is taken before any work, and the base writer runs only if the stream has not
    ''' grown since then.
    ''' </summary>
    Protected Overrides Sub WriteDataPropertyToStream(stream As System.IO.MemoryStream, prop As ResourceProperty)
      Dim oldLength As Integer = CInt(stream.Length)

      If prop Is Options Then
        ' Any nonzero Direction sets bit 1. For example, Direction 0 clears the bit and Direction
        ' 1 sets it, so the device sees the direction inside Options.
        prop.Value(1).Value = (CType(Direction.Value, FloatingOutputDirection) <> 0)
      End If

      If oldLength = stream.Length Then
        MyBase.WriteDataPropertyToStream(stream, prop)
      End If
    End Sub

    ''' <summary>
    ''' Before this resource is removed, each linked hardware output is reset to Unassigned, its
    ''' name is cleared and saved, and it is reconfigured on the device asynchronously, so no output
    ''' is left marked Floating for a deleted owner.
    ''' </summary>
    Public Overrides Sub Delete()
      For Each relation As ResourceRelationship In Me.GetRelationsAsSource(GetType(ShortStackHardwareOutputResource))
        Dim hardwareOutput As ShortStackHardwareOutputResource = CType(relation.ToResource, ShortStackHardwareOutputResource)
        hardwareOutput.SignalType.Value = OutputSignalType.Unassigned
        hardwareOutput.Name = Nothing
        hardwareOutput.Save()
        hardwareOutput.ConfigureDeviceAsync(Me.DevicePlatform)
      Next

      MyBase.Delete()
    End Sub

    ''' <summary>
    ''' Scans the linked hardware outputs and returns the first whose index equals the argument, or
    ''' Nothing if none matches. The unassigned index -1 therefore normally yields Nothing.
    ''' </summary>
    Public Function GetHardwareOutputResource(index As Integer) As ShortStackHardwareOutputResource
      For Each relation As ResourceRelationship In Me.GetRelationsAsSource(GetType(ShortStackHardwareOutputResource))
        If relation.ToResource.Index = index Then
          Return CType(relation.ToResource, ShortStackHardwareOutputResource)
        End If
      Next

      Return Nothing
    End Function

    ''' <summary>
    ''' Reuses a resource if possible, otherwise creates one. The pair of hardware outputs is linked
    ''' only when both target outputs exist, are inactive and are not already Floating; otherwise
    ''' the new resource keeps no output indexes and a message is logged. The result flag is True
    ''' only for a newly created resource.
    ''' </summary>
    Private Function InsertIntoProject(placeHolderInsertHelper As CodeSnippetPlaceHolderInsertHelper, prj As Project, preferredIndex As Integer, overrideConfiguration As Boolean) As CustomProjectResourceInsertionResult Implements ICustomProjectResourceInsertion.InsertIntoProject
      Dim result As CustomProjectResourceInsertionResult

      'Try to find a resource with the same index.
      Dim existingResource As ShortStackFloatingOutputResource = CType(prj.ResourceManager.GetResourceInfo(GetType(ShortStackFloatingOutputResource), Me.Index, True), ShortStackFloatingOutputResource)
      If existingResource IsNot Nothing Then
        ' An existing resource with this index is reused when it is the preferred one or nobody
        ' uses it. For example, with Index 3 and preferredIndex 5, an unused resource 3 in the
        ' target project is returned as is.
        If Me.Index = preferredIndex OrElse existingResource.ResourceUsers.Count = 0 Then
          result = New CustomProjectResourceInsertionResult(existingResource, False)
          Return result
        End If
      End If

      ' Next, a resource already present at the preferred index is returned instead of creating
      ' one.
      Dim targetResource As ShortStackFloatingOutputResource = CType(prj.ResourceManager.GetResourceInfo(Me.GetType(), preferredIndex), ShortStackFloatingOutputResource)
      If targetResource IsNot Nothing Then
        result = New CustomProjectResourceInsertionResult(targetResource, False)
        Return result
      End If
      Dim insertOpenCloseOutput As Boolean = True


      targetResource = CType(prj.ResourceManager.CreateNextResource(Me.GetType(), Nothing), ShortStackFloatingOutputResource)
      Dim openHR As ShortStackHardwareOutputResource = Nothing
      Dim closeHR As ShortStackHardwareOutputResource = Nothing
      Try
        openHR = CType(prj.ResourceManager.CreateInactiveResource(GetType(ShortStackHardwareOutputResource), CInt(OpenOutput.Value)), ShortStackHardwareOutputResource)
        closeHR = CType(prj.ResourceManager.CreateInactiveResource(GetType(ShortStackHardwareOutputResource), CInt(CloseOutput.Value)), ShortStackHardwareOutputResource)
      Catch ex As System.Exception
        insertOpenCloseOutput = False
      End Try
      If openHR IsNot Nothing Then
        ' An output that is active, or already marked Floating by another floating output, cannot
        ' be taken, so the pair is left unlinked.
        If openHR.Active OrElse (openHR.SignalType.Value = OutputSignalType.Floating) Then
          insertOpenCloseOutput = False
        End If
      End If
      If closeHR IsNot Nothing Then
        If closeHR.Active OrElse (closeHR.SignalType.Value = OutputSignalType.Floating) Then
          insertOpenCloseOutput = False
        End If
      End If

      ' Incoming bindings on the fresh resource are disposed before the settings are copied in.
      ObjectPropertyBindingHelper.DisposeContainerIncommingBindings(targetResource, True)
      Me.CopyTo(targetResource)
      targetResource.Name = Name
      targetResource.Description = Description

      ' The indexes CopyTo may have set are reset to -1, and every relation of the new resource is
      ' removed, so it owns no hardware outputs.
      If insertOpenCloseOutput = False Then
        targetResource.OpenOutput.Value = -1
        targetResource.CloseOutput.Value = -1
        targetResource.OpenOutput.Save()
        targetResource.CloseOutput.Save()
        For Each relation As ResourceRelationship In targetResource.GetRelationsAsSource
          prj.ResourceManager.RemoveRelation(relation.FromResource, relation.ToResource)
        Next
        ErrorManager.LogMessage("Unable to insert the resource """ & Name & """ because the Open or the Close Output is already used in the project.", "Floating resource", MessageSeverity.Information)
      Else
        'add a link to the open and close hardware outputs
        prj.ResourceManager.AddRelation(targetResource, openHR, ResourceRelationshipType.SingleOwnership)
        prj.ResourceManager.AddRelation(targetResource, closeHR, ResourceRelationshipType.SingleOwnership)
        '   copy the source of the floating output
        Dim target As ShortStackHardwareOutputResource = CType(Me.ResourceManager.CreateInactiveResource(GetType(ShortStackHardwareOutputResource), CInt(CloseOutput.Value)), ShortStackHardwareOutputResource)
        Dim source As ShortStackHardwareOutputResource = CType(Me.ResourceManager.CreateInactiveResource(GetType(ShortStackHardwareOutputResource), CInt(OpenOutput.Value)), ShortStackHardwareOutputResource)
        target.CopyTo(closeHR)
        source.CopyTo(openHR)
      End If

      'copy temporary hardware outputs
      Me.TemporaryCloseOutput.CopyTo(targetResource.TemporaryCloseOutput)
      Me.TemporaryOpenOutput.CopyTo(targetResource.TemporaryOpenOutput)
      targetResource.Save()


      result = New CustomProjectResourceInsertionResult(targetResource, True)

      Return result
    End Function

    ''' <summary>
    ''' Outputs unlinked by the last online save are pushed to the device first, then the list is
    ''' cleared so that each is pushed only once.
    ''' </summary>
    Protected Overrides Sub InternalConfigureDevice(platform As Platform)
      If m_OutputResourcesToDelete IsNot Nothing Then
        For Each outputR As ShortStackHardwareOutputResource In m_OutputResourcesToDelete
          outputR.ConfigureDeviceAsync(Me.DevicePlatform)
        Next
        m_OutputResourcesToDelete.Clear()
      End If

      MyBase.InternalConfigureDevice(platform)
    End Sub

    ''' <summary>
    ''' The output is found by a filter string; for example, CloseOutput 4 gives Index="4". A match
    ''' is removed from the list so the cleanup in InternalSave leaves it alone. Otherwise an
    ''' inactive output is created at that index, linked with single ownership, set up, filled from
    ''' TemporaryCloseOutput, saved and only then activated.
    ''' </summary>
    Private Sub UpdateCloseOutput(outputResourcesToDelete As PowerList(Of ShortStackHardwareOutputResource))
      Dim output As ShortStackHardwareOutputResource = outputResourcesToDelete.Find("Index=""" & CloseOutput.Value & """")

      If output IsNot Nothing Then
        outputResourcesToDelete.Remove(output)
        '  output resource already exists but has to be updated
        TemporaryCloseOutput.CopyTo(output)
        output.Name = CloseOutputName.Value
        output.SignalType.Value = OutputSignalType.Floating
        output.Save()
      Else
        '  created output resource
        output = CType(Me.ResourceManager.CreateInactiveResource(GetType(ShortStackHardwareOutputResource), CInt(CloseOutput.Value)), ShortStackHardwareOutputResource)
        Me.ResourceManager.AddRelation(Me, output, ResourceRelationshipType.SingleOwnership)
        output.SetupResource()
        TemporaryCloseOutput.CopyTo(output)
        output.Name = CloseOutputName.Value
        output.SignalType.Value = OutputSignalType.Floating
        output.Save()
        output.Active = True

      End If
    End Sub
    ''' <summary>
    ''' Same steps as UpdateCloseOutput, using OpenOutput, TemporaryOpenOutput and OpenOutputName.
    ''' </summary>
    Private Sub UpdateOpenOutput(outputResourcesToDelete As PowerList(Of ShortStackHardwareOutputResource))
      Dim output As ShortStackHardwareOutputResource = outputResourcesToDelete.Find("Index=""" & OpenOutput.Value & """")

      If output IsNot Nothing Then
        outputResourcesToDelete.Remove(output)
        '  output resource already exists but has to be updated
        TemporaryOpenOutput.CopyTo(output)
        output.Name = OpenOutputName.Value
        output.SignalType.Value = OutputSignalType.Floating
        output.Save()
      Else
        '  created output resource
        output = CType(Me.ResourceManager.CreateInactiveResource(GetType(ShortStackHardwareOutputResource), CInt(OpenOutput.Value)), ShortStackHardwareOutputResource)
        Me.ResourceManager.AddRelation(Me, output, ResourceRelationshipType.SingleOwnership)
        output.SetupResource()
        TemporaryOpenOutput.CopyTo(output)
        output.Name = OpenOutputName.Value
        output.SignalType.Value = OutputSignalType.Floating
        output.Save()
        output.Active = True

      End If
    End Sub
    Protected Overrides Sub InternalSave()
      MyBase.InternalSave()

      ' Reconciliation needs a manager and both indexes chosen. For example, with linked outputs
      ' 2, 3 and 7, Close 2 and Open 5: output 2 is updated, 5 is created, and 3 and 7 are left in
      ' the list for cleanup.
      If (Me.ResourceManager IsNot Nothing) AndAlso (CloseOutput.Value <> -1) AndAlso (OpenOutput.Value <> -1) Then
        m_OutputResourcesToDelete = New PowerList(Of ShortStackHardwareOutputResource)
        For Each relation As ResourceRelationship In Me.GetRelationsAsSource(GetType(ShortStackHardwareOutputResource))
          m_OutputResourcesToDelete.Add(CType(relation.ToResource, ShortStackHardwareOutputResource))
        Next

        '-- 1 -- create or update current Open and Close hardware outputs resource
        UpdateCloseOutput(m_OutputResourcesToDelete)
        UpdateOpenOutput(m_OutputResourcesToDelete)


        '-- 2 -- delete not assigned outputs resources
        For Each output As ShortStackHardwareOutputResource In m_OutputResourcesToDelete
          output.SignalType.Value = OutputSignalType.Unassigned
          output.Name = Nothing
          Me.ResourceManager.RemoveRelation(Me, output)
          output.Save()
        Next

        ' With no device or an offline device there is nothing to push, so the list is emptied and
        ' InternalConfigureDevice skips it.
        If (Me.DevicePlatform Is Nothing) OrElse (Me.DevicePlatform.DeviceIsOnline = False) Then
          m_OutputResourcesToDelete.Clear()
        End If

      End If

    End Sub
    ''' <summary>
    ''' On a rename, each linked hardware output raises a Name change with equal old and new values,
    ''' so listeners of those outputs refresh.
    ''' </summary>
    Protected Overrides Sub OnPropertyChanged(e As PropertyChangedEventArgs)
      MyBase.OnPropertyChanged(e)
      If e.PropertyName = "Name" Then
        For Each relation As ResourceRelationship In Me.GetRelationsAsSource(GetType(ShortStackHardwareOutputResource))
          relation.ToResource.NotifyPropertyChanged(New PropertyChangedEventArgs(relation.ToResource, "Name", relation.ToResource.Name, relation.ToResource.Name))
        Next
      End If
    End Sub

#End Region  ' Configurable resource

#Region "  Shortstack Resource  "
    ''' <summary>
    ''' DevicePlatform must be a ShortStackPlatform here, or the cast fails.
    ''' </summary>
    Public Function GetIOModuleNumber(index As Integer) As Integer
      Return ShortStackHardwareOutputResource.GetModuleNumber(CType(Me.DevicePlatform, ShortStackPlatform), index)
    End Function

    ''' <summary>
    ''' Returns at once if either index is negative, so an unassigned output skips every check.
    ''' </summary>
    Public Sub ValidateOutputIndexPair(index1 As Integer, index2 As Integer)
      If Math.Min(index1, index2) < 0 Then
        Exit Sub
      End If
      Dim maxOutput As Integer = DevicePlatform.GetMaximumNumberOfResource(GetType(ShortStackHardwareOutputResource))

      ' The message shows the number 1-based. For example, with maxOutput 8, index 8 is reported
      ' as number 9, out of range [min: 1, max: 8].
      If Math.Max(index1, index2) >= maxOutput Then
        Throw New Exception(String.Format("Resource '{0}': The new number '{1}' is out of range [min: {2}, max: {3}].", ResourceManager.GetResourceDisplayName(GetType(ShortStackHardwareOutputResource)), Math.Max(index1, index2) + 1, 1, maxOutput))
      End If

      ' Only on platforms with extended I/O must both outputs sit on the same I/O module.
      If CType(DevicePlatform, ShortStackPlatform).SupportsExtendedIO() AndAlso ShortStackHardwareOutputResource.GetModuleNumber(CType(DevicePlatform, ShortStackPlatform), index1) <> ShortStackHardwareOutputResource.GetModuleNumber(CType(DevicePlatform, ShortStackPlatform), index2) Then
        Throw New Exception("For a Floating Output, both outputs must be assigned to the same I/O module.")
      End If
    End Sub

#End Region


    ''' <summary>
    ''' Swapping is always allowed.
    ''' </summary>
    Public Overrides Function CanBeSwapped() As Boolean
      Return True
    End Function



    ''' <summary>
    ''' Renumbering is never allowed.
    ''' </summary>
    Public Overrides Function CanBeRenumbered() As Boolean
      Return False
    End Function

#End Region

  End Class
End Namespace
