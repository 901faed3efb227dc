Imports Braretix.Gpl.Model.CodeLibrary
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Configuration.IP2.Synchronization
Imports Braretix.Gpl.Model.Platforms.IP2
Imports Newtonsoft.Json.Linq


Namespace Configuration.IP2


    ''' <summary>
    ''' Resource insert helper for ip2 bacnet network value
    ''' </summary>
    ''' <seealso cref="Braretix.Gpl.Model.Configuration.IP.BacnetIPNetworkValueResourceInsertHelper" />
    Public Class IP2BacnetNetworkValueResourceInsertHelper

        Inherits BacnetIPNetworkValueResourceInsertHelper

        ''' <summary>
        ''' Creates a new IP2BacnetNetworkValueResourceInsertHelper instance
        ''' </summary>
        ''' <param name="placeHolderInsertHelper">The place holder insert helper.</param>
        ''' <param name="project">Current project instance</param>
        Public Sub New(ByVal placeHolderInsertHelper As CodeSnippetPlaceHolderInsertHelper, ByVal project As Project)
            MyBase.New(placeHolderInsertHelper, project)
        End Sub

        ''' <summary>
        ''' Gets the network policy.
        ''' </summary>
        ''' <param name="resourceManager">The resource manager.</param>
        ''' <param name="policyIndex">Index of the policy.</param>
        ''' <returns>IP2BacnetNetworkPolicyResource.</returns>
        Public Shared Function GetNetworkPolicy(ByVal resourceManager As ResourceManager, ByVal policyIndex As Integer) As IP2BacnetNetworkPolicyResource
            Return DirectCast(resourceManager.GetResourceInfo(GetType(IP2BacnetNetworkPolicyResource), policyIndex, True), IP2BacnetNetworkPolicyResource)
        End Function

        ''' <summary>
        ''' Gets the network policy.
        ''' </summary>
        ''' <param name="resourceManager">The resource manager.</param>
        ''' <param name="policyName">Name of the policy.</param>
        ''' <returns>IP2BacnetNetworkPolicyResource.</returns>
        Public Shared Function GetNetworkPolicy(ByVal resourceManager As ResourceManager, ByVal policyName As String) As IP2BacnetNetworkPolicyResource

            ' The name comparison ignores case. Returns Nothing when no policy has that name.
            Return resourceManager.GetResources(Of IP2BacnetNetworkPolicyResource)(True).FirstOrDefault(Function(r) String.Equals(r.ObjectName.Value, policyName, StringComparison.InvariantCultureIgnoreCase))

        End Function

        ''' <summary>
        ''' Retreive a project network policy that is compatible with the specified network policy
        ''' </summary>
        ''' <param name="resourceManager">Resources manager</param>
        ''' <param name="policy">Network policy</param>
        ''' <returns>Policy that is compatible with the specified policy</returns>
        Public Shared Function GetCompatibleNetworkPolicy(ByVal resourceManager As ResourceManager, ByVal policy As IP2BacnetNetworkPolicyResource) As IP2BacnetNetworkPolicyResource

            ' A name match is looked for only among compatible policies. A project policy with the
            ' same name but different read/write settings is never returned. Returns Nothing when
            ' no compatible policy exists.
            Dim compatiblePolicies As List(Of IP2BacnetNetworkPolicyResource) = GetCompatibleNetworkPolicies(resourceManager, policy)

            ' Look for policy with same name
            Dim policyMatchingName As IP2BacnetNetworkPolicyResource = compatiblePolicies.FirstOrDefault(Function(r) r.ObjectName.Value.Equals(policy.ObjectName.Value,
                                                                                                              StringComparison.InvariantCultureIgnoreCase))
            If policyMatchingName IsNot Nothing Then
                Return policyMatchingName
            Else
                ' Simply return the first policy that is compatible
                Return compatiblePolicies.FirstOrDefault()
            End If
        End Function

        ''' <summary>
        ''' Retreive all project network policy that are compatible with the specified network policy
        ''' </summary>
        ''' <param name="resourceManager">Resources manager</param>
        ''' <param name="policy">Network policy</param>
        ''' <returns>Policy policy list that are compatible with the specified policy</returns>
        Public Shared Function GetCompatibleNetworkPolicies(ByVal resourceManager As ResourceManager, ByVal policy As IP2BacnetNetworkPolicyResource) As List(Of IP2BacnetNetworkPolicyResource)

            ' The project platform must be an IP2Platform, or the cast throws. Every project
            ' policy is serialized on each call, so the cost grows with the number of policies.
            Dim policyCompatibilitySignature As String = GetNetworkPolicyCompatibilitySignature(DirectCast(resourceManager.Project.DevicePlatform, IP2Platform), policy)

            ' Find policy with same compatibility signature
            Return resourceManager.GetResources(Of IP2BacnetNetworkPolicyResource)(True).Where(Function(r) String.Equals(
                                                                                               GetNetworkPolicyCompatibilitySignature(DirectCast(resourceManager.Project.DevicePlatform, IP2Platform), r), policyCompatibilitySignature,
                                                                                           StringComparison.OrdinalIgnoreCase)).ToList()
        End Function

        ''' <summary>
        ''' Returns the policy signature used to test if two policy can be matched
        ''' </summary>
        ''' <param name="platform">Current device platform</param>
        ''' <param name="policy">policy</param>
        ''' <returns>policy signature</returns>
        Private Shared Function GetNetworkPolicyCompatibilitySignature(ByVal platform As IP2Platform, ByVal policy As IP2BacnetNetworkPolicyResource) As String

            Dim jsonWriter As New IP2NetworkPolicyResourceBacnetJsonWriter With {
                .WriterResolver = platform.CreateConfigurationDefaultWriterResolver(),
                .ObjectToWrite = policy
            }

            Dim policyToken As New JObject
            jsonWriter.WriteToJToken(policyToken, False)

            ' Remove all but read and write properties
            ' Note: These property does not throw properties dependencies since they are configured
            ' here to be configured in the same order
            For Each p As JProperty In policyToken.Properties().ToList()
                ' Only the top-level "read" and "write" properties are kept. Two policies
                ' therefore match when these serialize to the same text, whatever their name,
                ' index or other settings.
                If Not {"read", "write"}.Contains(p.Name) Then
                    p.Remove()
                End If
            Next

            ' The signature is compared as text, so the keys and values inside "read" and "write"
            ' must come out in the same order for both policies.
            Return policyToken.ToString()
        End Function
        ''' <summary>
        ''' Configures the specified network value resource
        ''' </summary>
        ''' <param name="networkValueToInsert">The network value to insert.</param>
        ''' <param name="projectNetworkValueResource">The project network value resource.</param>
        Private Sub PerformNetworkValuePolicyInsertion(ByVal networkValueToInsert As IP2BacnetNetworkValueResource,
                                                       ByVal projectNetworkValueResource As IP2BacnetNetworkValueResource)

            ' True only when the policy was created here rather than found in the project.
            Dim policyCopied As Boolean = False

            ' Get insertion helper network value policy
            Dim insertPolicy As IP2BacnetNetworkPolicyResource = networkValueToInsert.GetNetworkPolicyResource()

            ' A value with no policy keeps whatever Policy value the base copy gave it.
            If insertPolicy IsNot Nothing Then

                ' Search in project if network policy already exists and is compatible
                Dim projectPolicy As IP2BacnetNetworkPolicyResource = GetCompatibleNetworkPolicy(MyBase.Project.ResourceManager, insertPolicy)

                ' Create network policy in project if none was found
                If projectPolicy Is Nothing Then
                    projectPolicy = DirectCast(MyBase.Project.ResourceManager.CreateNextResource(GetType(IP2BacnetNetworkPolicyResource), Nothing, String.Empty, True, 0, 0), IP2BacnetNetworkPolicyResource)
                    policyCopied = True
                End If

                If projectPolicy IsNot Nothing Then

                    ' Copy network policy
                    If policyCopied Then
                        ' Only a policy created just above receives the copy. An existing
                        ' compatible policy, which other values may share, is reused unchanged.
                        CopyNetworkPolicy(insertPolicy, projectPolicy)

                        ' Save resource. Must be done before assigning policy to value
                        projectPolicy.Save()
                    End If

                    ' Finally, assign the network policy
                    projectNetworkValueResource.Policy.Value = projectPolicy.Index
                End If
            End If


        End Sub

        Private Sub CopyNetworkPolicy(ByVal networkPolicyToInsert As IP2BacnetNetworkPolicyResource,
                                      ByVal projectNetworkPolicyResource As IP2BacnetNetworkPolicyResource)

            ' Dispose network policy incomming bindings
            Braretix.Shared.Properties.ObjectPropertyBindingHelper.DisposeContainerIncommingBindings(projectNetworkPolicyResource, True)

            ' Validators are switched off so that CopyTo does not run them on each copied
            ' property. The Finally restores the earlier setting, not True, even if CopyTo throws.
            Dim oldValue As Boolean = projectNetworkPolicyResource.PropertyValidatorsEnabled
            projectNetworkPolicyResource.PropertyValidatorsEnabled = False
            Try
                networkPolicyToInsert.CopyTo(projectNetworkPolicyResource)
            Finally
                projectNetworkPolicyResource.PropertyValidatorsEnabled = oldValue
            End Try

        End Sub

        ''' <summary>
        ''' Copies the network value.
        ''' </summary>
        ''' <param name="networkValueToInsert">The network value to insert.</param>
        ''' <param name="projectNetworkValueResource">The project network value.</param>
        Protected Overrides Sub CopyNetworkValue(ByVal networkValueToInsert As BacnetIPNetworkValueResource, ByVal projectNetworkValueResource As BacnetIPNetworkValueResource)

            ' The base copy runs first. When the inserted value has a policy, its Policy value is
            ' then replaced with the index of the project policy.
            MyBase.CopyNetworkValue(networkValueToInsert, projectNetworkValueResource)

            ' Insert policy
            PerformNetworkValuePolicyInsertion(DirectCast(networkValueToInsert, IP2BacnetNetworkValueResource), DirectCast(projectNetworkValueResource, IP2BacnetNetworkValueResource))
        End Sub

    End Class

End Namespace
