' Converts I/O resource configurations in both directions between the module-based BacnetIP
' resources and the flat Bacnet and ShortStack resources. ConvertResourceTo picks one of twelve
' typed converters from the source's runtime type and the requested target type. Converters toward
' Bacnet or ShortStack create a new inactive resource at an index flattened by
' ConvertResourceIndexToNonModuleBasedIndex. Converters toward BacnetIP turn the flat index into a
' module number and an offset, make sure that IO module exists, and then either look up the
' hardware resource under the module or create a floating output in the module's band. Every
' converter brackets its copying with SuspendEvents/BeginUpdate and EndUpdate/Save/ResumeEvents,
' handles renamed or repacked properties explicitly, hands the rest to CopyResourceProperty, and
' logs a failing property without stopping.
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Configuration.ShortStack
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Properties
Imports NLog

Namespace Compatibility.IP
''' <summary>
''' Holds no fields. Each method works from its arguments, the project's ResourceManager and static
''' module lookups, so one instance can serve repeated conversions.
''' </summary>
Public Class BacnetIPIOResourceConverter
  Implements IResourceConverter

#Region "Public Methods"
  ''' <summary>
  ''' Converts an input/output resource to a target resource.
  ''' Use this method when you either cannot constraint the type of the source resource at compile time or when you need the action to behave uniformly for various types.
  ''' </summary>
  ''' <param name="fromResource">The resource to convert from</param>
  ''' <param name="toRessourceType">The type of resource to convert to</param>
  ''' <param name="project">The project to use for the conversion</param>
  ''' <param name="platform">The platform on which the resource resides</param>
  ''' <returns>The converted resource on suucess, null on failure</returns>
  ''' <remarks>
  ''' The following mapping is supported:
  ''' <list type="bullet">
  ''' <item><description><see cref=" BacnetIPHardwareInputResource  "/> -&gt; <see cref="BacnetHardwareInputResource"/></description></item>
  ''' <item><description><see cref=" BacnetIPHardwareOutputResource  "/> -&gt; <see cref="BacnetHardwareOutputResource"/></description></item>
  ''' <item><description><see cref=" BacnetIPFloatingOutputResource  "/> -&gt; <see cref="BacnetFloatingOutputResource"/></description></item>
  ''' <item><description><see cref=" BacnetIPHardwareInputResource  "/> -&gt; <see cref="ShortStackHardwareInputResource"/></description></item>
  ''' <item><description><see cref=" BacnetIPHardwareOutputResource  "/> -&gt; <see cref="ShortStackHardwareOutputResource"/></description></item>
  ''' <item><description><see cref=" BacnetIPFloatingOutputResource  "/> -&gt; <see cref="ShortStackFloatingOutputResource"/></description></item>
  ''' <item><description><see cref="BacnetHardwareInputResource"/> -&gt; <see cref=" BacnetIPHardwareInputResource "/></description></item>
  ''' <item><description><see cref="BacnetHardwareOutputResource"/> -&gt; <see cref=" BacnetIPHardwareOutputResource "/></description></item>
  ''' <item><description><see cref="BacnetFloatingOutputResource"/> -&gt; <see cref=" BacnetIPFloatingOutputResource "/></description></item>
  ''' <item><description><see cref="ShortStackHardwareInputResource"/> -&gt; <see cref=" BacnetIPHardwareInputResource "/></description></item>
  ''' <item><description><see cref="ShortStackHardwareOutputResource"/> -&gt; <see cref=" BacnetIPHardwareOutputResource "/></description></item>
  ''' <item><description><see cref="ShortStackFloatingOutputResource"/> -&gt; <see cref=" BacnetIPFloatingOutputResource "/></description></item>
  ''' </list>
  ''' </remarks>
  Public Function ConvertResourceTo(ByVal fromResource As Configuration.AdvancedConfigurableResource, ByVal toRessourceType As System.Type, project As Project, platform As Platform) As Configuration.AdvancedConfigurableResource Implements IResourceConverter.ConvertResourceTo
    ' Stays Nothing only when the chosen converter itself returns Nothing. Unsupported pairs never
    ' reach the Return because Case Else throws.
    Dim toResource As Configuration.AdvancedConfigurableResource = Nothing
    ' Cases are tested top to bottom and the first true one wins. TypeOf also matches subclasses
    ' of a source type. IsAssignableFrom accepts the listed target type or any type derived from
    ' it. Each fromResource argument is narrowed implicitly to the converter's parameter type, and
    ' the TypeOf test on the same line guarantees that narrowing succeeds.
    Select Case True
      Case TypeOf fromResource Is BacnetIPHardwareInputResource AndAlso GetType(Bacnet.BacnetHardwareInputResource).IsAssignableFrom(toRessourceType)
        toResource = ConvertHardwareInputToBacnet(fromResource, project, platform)
      Case TypeOf fromResource Is BacnetIPHardwareOutputResource AndAlso GetType(Bacnet.BacnetHardwareOutputResource).IsAssignableFrom(toRessourceType)
        toResource = ConvertHardwareOutputToBacnet(fromResource, project, platform)
      Case TypeOf fromResource Is BacnetIPFloatingOutputResource AndAlso GetType(Bacnet.BacnetFloatingOutputResource).IsAssignableFrom(toRessourceType)
        toResource = ConvertFloatingOutputToBacnet(fromResource, project, platform)
      ' The same three BacnetIP source types appear again here. Which converter runs depends only
      ' on whether the requested target belongs to the ShortStack or the Bacnet family.
      Case TypeOf fromResource Is BacnetIPHardwareInputResource AndAlso GetType(ShortStack.ShortStackHardwareInputResource).IsAssignableFrom(toRessourceType)
        toResource = ConvertHardwareInputToShortStack(fromResource, project, platform)
      Case TypeOf fromResource Is BacnetIPHardwareOutputResource AndAlso GetType(ShortStack.ShortStackHardwareOutputResource).IsAssignableFrom(toRessourceType)
        toResource = ConvertHardwareOutputToShortStack(fromResource, project, platform)
      Case TypeOf fromResource Is BacnetIPFloatingOutputResource AndAlso GetType(ShortStack.ShortStackFloatingOutputResource).IsAssignableFrom(toRessourceType)
        toResource = ConvertFloatingOutputToShortStack(fromResource, project, platform)
      ' From here the direction reverses: flat Bacnet and ShortStack sources become BacnetIP
      ' resources. These converters may return Nothing for disconnected inputs, unassigned
      ' outputs, or an index with no matching module resource.
      Case TypeOf fromResource Is Bacnet.BacnetHardwareInputResource AndAlso GetType(BacnetIPHardwareInputResource).IsAssignableFrom(toRessourceType)
        toResource = ConvertHardwareInputFromBacnet(fromResource, project, platform)
      Case TypeOf fromResource Is Bacnet.BacnetHardwareOutputResource AndAlso GetType(BacnetIPHardwareOutputResource).IsAssignableFrom(toRessourceType)
        toResource = ConvertHardwareOutputFromBacnet(fromResource, project, platform)
      Case TypeOf fromResource Is Bacnet.BacnetFloatingOutputResource AndAlso GetType(BacnetIPFloatingOutputResource).IsAssignableFrom(toRessourceType)
        toResource = ConvertFloatingOutputFromBacnet(fromResource, project, platform)
      Case TypeOf fromResource Is ShortStack.ShortStackHardwareInputResource AndAlso GetType(BacnetIPHardwareInputResource).IsAssignableFrom(toRessourceType)
        toResource = ConvertHardwareInputFromShortStack(fromResource, project, platform)
      Case TypeOf fromResource Is ShortStack.ShortStackHardwareOutputResource AndAlso GetType(BacnetIPHardwareOutputResource).IsAssignableFrom(toRessourceType)
        toResource = ConvertHardwareOutputFromShortStack(fromResource, project, platform)
      Case TypeOf fromResource Is ShortStack.ShortStackFloatingOutputResource AndAlso GetType(BacnetIPFloatingOutputResource).IsAssignableFrom(toRessourceType)
        toResource = ConvertFloatingOutputFromShortStack(fromResource, project, platform)
      Case Else
        ' Any pair not listed above ends here, including a cross-kind pair such as hardware input
        ' to floating output. A Nothing source also lands here, because TypeOf Nothing is False,
        ' and fromResource.GetType() then raises a NullReferenceException instead of this message.
        Throw New Exception(String.Format("Unsupported conversion from {0} to {1}", fromResource.[GetType]().FullName, toRessourceType.FullName))
    End Select

    Return toResource
  End Function

  ''' <summary>
  ''' Converts a <see cref="BacnetIPHardwareInputResource"/> to a <see cref="BacnetHardwareInputResource"/>
  ''' </summary>
  ''' <param name="fromResource">The resource to convert</param>
  ''' <param name="project">The project to use to get info about its resources</param>
  ''' <param name="platform">The target platform</param>
  ''' <returns>The converted resource</returns>
  Public Function ConvertHardwareInputToBacnet(ByVal fromResource As BacnetIPHardwareInputResource, ByVal project As Project, ByVal platform As Platform) As BacnetHardwareInputResource
    ' The target is a new inactive resource placed at the source's flattened index, so a source at
    ' index 103 becomes index 3. The helper catches and logs any exception from flattening or
    ' creation and returns Nothing in that case.
    Dim toResource = DirectCast(CreateNonModuleBasedResourceFromModuleBasedResource(fromResource, GetType(BacnetHardwareInputResource), project), BacnetHardwareInputResource)
    ' A failed creation ends the conversion before any property is touched.
    If toResource Is Nothing Then
      Return Nothing
    End If
    ' Events are suspended and an update batch is opened before any property changes. EndUpdate,
    ' Save and ResumeEvents near the end close these in reverse order, and no path between them
    ' returns early.
    toResource.SuspendEvents()
    toResource.BeginUpdate()
    LogManager.GetLogger("PlatformTraceSource").Info("Copying resource '{0}' into resource '{1}'.", fromResource.GetDefaultNameToDisplay(), toResource.GetDefaultNameToDisplay())
    ' The loop walks the source's properties, so only names the source carries are considered.
    ' Each property has its own Try: a failing value is logged, the matching target property stays
    ' as it was, and the loop moves on.
    For Each prop In fromResource.Properties
      Try
        Select Case prop.Name
          Case "ObjectName"
            ' The name is copied only when it was customized. If ObjectName still equals the
            ' source's default display name, the target keeps its own default name instead of
            ' inheriting the source type's one.
            If Not String.Equals(fromResource.ObjectName.Value, fromResource.GetDefaultNameToDisplay(), StringComparison.InvariantCulture) Then
              toResource.ObjectName.Value = fromResource.ObjectName.Value
            End If
          Case "ReverseAction"
            ' The BacnetIP booleans are packed by position into the flat Options list: 0
            ' ReverseAction, 1 UseFilter, 2 UseOverride, 3 CheckOutOfRange, 4 CheckSignalFault, 5
            ' UseBezierInterpolation. The From converters unpack the same positions, so both sides
            ' must change together.
            toResource.Options.Value(0).Value = fromResource.ReverseAction.Value
          Case "UseFilter"
            toResource.Options.Value(1).Value = fromResource.UseFilter.Value
          Case "UseOverride"
            toResource.Options.Value(2).Value = fromResource.UseOverride.Value
          Case "CheckOutOfRange"
            toResource.Options.Value(3).Value = fromResource.CheckOutOfRange.Value
          Case "CheckSignalFault"
            toResource.Options.Value(4).Value = fromResource.CheckSignalFault.Value
          Case "UseBezierInterpolation"
            toResource.Options.Value(5).Value = fromResource.UseBezierInterpolation.Value

          Case "LookupTable"
            ' Entries are copied pairwise up to the length of the shorter table. With 12 source
            ' entries and a 10-entry target, i runs from 0 to 9 and then Exit For drops entries 10
            ' and 11. With only 8 source entries, target entries 8 and 9 keep their values. Here
            ' the source holds its entries behind Entries.Value and the target indexes Entries
            ' directly.
            For i = 0 To fromResource.LookupTable.Value.Entries.Value.Count - 1
              If i >= toResource.LookupTable.Value.Entries.Count Then
                Exit For
              End If

              toResource.LookupTable.Value.Entries(i).XValue.Value = Convert.ToDouble(fromResource.LookupTable.Value.Entries.Value(i).XValue.Value)
              toResource.LookupTable.Value.Entries(i).YValue.Value = Convert.ToDouble(fromResource.LookupTable.Value.Entries.Value(i).YValue.Value)
            Next

          Case Else
            ' Any property not named above is copied by name. CopyResourceProperty skips it when
            ' the target has no property of that name.
            CopyResourceProperty(fromResource, toResource, prop.Name)
        End Select
      Catch ex As Exception
        ' The error names the resource and the property. The loop continues, so the caller still
        ' gets a non-Nothing result with that property left uncopied.
        LogManager.GetLogger("PlatformTraceSource").[Error]($"Unable to copy resource property '{fromResource.GetDefaultNameToDisplay()}.{prop.Name}'.", ex)
      End Try
    Next
    ' EndUpdate closes the batch before Save persists the resource, and events resume only after
    ' the save.
    toResource.EndUpdate()
    toResource.Save()
    toResource.ResumeEvents()
    Return toResource
  End Function

  ''' <summary>
  ''' Converts a <see cref="BacnetIPHardwareOutputResource"/> to a <see cref="BacnetHardwareOutputResource"/>
  ''' </summary>
  ''' <param name="fromResource">The resource to convert</param>
  ''' <param name="project">The project to use to get info about its resources</param>
  ''' <param name="platform">The target platform</param>
  ''' <returns>The converted resource</returns>
  Public Function ConvertHardwareOutputToBacnet(ByVal fromResource As BacnetIPHardwareOutputResource, ByVal project As Project, ByVal platform As Platform) As BacnetHardwareOutputResource
    ' Uses the same creation path as the hardware input case. Only the name and ReverseAction need
    ' explicit handling; every other output property is copied by name.
    Dim toResource = DirectCast(CreateNonModuleBasedResourceFromModuleBasedResource(fromResource, GetType(BacnetHardwareOutputResource), project), BacnetHardwareOutputResource)
    If toResource Is Nothing Then
      Return Nothing
    End If
    toResource.SuspendEvents()
    toResource.BeginUpdate()
    LogManager.GetLogger("PlatformTraceSource").Info("Copying resource '{0}' into resource '{1}'.", fromResource.GetDefaultNameToDisplay(), toResource.GetDefaultNameToDisplay())
    For Each prop In fromResource.Properties
      Try
        Select Case prop.Name
          Case "ObjectName"
            If Not String.Equals(fromResource.ObjectName.Value, fromResource.GetDefaultNameToDisplay(), StringComparison.InvariantCulture) Then
              toResource.ObjectName.Value = fromResource.ObjectName.Value
            End If
          Case "ReverseAction"
            ' Outputs use only option position 0, which carries ReverseAction.
            ' ConvertHardwareOutputFromBacnet reads the same position back.
            toResource.Options.Value(0).Value = fromResource.ReverseAction.Value

          Case Else
            CopyResourceProperty(fromResource, toResource, prop.Name)
        End Select
      Catch ex As Exception
        LogManager.GetLogger("PlatformTraceSource").[Error]($"Unable to copy resource property '{fromResource.GetDefaultNameToDisplay()}.{prop.Name}'.", ex)
      End Try
    Next
    toResource.EndUpdate()
    toResource.Save()
    toResource.ResumeEvents()
    Return toResource
  End Function

  ''' <summary>
  ''' Converts a <see cref="BacnetIPFloatingOutputResource"/> to a <see cref="BacnetFloatingOutputResource"/>
  ''' </summary>
  ''' <param name="fromResource">The resource to convert</param>
  ''' <param name="project">The project to use to get info about its resources</param>
  ''' <param name="platform">The target platform</param>
  ''' <returns>The converted resource</returns>
  Public Function ConvertFloatingOutputToBacnet(ByVal fromResource As BacnetIPFloatingOutputResource, ByVal project As Project, ByVal platform As Platform) As BacnetFloatingOutputResource
    ' The floating output is created at the flattened index of the floating resource itself. Its
    ' close and open outputs are translated separately inside the loop.
    Dim toResource = DirectCast(CreateNonModuleBasedResourceFromModuleBasedResource(fromResource, GetType(BacnetFloatingOutputResource), project), BacnetFloatingOutputResource)
    If toResource Is Nothing Then
      Return Nothing
    End If
    toResource.SuspendEvents()
    toResource.BeginUpdate()
    LogManager.GetLogger("PlatformTraceSource").Info("Copying resource '{0}' into resource '{1}'.", fromResource.GetDefaultNameToDisplay(), toResource.GetDefaultNameToDisplay())

    ' Fetched once before the loop so that CloseOutput and OpenOutput can both be resolved by
    ' Index from the same list of BacnetIP hardware outputs.
    Dim hwOutputResources = project.ResourceManager.GetResources(GetType(BacnetIPHardwareOutputResource), True, True)

    For Each prop In fromResource.Properties
      Try
        Select Case prop.Name
          Case "ObjectName"
            If Not String.Equals(fromResource.ObjectName.Value, fromResource.GetDefaultNameToDisplay(), StringComparison.InvariantCulture) Then
              ' Unlike the hardware converters, a custom name goes to the target's Name rather
              ' than to an ObjectName property.
              toResource.Name = fromResource.ObjectName.Value
            End If
          Case "CloseOutput"
            ' CloseOutput holds the Index of a BacnetIP hardware output. When that output is
            ' found, its index is flattened (102 becomes 2), and its Minimum, Maximum, COV
            ' settings and ObjectName are copied into the target's TemporaryCloseOutput.
            Dim closedResource = DirectCast(hwOutputResources.Find(Function(r) r.Index = fromResource.CloseOutput.Value), BacnetIPHardwareOutputResource)
            If closedResource IsNot Nothing Then
              toResource.CloseOutput.Value = ConvertResourceIndexToNonModuleBasedIndex(closedResource, project)
              toResource.TemporaryCloseOutput.Minimum.Value = closedResource.Minimum.Value
              toResource.TemporaryCloseOutput.Maximum.Value = closedResource.Maximum.Value
              toResource.TemporaryCloseOutput.CovPeriod.Value = closedResource.CovPeriod.Value
              toResource.TemporaryCloseOutput.CovMinSendTime.Value = closedResource.CovMinSendTime.Value
              toResource.TemporaryCloseOutput.CovIncrement.Value = closedResource.CovIncrement.Value
              toResource.TemporaryCloseOutput.ObjectName.Value = closedResource.ObjectName.Value
            Else
              ' -1 marks that there is no close output. This happens whenever the stored value
              ' matches no hardware output, including a source value that was already -1. The From
              ' converters test for the same -1.
              toResource.CloseOutput.Value = -1
            End If
          Case "OpenOutput"
            ' Mirrors the CloseOutput branch for the open side, resolving the output and filling
            ' TemporaryOpenOutput.
            Dim openedResource = DirectCast(hwOutputResources.Find(Function(r) r.Index = fromResource.OpenOutput.Value), BacnetIPHardwareOutputResource)
            If openedResource IsNot Nothing Then
              toResource.OpenOutput.Value = ConvertResourceIndexToNonModuleBasedIndex(openedResource, project)
              toResource.TemporaryOpenOutput.Minimum.Value = openedResource.Minimum.Value
              toResource.TemporaryOpenOutput.Maximum.Value = openedResource.Maximum.Value
              toResource.TemporaryOpenOutput.CovPeriod.Value = openedResource.CovPeriod.Value
              toResource.TemporaryOpenOutput.CovMinSendTime.Value = openedResource.CovMinSendTime.Value
              toResource.TemporaryOpenOutput.CovIncrement.Value = openedResource.CovIncrement.Value
              toResource.TemporaryOpenOutput.ObjectName.Value = openedResource.ObjectName.Value
            Else
              toResource.OpenOutput.Value = -1
            End If
          Case "InitSyncMode"
            ' The source's InitSyncMode value is assigned unchanged to Direction. The From
            ' converters assign Direction back to InitSyncMode.
            toResource.Direction.Value = fromResource.InitSyncMode.Value
          Case Else
            CopyResourceProperty(fromResource, toResource, prop.Name)
        End Select
      Catch ex As Exception
        LogManager.GetLogger("PlatformTraceSource").[Error]($"Unable to copy resource property '{fromResource.GetDefaultNameToDisplay()}.{prop.Name}'.", ex)
      End Try
    Next

    toResource.EndUpdate()
    toResource.Save()
    toResource.ResumeEvents()
    Return toResource
  End Function
  ''' <summary>
  ''' Converts a <see cref="BacnetIPHardwareInputResource"/> to a <see cref="ShortStackHardwareInputResource"/>
  ''' </summary>
  ''' <param name="fromResource">The resource to convert</param>
  ''' <param name="project">The project to use to get info about its resources</param>
  ''' <param name="platform">The target platform</param>
  ''' <returns>The converted resource</returns>
  Public Function ConvertHardwareInputToShortStack(ByVal fromResource As BacnetIPHardwareInputResource, ByVal project As Project, ByVal platform As Platform) As ShortStackHardwareInputResource
    ' Same steps as ConvertHardwareInputToBacnet, including the six option positions and the
    ' shorter-table rule. The differences are the target type and that a custom name is written to
    ' Name.
    Dim toResource = DirectCast(CreateNonModuleBasedResourceFromModuleBasedResource(fromResource, GetType(ShortStackHardwareInputResource), project), ShortStackHardwareInputResource)
    If toResource Is Nothing Then
      Return Nothing
    End If
    toResource.SuspendEvents()
    toResource.BeginUpdate()
    LogManager.GetLogger("PlatformTraceSource").Info("Copying resource '{0}' into resource '{1}'.", fromResource.GetDefaultNameToDisplay(), toResource.GetDefaultNameToDisplay())

    For Each prop In fromResource.Properties
      Try
        Select Case prop.Name
          Case "ObjectName"
            If Not String.Equals(fromResource.ObjectName.Value, fromResource.GetDefaultNameToDisplay(), StringComparison.InvariantCulture) Then
              toResource.Name = fromResource.ObjectName.Value
            End If
          Case "ReverseAction"
            ' Same option positions as the Bacnet target: 0 through 5 in the order ReverseAction,
            ' UseFilter, UseOverride, CheckOutOfRange, CheckSignalFault, UseBezierInterpolation.
            toResource.Options.Value(0).Value = fromResource.ReverseAction.Value
          Case "UseFilter"
            toResource.Options.Value(1).Value = fromResource.UseFilter.Value
          Case "UseOverride"
            toResource.Options.Value(2).Value = fromResource.UseOverride.Value
          Case "CheckOutOfRange"
            toResource.Options.Value(3).Value = fromResource.CheckOutOfRange.Value
          Case "CheckSignalFault"
            toResource.Options.Value(4).Value = fromResource.CheckSignalFault.Value
          Case "UseBezierInterpolation"
            toResource.Options.Value(5).Value = fromResource.UseBezierInterpolation.Value

          Case "LookupTable"
            ' Copies only up to the shorter of the two tables; extra source entries are dropped
            ' and extra target entries are left unchanged.
            For i = 0 To fromResource.LookupTable.Value.Entries.Value.Count - 1
              If i >= toResource.LookupTable.Value.Entries.Count Then
                Exit For
              End If

              toResource.LookupTable.Value.Entries(i).XValue.Value = Convert.ToDouble(fromResource.LookupTable.Value.Entries.Value(i).XValue.Value)
              toResource.LookupTable.Value.Entries(i).YValue.Value = Convert.ToDouble(fromResource.LookupTable.Value.Entries.Value(i).YValue.Value)
            Next

          Case Else
            CopyResourceProperty(fromResource, toResource, prop.Name)
        End Select
      Catch ex As Exception
        LogManager.GetLogger("PlatformTraceSource").[Error]($"Unable to copy resource property '{fromResource.GetDefaultNameToDisplay()}.{prop.Name}'.", ex)
      End Try
    Next

    toResource.EndUpdate()
    toResource.Save()
    toResource.ResumeEvents()
    Return toResource

  End Function

  ''' <summary>
  ''' Converts a <see cref="BacnetIPHardwareOutputResource"/> to a <see cref="ShortStackHardwareOutputResource"/>
  ''' </summary>
  ''' <param name="fromResource">The resource to convert</param>
  ''' <param name="project">The project to use to get info about its resources</param>
  ''' <param name="platform">The target platform</param>
  ''' <returns>The converted resource</returns>
  Public Function ConvertHardwareOutputToShortStack(ByVal fromResource As BacnetIPHardwareOutputResource, ByVal project As Project, ByVal platform As Platform) As ShortStackHardwareOutputResource
    ' Same creation and copy pattern as ConvertHardwareOutputToBacnet, with the custom name
    ' written to Name.
    Dim toResource = DirectCast(CreateNonModuleBasedResourceFromModuleBasedResource(fromResource, GetType(ShortStackHardwareOutputResource), project), ShortStackHardwareOutputResource)
    If toResource Is Nothing Then
      Return Nothing
    End If
    toResource.SuspendEvents()
    toResource.BeginUpdate()
    LogManager.GetLogger("PlatformTraceSource").Info("Copying resource '{0}' into resource '{1}'.", fromResource.GetDefaultNameToDisplay(), toResource.GetDefaultNameToDisplay())
    For Each prop In fromResource.Properties
      Try
        Select Case prop.Name
          Case "ObjectName"
            If Not String.Equals(fromResource.ObjectName.Value, fromResource.GetDefaultNameToDisplay(), StringComparison.InvariantCulture) Then
              toResource.Name = fromResource.ObjectName.Value
            End If
          Case "ReverseAction"
            ' Only position 0 of Options is set for outputs.
            toResource.Options.Value(0).Value = fromResource.ReverseAction.Value

          Case Else
            CopyResourceProperty(fromResource, toResource, prop.Name)
        End Select
      Catch ex As Exception
        LogManager.GetLogger("PlatformTraceSource").[Error]($"Unable to copy resource property '{fromResource.GetDefaultNameToDisplay()}.{prop.Name}'.", ex)
      End Try
    Next
    toResource.EndUpdate()
    toResource.Save()
    toResource.ResumeEvents()
    Return toResource
  End Function

  ''' <summary>
  ''' Converts a <see cref="BacnetIPFloatingOutputResource"/> to a <see cref="ShortStackFloatingOutputResource"/>
  ''' </summary>
  ''' <param name="fromResource">The resource to convert</param>
  ''' <param name="project">The project to use to get info about its resources</param>
  ''' <param name="platform">The target platform</param>
  ''' <returns>The converted resource</returns>
  Public Function ConvertFloatingOutputToShortStack(ByVal fromResource As BacnetIPFloatingOutputResource, ByVal project As Project, ByVal platform As Platform) As ShortStackFloatingOutputResource
    Dim toResource = DirectCast(CreateNonModuleBasedResourceFromModuleBasedResource(fromResource, GetType(ShortStackFloatingOutputResource), project), ShortStackFloatingOutputResource)
    If toResource Is Nothing Then
      Return Nothing
    End If
    toResource.SuspendEvents()
    toResource.BeginUpdate()
    LogManager.GetLogger("PlatformTraceSource").Info("Copying resource '{0}' into resource '{1}'.", fromResource.GetDefaultNameToDisplay(), toResource.GetDefaultNameToDisplay())

    ' Resolves close and open outputs against the BacnetIP hardware outputs, as in
    ' ConvertFloatingOutputToBacnet.
    Dim hwOutputResources = project.ResourceManager.GetResources(GetType(BacnetIPHardwareOutputResource), True, True)

    For Each prop In fromResource.Properties
      Try
        Select Case prop.Name
          Case "ObjectName"
            If Not String.Equals(fromResource.ObjectName.Value, fromResource.GetDefaultNameToDisplay(), StringComparison.InvariantCulture) Then
              toResource.Name = fromResource.ObjectName.Value
            End If
          Case "CloseOutput"
            Dim closedResource = DirectCast(hwOutputResources.Find(Function(r) r.Index = fromResource.CloseOutput.Value), BacnetIPHardwareOutputResource)
            If closedResource IsNot Nothing Then
              ' The indices and limits are stored through CDbl for the ShortStack target. Unlike
              ' the Bacnet target, TemporaryCloseOutput receives no ObjectName here.
              toResource.CloseOutput.Value = CDbl(ConvertResourceIndexToNonModuleBasedIndex(closedResource, project))
              toResource.TemporaryCloseOutput.Minimum.Value = CDbl(closedResource.Minimum.Value)
              toResource.TemporaryCloseOutput.Maximum.Value = CDbl(closedResource.Maximum.Value)
              toResource.TemporaryCloseOutput.CovPeriod.Value = closedResource.CovPeriod.Value
              toResource.TemporaryCloseOutput.CovMinSendTime.Value = closedResource.CovMinSendTime.Value
              toResource.TemporaryCloseOutput.CovIncrement.Value = closedResource.CovIncrement.Value
            Else
              ' -1 again means no close output could be resolved.
              toResource.CloseOutput.Value = -1
            End If
          Case "OpenOutput"
            Dim openedResource = DirectCast(hwOutputResources.Find(Function(r) r.Index = fromResource.OpenOutput.Value), BacnetIPHardwareOutputResource)
            If openedResource IsNot Nothing Then
              ' Open side: the flattened index and the Double-converted limits go to OpenOutput
              ' and TemporaryOpenOutput.
              toResource.OpenOutput.Value = CDbl(ConvertResourceIndexToNonModuleBasedIndex(openedResource, project))
              toResource.TemporaryOpenOutput.Minimum.Value = CDbl(openedResource.Minimum.Value)
              toResource.TemporaryOpenOutput.Maximum.Value = CDbl(openedResource.Maximum.Value)
              toResource.TemporaryOpenOutput.CovPeriod.Value = openedResource.CovPeriod.Value
              toResource.TemporaryOpenOutput.CovMinSendTime.Value = openedResource.CovMinSendTime.Value
              toResource.TemporaryOpenOutput.CovIncrement.Value = openedResource.CovIncrement.Value
            Else
              toResource.OpenOutput.Value = -1
            End If
          Case "InitSyncMode"
            ' InitSyncMode is carried into Direction unchanged, as for the Bacnet target.
            toResource.Direction.Value = fromResource.InitSyncMode.Value
          Case Else
            CopyResourceProperty(fromResource, toResource, prop.Name)
        End Select
      Catch ex As Exception
        LogManager.GetLogger("PlatformTraceSource").[Error]($"Unable to copy resource property '{fromResource.GetDefaultNameToDisplay()}.{prop.Name}'.", ex)
      End Try
    Next

    toResource.EndUpdate()
    toResource.Save()
    toResource.ResumeEvents()
    Return toResource
  End Function

  ''' <summary>
  ''' Converts a <see cref="BacnetHardwareInputResource"/> to a <see cref="BacnetIPHardwareInputResource"/>
  ''' </summary>
  ''' <param name="fromResource">The resource to convert</param>
  ''' <param name="project">The project</param>
  ''' <param name="platform">The target platform</param>
  ''' <returns>The converted resource</returns>
  Public Function ConvertHardwareInputFromBacnet(ByVal fromResource As BacnetHardwareInputResource, ByVal project As Project, ByVal platform As Platform) As BacnetIPHardwareInputResource
    ' A disconnected Bacnet input has no BacnetIP counterpart. Nothing is returned before any
    ' module or resource is touched, and ConvertResourceTo passes that Nothing on.
    If fromResource.SignalInterpretation.Value = Bacnet.InputSignalInterpretation.Disconnected Then
      Return Nothing
    End If

    ' Hardware inputs are not created here. The helper maps the flat index to a module and an
    ' offset, ensures that IO module exists, and returns the module's existing input with that
    ' module-based index, or Nothing if the module has none.
    Dim toResource = DirectCast(CreateModuleBasedInputResourceFromNonModuleBasedResource(fromResource, GetType(BacnetIPHardwareInputResource), project), BacnetIPHardwareInputResource)
    If toResource Is Nothing Then
      Return Nothing
    End If

    toResource.SuspendEvents()
    toResource.BeginUpdate()
    LogManager.GetLogger("PlatformTraceSource").Info("Copying resource '{0}' into resource '{1}'.", fromResource.GetDefaultNameToDisplay(), toResource.GetDefaultNameToDisplay())
    ' Same per-property Try pattern as the To converters; here Options and LookupTable are
    ' expanded instead of packed.
    For Each prop In fromResource.Properties
      Try
        Select Case prop.Name
          Case "ObjectName"
            If Not String.Equals(fromResource.ObjectName.Value, fromResource.GetDefaultNameToDisplay(), StringComparison.InvariantCulture) Then
              toResource.ObjectName.Value = fromResource.ObjectName.Value
            End If
          Case "Options"
            ' Unpacks the six Options positions into the separate BacnetIP booleans, in the same
            ' order ConvertHardwareInputToBacnet packs them.
            toResource.ReverseAction.Value = fromResource.Options.Value(0).Value
            toResource.UseFilter.Value = fromResource.Options.Value(1).Value
            toResource.UseOverride.Value = fromResource.Options.Value(2).Value
            toResource.CheckOutOfRange.Value = fromResource.Options.Value(3).Value
            toResource.CheckSignalFault.Value = fromResource.Options.Value(4).Value
            toResource.UseBezierInterpolation.Value = fromResource.Options.Value(5).Value

          Case "LookupTable"
            ' Same shorter-table rule with the sides swapped: the source indexes Entries directly
            ' and the target holds its entries behind Entries.Value.
            For i = 0 To fromResource.LookupTable.Value.Entries.Count - 1
              If i >= toResource.LookupTable.Value.Entries.Value.Count Then
                Exit For
              End If

              ' Convert.ToSingle converts each X and Y value before it is stored in the BacnetIP
              ' table.
              toResource.LookupTable.Value.Entries.Value(i).XValue.Value = Convert.ToSingle(fromResource.LookupTable.Value.Entries(i).XValue.Value)
              toResource.LookupTable.Value.Entries.Value(i).YValue.Value = Convert.ToSingle(fromResource.LookupTable.Value.Entries(i).YValue.Value)
            Next

          Case Else
            CopyResourceProperty(fromResource, toResource, prop.Name)
        End Select
      Catch ex As Exception
        LogManager.GetLogger("PlatformTraceSource").[Error]($"Unable to copy resource property '{fromResource.GetDefaultNameToDisplay()}.{prop.Name}'.", ex)
      End Try
    Next
    ' Runs after the loop so that it overrides whatever the by-name copy wrote. A fast-pulse input
    ' becomes a plain resistance input: FastPulseActive is turned off and the signal range runs
    ' from 0 up to MaximumValueForSignalType, which is read only after SignalType has been
    ' assigned.
    If fromResource.SignalInterpretation.Value = Bacnet.InputSignalInterpretation.Pulse AndAlso fromResource.FastPulseActive.Value Then
      toResource.FastPulseActive.Value = False
      toResource.SignalType.Value = BacnetIPInputSignalType.Resistance
      toResource.SignalLowLimit.Value = 0
      toResource.SignalHighLimit.Value = toResource.MaximumValueForSignalType
    End If
    toResource.EndUpdate()
    toResource.Save()
    toResource.ResumeEvents()
    Return toResource
  End Function

  ''' <summary>
  ''' Converts a <see cref="BacnetHardwareOutputResource"/> to a <see cref="BacnetIPHardwareOutputResource"/>
  ''' </summary>
  ''' <param name="fromResource">The resource to convert</param>
  ''' <param name="project">The project</param>
  ''' <param name="platform">The target platform</param>
  ''' <returns>The converted resource</returns>
  Public Function ConvertHardwareOutputFromBacnet(ByVal fromResource As BacnetHardwareOutputResource, ByVal project As Project, ByVal platform As Platform) As BacnetIPHardwareOutputResource
    ' An output with no assigned signal type is not converted and yields Nothing, so no module is
    ' created for it.
    If fromResource.SignalType.Value = Bacnet.OutputSignalType.Unassigned Then
      Return Nothing
    End If

    ' As on the input side, this returns the IO module's existing output at the module-based index
    ' rather than creating one.
    Dim toResource = DirectCast(CreateModuleBasedOutputResourceFromNonModuleBasedResource(fromResource, GetType(BacnetIPHardwareOutputResource), project), BacnetIPHardwareOutputResource)
    If toResource Is Nothing Then
      Return Nothing
    End If
    toResource.SuspendEvents()
    toResource.BeginUpdate()
    LogManager.GetLogger("PlatformTraceSource").Info("Copying resource '{0}' into resource '{1}'.", fromResource.GetDefaultNameToDisplay(), toResource.GetDefaultNameToDisplay())

    For Each prop In fromResource.Properties
      Try
        Select Case prop.Name
          Case "ObjectName"
            If Not String.Equals(fromResource.ObjectName.Value, fromResource.GetDefaultNameToDisplay(), StringComparison.InvariantCulture) Then
              toResource.ObjectName.Value = fromResource.ObjectName.Value
            End If
          Case "SignalType"
            ' A Digital Bacnet output becomes Unassigned on the BacnetIP side. Every other signal
            ' type goes through the by-name copy.
            If fromResource.SignalType.Value = Bacnet.OutputSignalType.Digital Then
              toResource.SignalType.Value = BacnetIPOutputSignalType.Unassigned
            Else
              CopyResourceProperty(fromResource, toResource, prop.Name)
            End If
          Case "Options"
            ' Only position 0 of Options is read; the remaining positions are ignored for outputs.
            toResource.ReverseAction.Value = fromResource.Options.Value(0).Value
          Case Else
            CopyResourceProperty(fromResource, toResource, prop.Name)
        End Select
      Catch ex As Exception
        LogManager.GetLogger("PlatformTraceSource").[Error]($"Unable to copy resource property '{fromResource.GetDefaultNameToDisplay()}.{prop.Name}'.", ex)
      End Try
    Next

    toResource.EndUpdate()
    toResource.Save()
    toResource.ResumeEvents()
    Return toResource
  End Function

  ''' <summary>
  ''' Converts a <see cref="BacnetFloatingOutputResource"/> to a <see cref="BacnetIPFloatingOutputResource"/>
  ''' </summary>
  ''' <param name="fromResource">The resource to convert</param>
  ''' <param name="project">The project</param>
  ''' <param name="platform">The target platform</param>
  ''' <returns>The converted resource</returns>
  Public Function ConvertFloatingOutputFromBacnet(ByVal fromResource As BacnetFloatingOutputResource, ByVal project As Project, ByVal platform As Platform) As BacnetIPFloatingOutputResource
    ' Declared outside the Try so the copy section below can use the resource created inside it.
    Dim toResource As BacnetIPFloatingOutputResource = Nothing
    Try
      ' moduleIndex receives the close output's combined module-based index, such as 302.
      ' moduleResourceOffset is passed as the ByRef moduleIndex argument of
      ' ConvertOutputIndexToModuleBasedIndex, so it receives the module number, such as 2. If the
      ' close output is unset or not found, they keep -1 and 0.
      Dim moduleIndex As Integer = -1
      Dim moduleResourceOffset = 0
      ' A value of -1 means the floating output has no close output, so no lookup is done.
      If fromResource.CloseOutput.Value <> -1 Then
        Dim closedResource As Bacnet.BacnetHardwareOutputResource = Nothing
        ' Finds the Bacnet hardware output whose Index equals the stored CloseOutput value. A
        ' value that matches no output leaves moduleIndex at -1.
        closedResource = DirectCast(project.ResourceManager.GetResources(GetType(BacnetHardwareOutputResource), True, True).Find(Function(r) r.Index = fromResource.CloseOutput.Value), BacnetHardwareOutputResource)
        If closedResource IsNot Nothing Then
          ' If no module reports any outputs, the call returns -1. That also leaves moduleIndex at
          ' -1, so the close output counts as unresolved.
          moduleIndex = ConvertOutputIndexToModuleBasedIndex(closedResource, project, moduleResourceOffset)
        End If
      End If
      ' Same pair for the open output: oModuleIndex gets the combined index and
      ' oModuleResourceOffset gets the module number.
      Dim oModuleIndex As Integer = -1
      Dim oModuleResourceOffset = 0
      If fromResource.OpenOutput.Value <> -1 Then
        Dim openedResource As Bacnet.BacnetHardwareOutputResource = Nothing
        openedResource = DirectCast(project.ResourceManager.GetResources(GetType(BacnetHardwareOutputResource), True, True).Find(Function(r) r.Index = fromResource.OpenOutput.Value), BacnetHardwareOutputResource)
        If openedResource IsNot Nothing Then

          oModuleIndex = ConvertOutputIndexToModuleBasedIndex(openedResource, project, oModuleResourceOffset)
        End If
      End If

      ' The close output's module is used when it resolved; otherwise the open output's module is
      ' used. If neither resolved, oModuleResourceOffset is still 0, so module 0 is chosen. For
      ' example, a close output in module 2 and an open output in module 1 give moduleId 2.
      Dim moduleId = If(moduleIndex <> -1, moduleResourceOffset, oModuleResourceOffset)
      ' The floating output must belong to an IO module. If no module with this number exists, one
      ' is created inactive, given its default module id, and saved before use.
      Dim ioModule = DirectCast(project.ResourceManager.GetResourceInfo(GetType(BacnetIPIOModuleResource), moduleId, True), BacnetIPIOModuleResource)
      If ioModule Is Nothing Then
        ioModule = DirectCast(project.ResourceManager.CreateInactiveResource(GetType(BacnetIPIOModuleResource), moduleId), BacnetIPIOModuleResource)
        ioModule.ModuleId.Value = BacnetIPIOModuleResource.GetDefaultIOModuleId(ioModule)
        ioModule.Save()
      End If
      'get index for new resource 
      Dim nIndex = (moduleId + 1) * 100
      ' New floating outputs are numbered inside the module's band, so the first one in module 1
      ' gets (1 + 1) * 100 = 200. If the module already has floating outputs, they are sorted by
      ' Index so that Last() is the highest, and the new output takes the next number: existing
      ' 200 and 201 give 202.
      Dim existingFloatingOutputs = ioModule.GetFloatingOutputResources()
      If existingFloatingOutputs.Count <> 0 Then
        existingFloatingOutputs.Sort(Function(m1, m2) m1.Index.CompareTo(m2.Index))
        nIndex = existingFloatingOutputs.Last().Index + 1
      End If
      ' Any exception here or earlier in the Try is logged by the Catch below, and the method
      ' returns Nothing.
      toResource = DirectCast(project.ResourceManager.CreateInactiveResource(GetType(BacnetIPFloatingOutputResource), nIndex), BacnetIPFloatingOutputResource)

      ' Registers the IO module as the single owner of the new floating output.
      project.ResourceManager.AddRelation(ioModule, toResource, ResourceRelationshipType.SingleOwnership)

      ' An output is wired only when it lives on the chosen module. With the close output on
      ' module 2 and the open output on module 1, OpenOutput is left unset. The stored value is
      ' the combined module-based index, not the flat one.
      If oModuleIndex <> -1 AndAlso oModuleResourceOffset = ioModule.Index Then
        toResource.OpenOutput.Value = oModuleIndex
      End If
      If moduleIndex <> -1 AndAlso moduleResourceOffset = ioModule.Index Then
        toResource.CloseOutput.Value = moduleIndex
      End If
    Catch ex As Exception
      ' Creation failures end the conversion with Nothing before any property is copied.
      LogManager.GetLogger("PlatformTraceSource").[Error]($"Unable to create new resource of type '{GetType(BacnetIPFloatingOutputResource).FullName}'", ex)
      Return Nothing
    End Try

    toResource.SuspendEvents()
    toResource.BeginUpdate()
    LogManager.GetLogger("PlatformTraceSource").Info("Copying resource '{0}' into resource '{1}'.", fromResource.GetDefaultNameToDisplay(), toResource.GetDefaultNameToDisplay())
    Try
      ' The name goes into ObjectName only when it was customized, meaning it is neither the
      ' default display name nor the label "Floating Pair N" with N = Index + 1. For example,
      ' "Floating Pair 3" at index 2 is not copied.
      If Not String.Equals(fromResource.Name, fromResource.GetDefaultNameToDisplay(), StringComparison.InvariantCulture) AndAlso
         Not String.Equals(fromResource.Name, "Floating Pair " & (fromResource.Index + 1), StringComparison.InvariantCulture) Then
        toResource.ObjectName.Value = fromResource.Name
      End If
    Catch ex As Exception
      LogManager.GetLogger("PlatformTraceSource").[Error]($"Unable to copy the resource name of {fromResource.GetDefaultNameToDisplay()}.", ex)
    End Try
    For Each prop In fromResource.Properties
      Try
        Select Case prop.Name
          ' Both outputs were already resolved and assigned during creation, so the by-name copy
          ' must not overwrite them with flat indices.
          Case "CloseOutput", "OpenOutput"
            'done separetely
          Case "Direction"
            ' Direction is written back to InitSyncMode, the reverse of the assignment in
            ' ConvertFloatingOutputToBacnet.
            toResource.InitSyncMode.Value = fromResource.Direction.Value
          Case Else
            CopyResourceProperty(fromResource, toResource, prop.Name)
        End Select
      Catch ex As Exception
        LogManager.GetLogger("PlatformTraceSource").[Error]($"Unable to copy resource property '{fromResource.GetDefaultNameToDisplay()}.{prop.Name}'.", ex)
      End Try
    Next

    toResource.EndUpdate()
    toResource.Save()
    toResource.ResumeEvents()
    Return toResource
  End Function

  ''' <summary>
  ''' Converts a <see cref="ShortStackHardwareInputResource"/> to a <see cref="BacnetIPHardwareInputResource"/>
  ''' </summary>
  ''' <param name="fromResource">The resource to convert</param>
  ''' <param name="project">The project</param>
  ''' <param name="platform">The target platform</param>
  ''' <returns>The converted resource</returns>
  Public Function ConvertHardwareInputFromShortStack(ByVal fromResource As ShortStackHardwareInputResource, ByVal project As Project, ByVal platform As Platform) As BacnetIPHardwareInputResource
    ' Same disconnected check as the Bacnet input path, using the ShortStack enumeration.
    If fromResource.SignalInterpretation.Value = ShortStack.InputSignalInterpretation.Disconnected Then
      Return Nothing
    End If

    ' Looks up the existing BacnetIP input under the module that the flat index maps to, as in
    ' ConvertHardwareInputFromBacnet.
    Dim toResource = DirectCast(CreateModuleBasedInputResourceFromNonModuleBasedResource(fromResource, GetType(BacnetIPHardwareInputResource), project), BacnetIPHardwareInputResource)
    If toResource Is Nothing Then
      Return Nothing
    End If

    toResource.SuspendEvents()
    toResource.BeginUpdate()
    LogManager.GetLogger("PlatformTraceSource").Info("Copying resource '{0}' into resource '{1}'.", fromResource.GetDefaultNameToDisplay(), toResource.GetDefaultNameToDisplay())
    Try
      ' The name comes from fromResource.Name and is copied once, before the property loop. It has
      ' its own Try, so a failure here does not stop the properties from being copied.
      If Not String.Equals(fromResource.Name, fromResource.GetDefaultNameToDisplay(), StringComparison.InvariantCulture) Then
        toResource.ObjectName.Value = fromResource.Name
      End If
    Catch ex As Exception
      LogManager.GetLogger("PlatformTraceSource").[Error]($"Unable to copy the resource name of {fromResource.GetDefaultNameToDisplay()}.", ex)
    End Try

    For Each prop In fromResource.Properties
      Try
        Select Case prop.Name
          Case "Options"
            ' Same six-position unpacking as ConvertHardwareInputFromBacnet.
            toResource.ReverseAction.Value = fromResource.Options.Value(0).Value
            toResource.UseFilter.Value = fromResource.Options.Value(1).Value
            toResource.UseOverride.Value = fromResource.Options.Value(2).Value
            toResource.CheckOutOfRange.Value = fromResource.Options.Value(3).Value
            toResource.CheckSignalFault.Value = fromResource.Options.Value(4).Value
            toResource.UseBezierInterpolation.Value = fromResource.Options.Value(5).Value

          Case "LookupTable"
            ' The shorter of the two tables bounds the copy, and each value passes through
            ' Convert.ToSingle.
            For i = 0 To fromResource.LookupTable.Value.Entries.Count - 1
              If i >= toResource.LookupTable.Value.Entries.Value.Count Then
                Exit For
              End If

              toResource.LookupTable.Value.Entries.Value(i).XValue.Value = Convert.ToSingle(fromResource.LookupTable.Value.Entries(i).XValue.Value)
              toResource.LookupTable.Value.Entries.Value(i).YValue.Value = Convert.ToSingle(fromResource.LookupTable.Value.Entries(i).YValue.Value)
            Next

          Case Else
            CopyResourceProperty(fromResource, toResource, prop.Name)
        End Select
      Catch ex As Exception
        LogManager.GetLogger("PlatformTraceSource").[Error]($"Unable to copy resource property '{fromResource.GetDefaultNameToDisplay()}.{prop.Name}'.", ex)
      End Try
    Next

    ' Same fast-pulse rewrite as the Bacnet input path, applied after the loop so that it wins
    ' over the by-name copy.
    If fromResource.SignalInterpretation.Value = ShortStack.InputSignalInterpretation.Pulse AndAlso fromResource.FastPulseActive.Value Then
      toResource.FastPulseActive.Value = False
      toResource.SignalType.Value = BacnetIPInputSignalType.Resistance
      toResource.SignalLowLimit.Value = 0
      toResource.SignalHighLimit.Value = toResource.MaximumValueForSignalType
    End If
    toResource.EndUpdate()
    toResource.Save()
    toResource.ResumeEvents()
    Return toResource
  End Function

  ''' <summary>
  ''' Converts a <see cref="ShortStackHardwareOutputResource"/> to a <see cref="BacnetIPHardwareOutputResource"/>
  ''' </summary>
  ''' <param name="fromResource">The resource to convert</param>
  ''' <param name="project">The project</param>
  ''' <param name="platform">The target platform</param>
  ''' <returns>The converted resource</returns>
  Public Function ConvertHardwareOutputFromShortStack(ByVal fromResource As ShortStackHardwareOutputResource, ByVal project As Project, ByVal platform As Platform) As BacnetIPHardwareOutputResource
    ' An unassigned ShortStack output is not converted.
    If fromResource.SignalType.Value = ShortStack.OutputSignalType.Unassigned Then
      Return Nothing
    End If

    Dim toResource = DirectCast(CreateModuleBasedOutputResourceFromNonModuleBasedResource(fromResource, GetType(BacnetIPHardwareOutputResource), project), BacnetIPHardwareOutputResource)
    If toResource Is Nothing Then
      Return Nothing
    End If
    toResource.SuspendEvents()
    toResource.BeginUpdate()
    LogManager.GetLogger("PlatformTraceSource").Info("Copying resource '{0}' into resource '{1}'.", fromResource.GetDefaultNameToDisplay(), toResource.GetDefaultNameToDisplay())
    Try
      ' A custom name is taken from Name and copied once, ahead of the loop, in its own Try.
      If Not String.Equals(fromResource.Name, fromResource.GetDefaultNameToDisplay(), StringComparison.InvariantCulture) Then
        toResource.ObjectName.Value = fromResource.Name
      End If
    Catch ex As Exception
      LogManager.GetLogger("PlatformTraceSource").[Error]($"Unable to copy the resource name of {fromResource.GetDefaultNameToDisplay()}.", ex)
    End Try
    For Each prop In fromResource.Properties
      Try
        Select Case prop.Name
          Case "SignalType"
            ' Digital becomes Unassigned here too; other signal types take the by-name copy.
            If fromResource.SignalType.Value = ShortStack.OutputSignalType.Digital Then
              toResource.SignalType.Value = BacnetIPOutputSignalType.Unassigned
            Else
              CopyResourceProperty(fromResource, toResource, prop.Name)
            End If
          Case "Options"
            toResource.ReverseAction.Value = fromResource.Options.Value(0).Value
          Case Else
            CopyResourceProperty(fromResource, toResource, prop.Name)
        End Select
      Catch ex As Exception
        LogManager.GetLogger("PlatformTraceSource").[Error]($"Unable to copy resource property '{fromResource.GetDefaultNameToDisplay()}.{prop.Name}'.", ex)
      End Try
    Next

    toResource.EndUpdate()
    toResource.Save()
    toResource.ResumeEvents()
    Return toResource

  End Function

  ''' <summary>
  ''' Converts a <see cref="ShortStackFloatingOutputResource"/> to a <see cref="BacnetIPFloatingOutputResource"/>
  ''' </summary>
  ''' <param name="fromResource">The resource to convert</param>
  ''' <param name="project">The project to use to get info about its resources</param>
  ''' <param name="platform">The target platform</param>
  ''' <returns>The converted resource</returns>
  Public Function ConvertFloatingOutputFromShortStack(ByVal fromResource As ShortStackFloatingOutputResource, ByVal project As Project, ByVal platform As Platform) As BacnetIPFloatingOutputResource
    Dim toResource As BacnetIPFloatingOutputResource = Nothing
    Try
      Dim moduleIndex As Integer = -1
      Dim moduleResourceOffset = 0
      If fromResource.CloseOutput.Value <> -1 Then
        Dim closedResource As ShortStackHardwareOutputResource = Nothing
        ' Same resolution as ConvertFloatingOutputFromBacnet, except that the close output is
        ' looked up among ShortStack hardware outputs. moduleResourceOffset receives the module
        ' number and moduleIndex the combined index.
        closedResource = DirectCast(project.ResourceManager.GetResources(GetType(ShortStackHardwareOutputResource), True, True).Find(Function(r) r.Index = fromResource.CloseOutput.Value), ShortStackHardwareOutputResource)
        If closedResource IsNot Nothing Then
          moduleIndex = ConvertOutputIndexToModuleBasedIndex(closedResource, project, moduleResourceOffset)
        End If
      End If
      Dim oModuleIndex As Integer = -1
      Dim oModuleResourceOffset = 0
      If fromResource.OpenOutput.Value <> -1 Then
        Dim openedResource As ShortStackHardwareOutputResource = Nothing
        ' The open output is resolved the same way into oModuleIndex and oModuleResourceOffset.
        openedResource = DirectCast(project.ResourceManager.GetResources(GetType(ShortStackHardwareOutputResource), True, True).Find(Function(r) r.Index = fromResource.OpenOutput.Value), ShortStackHardwareOutputResource)
        If openedResource IsNot Nothing Then
          oModuleIndex = ConvertOutputIndexToModuleBasedIndex(openedResource, project, oModuleResourceOffset)
        End If
      End If
      'we take first the module where the close output belong as the close output is used to calculate the channel for the floating resource
      Dim moduleId = If(moduleIndex <> -1, moduleResourceOffset, oModuleResourceOffset)
      ' A missing IO module with the chosen number is created inactive, given its default id, and
      ' saved.
      Dim ioModule = DirectCast(project.ResourceManager.GetResourceInfo(GetType(BacnetIPIOModuleResource), moduleId, True), BacnetIPIOModuleResource)
      If ioModule Is Nothing Then
        ioModule = DirectCast(project.ResourceManager.CreateInactiveResource(GetType(BacnetIPIOModuleResource), moduleId), BacnetIPIOModuleResource)
        ioModule.ModuleId.Value = BacnetIPIOModuleResource.GetDefaultIOModuleId(ioModule)
        ioModule.Save()
      End If
      'get index for new resource 
      Dim nIndex = (moduleId + 1) * 100
      ' First output in module m gets (m + 1) * 100. Otherwise the new output takes the highest
      ' existing Index in the module plus one.
      Dim existingFloatingOutputs = ioModule.GetFloatingOutputResources()
      If existingFloatingOutputs.Count <> 0 Then
        existingFloatingOutputs.Sort(Function(m1, m2) m1.Index.CompareTo(m2.Index))
        nIndex = existingFloatingOutputs.Last().Index + 1
      End If
      toResource = DirectCast(project.ResourceManager.CreateInactiveResource(GetType(BacnetIPFloatingOutputResource), nIndex), BacnetIPFloatingOutputResource)

      project.ResourceManager.AddRelation(ioModule, toResource, ResourceRelationshipType.SingleOwnership)

      ' Open and close outputs are assigned only when they resolved to the chosen module.
      If oModuleIndex <> -1 AndAlso oModuleResourceOffset = ioModule.Index Then
        toResource.OpenOutput.Value = oModuleIndex
      End If
      If moduleIndex <> -1 AndAlso moduleResourceOffset = ioModule.Index Then
        toResource.CloseOutput.Value = moduleIndex
      End If
    Catch ex As Exception
      LogManager.GetLogger("PlatformTraceSource").[Error]($"Unable to create new resource of type '{GetType(BacnetIPFloatingOutputResource).FullName}'", ex)
      Return Nothing
    End Try
    toResource.SuspendEvents()
    toResource.BeginUpdate()
    LogManager.GetLogger("PlatformTraceSource").Info("Copying resource '{0}' into resource '{1}'.", fromResource.GetDefaultNameToDisplay(), toResource.GetDefaultNameToDisplay())
    Try
      ' Neither the default display name nor the label "Floating Pair N" (N = Index + 1) is
      ' carried over; any other name is.
      If Not String.Equals(fromResource.Name, fromResource.GetDefaultNameToDisplay(), StringComparison.InvariantCulture) AndAlso
         Not String.Equals(fromResource.Name, "Floating Pair " & (fromResource.Index + 1), StringComparison.InvariantCulture) Then
        toResource.ObjectName.Value = fromResource.Name
      End If
    Catch ex As Exception
      LogManager.GetLogger("PlatformTraceSource").[Error]($"Unable to copy the resource name of {fromResource.GetDefaultNameToDisplay()}.", ex)
    End Try
    For Each prop In fromResource.Properties
      Try
        Select Case prop.Name
          ' Already set during creation, so the by-name copy must not overwrite them.
          Case "CloseOutput", "OpenOutput"
            'Case is done separetely
          Case "Direction"
            toResource.InitSyncMode.Value = fromResource.Direction.Value
          Case Else
            CopyResourceProperty(fromResource, toResource, prop.Name)
        End Select
      Catch ex As Exception
        LogManager.GetLogger("PlatformTraceSource").[Error]($"Unable to copy resource property '{fromResource.GetDefaultNameToDisplay()}.{prop.Name}'.", ex)
      End Try
    Next

    toResource.EndUpdate()
    toResource.Save()
    toResource.ResumeEvents()
    Return toResource
  End Function

  ''' <summary>
  ''' Converts an input resource index to a general non-module based index
  ''' </summary>
  ''' <param name="resource">The resound to convert the index for</param>
  ''' <param name="project">The used project</param>
  ''' <returns>The non-module index</returns>
  Public Function ConvertResourceIndexToNonModuleBasedIndex(ByVal resource As ResourceUsageInfo, ByVal project As Project) As Integer
    ' Indices 100 to 199 belong to module 0 in the (module + 1) * 100 + offset scheme, so the
    ' offset is returned directly: 103 gives 3. Every other index, including plain indices below
    ' 100 and indices of later modules such as 205, is replaced by the resource's position among
    ' the project's resources of the same runtime type.
    If resource.Index \ 100 = 1 Then
      Return resource.Index Mod 100
    End If

    ' IndexOf gives a zero-based position in the list as GetResources returns it, so the result
    ' follows that list's order. If 205 is the fourth resource listed, the flat index is 3.
    Return project.ResourceManager.GetResources(resource.[GetType](), True, True).IndexOf(resource)
  End Function

