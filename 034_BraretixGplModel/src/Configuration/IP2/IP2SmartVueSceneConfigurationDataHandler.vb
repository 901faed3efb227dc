' Decides whether a write request for a SmartVue scene resource would change that resource's
' configuration. GFX write requests go through the base GFX analysis. Requests matching the
' "WriteStore" signature are compared as binary data by a store analyzer, after the device data is
' narrowed to its "Store" context. Anything else falls through to the base handling for unanalyzed
' requests. Signatures are built once per handler, on first use.
Imports Braretix.Shared.Json
Imports Braretix.Gpl.Model.Configuration.IP2.ChangeDetection
Imports Braretix.Gpl.Model.Configuration.IP2.Synchronization

Namespace Configuration.IP2

    Public Class IP2SmartVueSceneConfigurationDataHandler
        Inherits IP2ResourceGenericConfigurationDataHandler(Of IP2SmartVueSceneGfxConfigurationAnalyzer)

        ''' <summary>
        ''' Context name under which the device's store data is found.
        ''' </summary>
        Private Const StoreConfigurationContext As String = "Store"

        ''' <summary>
        ''' Built on first use and cached, because each signature depends on the resource.
        ''' </summary>
        Private m_ReadStoreRequestSignature As ResourceRequestSignature
        Private m_WriteStoreRequestSignature As ResourceRequestSignature

        Public Sub New(ByVal res As IP2SmartVueSceneConfigurationResource)

            MyBase.New(res)

        End Sub

#Region "Overrides"

        Public Shadows ReadOnly Property Resource As IP2SmartVueSceneConfigurationResource
            Get
                Return DirectCast(MyBase.Resource, IP2SmartVueSceneConfigurationResource)
            End Get
        End Property

        ''' <summary>
        ''' GFX is tested before store, so a request that would match both is treated as a GFX write
        ''' only.
        ''' </summary>
        Protected Overrides Function WouldWriteRequestGenerateConfigurationChanges(ByVal writeRequest As IP2ConfigurationRequest, ByVal deviceData As IResourceConfigurationData, ByVal mode As ChangeDetectionMode, ByRef info As ChangeInfo) As Boolean

            If Me.IsGfxWriteRequest(writeRequest) Then
                Return Me.WouldGfxWriteRequestGenerateConfigurationChanges(writeRequest, deviceData, mode, info)
            End If

            If Me.IsWriteStoreRequest(writeRequest) Then
                Return Me.WouldStoreWriteRequestGenerateConfigurationChanges(writeRequest, deviceData, mode, info)
            End If

            Return Me.HandleUnanalyzedWriteRequest(writeRequest, info)

        End Function

#End Region

#Region "StoreWriteRequest"

        Private ReadOnly Property ReadStoreRequestSignature As ResourceRequestSignature
            Get
                ' The second operand of If() is evaluated only while the field is Nothing, so a
                ' single signature object is reused.
                m_ReadStoreRequestSignature = If(m_ReadStoreRequestSignature, New ResourceRequestSignature(Me.Resource, "ReadStore"))
                Return m_ReadStoreRequestSignature
            End Get
        End Property

        Private ReadOnly Property WriteStoreRequestSignature As ResourceRequestSignature
            Get
                m_WriteStoreRequestSignature = If(m_WriteStoreRequestSignature, New ResourceRequestSignature(Me.Resource, "WriteStore"))
                Return m_WriteStoreRequestSignature
            End Get
        End Property

        ''' <summary>
        ''' Private here, so only this handler's dispatch decides what counts as a store write.
        ''' </summary>
        Private Function IsWriteStoreRequest(ByVal writeRequest As IP2ConfigurationRequest) As Boolean
            Return Me.WriteStoreRequestSignature.DoesRequestMatch(writeRequest)
        End Function

        ''' <summary>
        ''' Supplies the scene-specific analyzer used for the binary store comparison.
        ''' </summary>
        Protected Function CreateStoreAnalyzer() As IP2ResourceStoreConfigurationAnalyzer
            Return New IP2SmartVueSceneStoreConfigurationAnalyzer()
        End Function

        ''' <summary>
        ''' The project data comes from the write request and the device data from the "Store"
        ''' context. Each must be BinaryResourceConfigurationData or Nothing, otherwise an
        ''' InvalidOperationException is thrown before any analysis.
        ''' </summary>
        Protected Function WouldStoreWriteRequestGenerateConfigurationChanges(ByVal writeRequest As IP2ConfigurationRequest, ByVal deviceData As IResourceConfigurationData, ByVal mode As ChangeDetectionMode, ByRef info As ChangeInfo) As Boolean

            Dim projectData As IResourceConfigurationData = Me.GetConfigurationDataFromWriteRequest(writeRequest)

            If projectData IsNot Nothing AndAlso TypeOf projectData IsNot BinaryResourceConfigurationData Then
                Throw New InvalidOperationException($"Incompatible project configuration data type. Expected: {NameOf(BinaryResourceConfigurationData)}, Actual: {projectData.GetType().Name}.")
            End If

            ' deviceData is ByVal, so the narrowing here is local to this call.
            deviceData = Me.GetStoreConfigurationData(deviceData)
            If deviceData IsNot Nothing AndAlso TypeOf deviceData IsNot BinaryResourceConfigurationData Then
                Throw New InvalidOperationException($"Incompatible device configuration data type. Expected: {NameOf(BinaryResourceConfigurationData)}, Actual: {deviceData.GetType().Name}.")
            End If

            Return Me.PerformStoreChangeAnalysis(projectData, deviceData, mode, info)

        End Function

        Private Function PerformStoreChangeAnalysis(ByVal projectData As IResourceConfigurationData,
                                                      ByVal deviceData As IResourceConfigurationData,
                                                      ByVal mode As ChangeDetectionMode,
                                                      ByRef info As ChangeInfo) As Boolean

            ' A new analyzer is used per comparison, so no state is shared between requests.
            Dim analyzer = Me.CreateStoreAnalyzer()

            Return Me.PerformChangeAnalysis(analyzer,
                                            projectData,
                                            deviceData,
                                            mode,
                                            info)

        End Function

        ''' <summary>
        ''' Overridable hook for choosing the store data. By default it takes the "Store" context,
        ''' typed as BinaryResourceConfigurationData.
        ''' </summary>
        Protected Overridable Function GetStoreConfigurationData(ByVal data As IResourceConfigurationData) As IResourceConfigurationData
            Return Me.GetConfigurationDataFromContext(Of BinaryResourceConfigurationData)(data, StoreConfigurationContext)
        End Function

#End Region

    End Class

End Namespace