#End Region

#Region "Private Methods"

  ''' <summary>
  ''' Create a new non-module based resource from a module based resource
  ''' </summary>
  ''' <param name="fromResource">The source resource</param>
  ''' <param name="toRessourceType">The type of new resource</param>
  ''' <param name="project">The used project</param>
  ''' <returns>The created resource</returns>
  Private Function CreateNonModuleBasedResourceFromModuleBasedResource(ByVal fromResource As AdvancedConfigurableResource, ByVal toRessourceType As System.Type, project As Project) As AdvancedConfigurableResource
    Dim toResource As AdvancedConfigurableResource = Nothing
    Try
      ' The flat index determines where the new resource sits, and the project's ResourceManager
      ' creates it inactive.
      Dim index = ConvertResourceIndexToNonModuleBasedIndex(fromResource, project)
      toResource = DirectCast(project.ResourceManager.CreateInactiveResource(toRessourceType, index), AdvancedConfigurableResource)
    Catch ex As Exception
      ' Exceptions from either call are logged and Nothing is returned. Every caller checks for
      ' Nothing before touching the result.
      LogManager.GetLogger("PlatformTraceSource").[Error]($"Unable to create new resource of type '{toRessourceType.FullName}'", ex)
    End Try
    Return toResource
  End Function

  ''' <summary>
  ''' Converts an input resource index to a module-based index
  ''' </summary>
  ''' <param name="resource">The resound to convert the index for</param>
  ''' <param name="project">The used project</param>
  ''' <returns>The module-based index</returns>
  Public Function ConvertInputIndexToModuleBasedIndex(ByVal resource As ResourceUsageInfo, ByVal project As Project) As Integer
    ' Declaring an Integer as Nothing gives 0. The module number is filled in by the call and then
    ' discarded.
    Dim moduleIndex As Integer = Nothing
    Return ConvertInputIndexToModuleBasedIndex(resource, project, moduleIndex)
  End Function

  ''' <summary>
  ''' Converts an input resource index to a module-based index
  ''' </summary>
  ''' <param name="resource">The resound to convert the index for</param>
  ''' <param name="project">The used project</param>
  ''' <param name="moduleIndex">The index of the module to which this resource belongs</param>
  ''' <returns>The module-based index</returns>
  Public Function ConvertInputIndexToModuleBasedIndex(ByVal resource As ResourceUsageInfo, ByVal project As Project, ByRef moduleIndex As Integer) As Integer
    ' The per-module offset is filled in and discarded; only the combined index is returned.
    Dim moduleResourceOffset As Integer = Nothing
    Return ConvertInputIndexToModuleBasedIndex(resource, project, moduleIndex, moduleResourceOffset)
  End Function

  ''' <summary>
  ''' Converts an input resource index to a module-based index
  ''' </summary>
  ''' <param name="resource">The resound to convert the index for</param>
  ''' <param name="project">The used project</param>
  ''' <param name="moduleIndex">The index of the module to which this resource belongs</param>
  ''' <param name="moduleResourceOffset">The index of the resource within it's parent module</param>
  ''' <returns>The module-based index</returns>
  Public Function ConvertInputIndexToModuleBasedIndex(ByVal resource As ResourceUsageInfo, ByVal project As Project, ByRef moduleIndex As Integer, ByRef moduleResourceOffset As Integer) As Integer
    ' The platform's internal and external IO modules define the layout. Flat input indices first
    ' fill the internal module, then run through consecutive external modules of equal size. A
    ' non-positive module id is looked up as -1, and a module that comes back as Nothing counts as
    ' having 0 inputs.
    Dim internalModuleId = BacnetIPIOModuleResource.GetDefaultIOModuleId(project.DevicePlatform, BacnetIPIOModuleSourceSelection.Internal)
    Dim internalModule = BacnetIPIOModuleManager.GetModuleFromId(If(internalModuleId > 0, internalModuleId, -1))
    Dim internalInputCount = If(internalModule IsNot Nothing, internalModule.Inputs.Count, 0)
    ' With 8 internal inputs, index 5 lies in module 0 at offset 5, giving (0 + 1) * 100 + 5 =
    ' 105.
    If internalInputCount <> 0 AndAlso resource.Index < internalInputCount Then
      moduleIndex = 0
      moduleResourceOffset = resource.Index
    Else
      Dim externalModuleId = BacnetIPIOModuleResource.GetDefaultIOModuleId(project.DevicePlatform, BacnetIPIOModuleSourceSelection.External)
      Dim externalModule = BacnetIPIOModuleManager.GetModuleFromId(If(externalModuleId > 0, externalModuleId, -1))
      Dim externalInputCount = If(externalModule IsNot Nothing, externalModule.Inputs.Count, 0)
      If externalInputCount <> 0 Then
        ' External modules are numbered after the internal one. With 8 internal and 4 external
        ' inputs, index 13 gives 13 - 8 = 5, and DivRem(5, 4) = 1 remainder 1, so module 2, offset
        ' 1, result 301. An internal module that exists but reports 0 inputs still makes the
        ' external modules start at 1.
        If internalModule IsNot Nothing Then
          moduleIndex = 1 + Math.DivRem(resource.Index - internalInputCount, externalInputCount, moduleResourceOffset)
        Else
          ' Without an internal module, external modules start at 0. Index 6 with 4 inputs per
          ' module gives module 1, offset 2, result 202.
          moduleIndex = Math.DivRem(resource.Index, externalInputCount, moduleResourceOffset)
        End If
      Else
        If internalInputCount = 0 Then
          ' Neither module has inputs, so -1 is returned and both ByRef values keep whatever the
          ' caller passed.
          Return -1
        End If
        ' Only internal inputs exist, so indices past the first module wrap into further module
        ' numbers of the internal size. Index 10 with 8 inputs gives module 1, offset 2, result
        ' 202.
        moduleIndex = Math.DivRem(resource.Index, internalInputCount, moduleResourceOffset)
      End If
    End If
    ' Modules occupy bands of 100, so the result decodes as module = result \ 100 - 1 and offset =
    ' result Mod 100. This holds while a module has at most 100 inputs.
    Return (moduleIndex + 1) * 100 + moduleResourceOffset
  End Function

  ''' <summary>
  ''' Create a new module based input resource from a non-module based resource
  ''' </summary>
  ''' <param name="fromResource">The source resource</param>
  ''' <param name="toRessourceType">The type of new resource</param>
  ''' <param name="project">The used project</param>
  ''' <returns>The created resource</returns>
  Private Function CreateModuleBasedInputResourceFromNonModuleBasedResource(ByVal fromResource As AdvancedConfigurableResource, ByVal toRessourceType As System.Type, project As Project) As AdvancedConfigurableResource
    Dim toResource As AdvancedConfigurableResource = Nothing
    Try
      ' Stays 0 from the Dim unless ConvertInputIndexToModuleBasedIndex assigns a module number;
      ' when that call returns -1, module 0 is used below.
      Dim moduleIndex As Integer

      Dim lIndex = ConvertInputIndexToModuleBasedIndex(fromResource, project, moduleIndex)

      ' Modules are keyed by module number. A missing module is created inactive with its default
      ' id and saved, so this call can add a module to the project even when no matching input is
      ' then found.
      Dim ioModule = DirectCast(project.ResourceManager.GetResourceInfo(GetType(BacnetIPIOModuleResource), moduleIndex, True), BacnetIPIOModuleResource)
      If ioModule Is Nothing Then
        ioModule = DirectCast(project.ResourceManager.CreateInactiveResource(GetType(BacnetIPIOModuleResource), moduleIndex), BacnetIPIOModuleResource)
        ioModule.ModuleId.Value = BacnetIPIOModuleResource.GetDefaultIOModuleId(ioModule)
        ioModule.Save()
      End If
      ' The input is not created; it must already exist under the module with the combined index,
      ' such as 202. If none matches, Nothing is returned, and the From converters return Nothing
      ' too.
      toResource = ioModule.GetInputResources().Find(Function(r) r.Index = lIndex)
    Catch ex As Exception
      LogManager.GetLogger("PlatformTraceSource").[Error]($"Unable to create new resource of type '{toRessourceType.FullName}'", ex)
    End Try
    Return toResource
  End Function

  ''' <summary>
  ''' Converts an output resource index to a module-based index
  ''' </summary>
  ''' <param name="resource">The resound to convert the index for</param>
  ''' <param name="project">The used project</param>
  ''' <returns>The module-based index</returns>
  Public Function ConvertOutputIndexToModuleBasedIndex(ByVal resource As ResourceUsageInfo, ByVal project As Project) As Integer
    ' Wrapper that discards the module number; only the combined index is returned.
    Dim moduleIndex As Integer = Nothing
    Return ConvertOutputIndexToModuleBasedIndex(resource, project, moduleIndex)
  End Function

  ''' <summary>
  ''' Converts an output resource index to a module-based index
  ''' </summary>
  ''' <param name="resource">The resound to convert the index for</param>
  ''' <param name="project">The used project</param>
  ''' <param name="moduleIndex">The index of the module to which this resource belongs</param>
  ''' <returns>The module-based index</returns>
  Public Function ConvertOutputIndexToModuleBasedIndex(ByVal resource As ResourceUsageInfo, ByVal project As Project, ByRef moduleIndex As Integer) As Integer
    ' Wrapper that discards the per-module offset.
    Dim moduleResourceOffset As Integer = Nothing
    Return ConvertOutputIndexToModuleBasedIndex(resource, project, moduleIndex, moduleResourceOffset)
  End Function

  ''' <summary>
  ''' Converts an output resource index to a module-based index
  ''' </summary>
  ''' <param name="resource">The resound to convert the index for</param>
  ''' <param name="project">The used project</param>
  ''' <param name="moduleIndex">The index of the module to which this resource belongs</param>
  ''' <param name="moduleResourceOffset">The index of the resource within it's parent module</param>
  ''' <returns>The module-based index</returns>
  Public Function ConvertOutputIndexToModuleBasedIndex(ByVal resource As ResourceUsageInfo, ByVal project As Project, ByRef moduleIndex As Integer, ByRef moduleResourceOffset As Integer) As Integer
    ' Same layout rule as the input version, but counting Outputs instead of Inputs. With 4
    ' internal outputs and no external module, index 6 gives module 1, offset 2, result 202.
    Dim internalModuleId = BacnetIPIOModuleResource.GetDefaultIOModuleId(project.DevicePlatform, BacnetIPIOModuleSourceSelection.Internal)
    Dim internalModule = BacnetIPIOModuleManager.GetModuleFromId(If(internalModuleId > 0, internalModuleId, -1))
    Dim internalOutputCount = If(internalModule IsNot Nothing, internalModule.Outputs.Count, 0)
    ' An index below the internal output count stays in module 0 at the same offset: index 3 gives
    ' 103.
    If internalOutputCount <> 0 AndAlso resource.Index < internalOutputCount Then
      moduleIndex = 0
      moduleResourceOffset = resource.Index
    Else
      Dim externalModuleId = BacnetIPIOModuleResource.GetDefaultIOModuleId(project.DevicePlatform, BacnetIPIOModuleSourceSelection.External)
      Dim externalModule = BacnetIPIOModuleManager.GetModuleFromId(If(externalModuleId > 0, externalModuleId, -1))
      Dim externalOutputCount = If(externalModule IsNot Nothing, externalModule.Outputs.Count, 0)
      If externalOutputCount <> 0 Then
        If internalModule IsNot Nothing Then
          ' With 4 internal and 6 external outputs, index 11 gives 11 - 4 = 7, and DivRem(7, 6) =
          ' 1 remainder 1, so module 2, result 301.
          moduleIndex = 1 + Math.DivRem(resource.Index - internalOutputCount, externalOutputCount, moduleResourceOffset)
        Else
          moduleIndex = Math.DivRem(resource.Index, externalOutputCount, moduleResourceOffset)
        End If
      Else
        If internalOutputCount = 0 Then
          ' -1 tells the floating-output callers that the output could not be placed, and they
          ' then treat it as an unset output.
          Return -1
        End If
        moduleIndex = Math.DivRem(resource.Index, internalOutputCount, moduleResourceOffset)
      End If
    End If
    ' Same band encoding of 100 per module as for inputs.
    Return (moduleIndex + 1) * 100 + moduleResourceOffset
  End Function

  ''' <summary>
  ''' Create a new module based output resource from a non-module based resource
  ''' </summary>
  ''' <param name="fromResource">The source resource</param>
  ''' <param name="toRessourceType">The type of new resource</param>
  ''' <param name="project">The used project</param>
  ''' <returns>The created resource</returns>
  Private Function CreateModuleBasedOutputResourceFromNonModuleBasedResource(ByVal fromResource As AdvancedConfigurableResource, ByVal toRessourceType As System.Type, project As Project) As AdvancedConfigurableResource
    Dim toResource As AdvancedConfigurableResource = Nothing
    Try
      ' Stays 0 unless the call below assigns a module number.
      Dim moduleIndex As Integer

      Dim lIndex = ConvertOutputIndexToModuleBasedIndex(fromResource, project, moduleIndex)

      ' A missing module is created and saved here even if no output with the computed index is
      ' found afterwards.
      Dim ioModule = DirectCast(project.ResourceManager.GetResourceInfo(GetType(BacnetIPIOModuleResource), moduleIndex, True), BacnetIPIOModuleResource)
      If ioModule Is Nothing Then
        ioModule = DirectCast(project.ResourceManager.CreateInactiveResource(GetType(BacnetIPIOModuleResource), moduleIndex), BacnetIPIOModuleResource)
        ioModule.ModuleId.Value = BacnetIPIOModuleResource.GetDefaultIOModuleId(ioModule)
        ioModule.Save()
      End If
      ' Returns the module's existing output with the combined index, or Nothing if none has it.
      toResource = ioModule.GetOutputResources().Find(Function(r) r.Index = lIndex)
    Catch ex As Exception
      LogManager.GetLogger("PlatformTraceSource").[Error]($"Unable to create new resource of type '{toRessourceType.FullName}'", ex)
    End Try
    Return toResource

  End Function

  ''' <summary>
  ''' Copy a property from a resource to another
  ''' </summary>
  ''' <param name="fromResource">The resource from which to copy the property</param>
  ''' <param name="toResource">The resource to which to copy the property</param>
  ''' <param name="propName">The property to copy</param>
  Public Sub CopyResourceProperty(ByVal fromResource As AdvancedConfigurableResource, ByVal toResource As AdvancedConfigurableResource, ByVal propName As String)
    ' Looks the property up by name on both resources and lets the source property write its value
    ' into the target through CopyTo. Nothing is copied when either lookup yields Nothing.
    Dim fromProp As ObjectProperty = fromResource.Properties(propName)
    If fromProp IsNot Nothing Then
      ' Properties flagged KeepDefaultOnClone are never transferred, so the target keeps its own
      ' value for them.
      If fromProp.KeepDefaultOnClone Then
        Return
      End If
      ' The target lookup uses the source property's own Name, so only a property with the same
      ' name on the target receives the value.
      Dim toProp = toResource.Properties(fromProp.Name)
      If toProp IsNot Nothing Then
        fromProp.CopyTo(toProp)
      End If
    End If
  End Sub
#End Region

End Class
End Namespace
