' Decides whether a write request for an LCD screen resource would change that resource's
' configuration. Requests that the base recognises as GFX writes go to the base GFX analysis.
' Requests matching the "WriteStore" signature are compared as binary data by a store analyzer,
' after the device data is narrowed to its "Store" context. Any other request goes to the base's
' unanalyzed handling. Request signatures are built on first use and kept for the life of the
' handler.
Imports Braretix.Shared.Json
Imports Braretix.Gpl.Model.Configuration.IP2.ChangeDetection
Imports Braretix.Gpl.Model.Configuration.IP2.Synchronization

Namespace Configuration.IP2

    Public Class IP2LcdScreenConfigurationDataHandler
        Inherits IP2ResourceGenericConfigurationDataHandler(Of IP2LcdScreenGfxConfigurationAnalyzer)

        ''' <summary>
        ''' Context key used to pick the store part out of the device's configuration data.
        ''' </summary>
        Private Const StoreConfigurationContext As String = "Store"

        Private m_ReadStoreRequestSignature As ResourceRequestSignature
        Private m_WriteStoreRequestSignature As ResourceRequestSignature

        Public Sub New(ByVal res As IP2LcdScreenResource)

            MyBase.New(res)

        End Sub

#Region "Overrides"

        Public Shadows ReadOnly Property Resource As IP2LcdScreenResource
            Get
                Return DirectCast(MyBase.Resource, IP2LcdScreenResource)
            End Get
        End Property

        ''' <summary>
        ''' Checks run in a fixed order: GFX first, then store. A request matching both is handled
        ''' only as a GFX write.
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
                ' If() evaluates the New only when the field is Nothing, so the signature is built
                ' once per handler.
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
        ''' A request matches when it fits the signature built from this resource and the name
        ''' "WriteStore".
        ''' </summary>
        Public Function IsWriteStoreRequest(ByVal writeRequest As IP2ConfigurationRequest) As Boolean
            Return Me.WriteStoreRequestSignature.DoesRequestMatch(writeRequest)
        End Function

        Protected Function CreateStoreAnalyzer() As IP2ResourceStoreConfigurationAnalyzer
            Return New IP2LcdScreenStoreConfigurationAnalyzer()
        End Function

        ''' <summary>
        ''' Both sides must be BinaryResourceConfigurationData or Nothing, otherwise this throws. A
        ''' Nothing value is passed on to the analyzer unchanged.
        ''' </summary>
        Protected Function WouldStoreWriteRequestGenerateConfigurationChanges(ByVal writeRequest As IP2ConfigurationRequest, ByVal deviceData As IResourceConfigurationData, ByVal mode As ChangeDetectionMode, ByRef info As ChangeInfo) As Boolean

            Dim projectData As IResourceConfigurationData = Me.GetConfigurationDataFromWriteRequest(writeRequest)

            If projectData IsNot Nothing AndAlso TypeOf projectData IsNot BinaryResourceConfigurationData Then
                Throw New InvalidOperationException($"Incompatible project configuration data type. Expected: {NameOf(BinaryResourceConfigurationData)}, Actual: {projectData.GetType().Name}.")
            End If

            ' The incoming device data holds every context. Only the "Store" part is compared. The
            ' reassignment does not affect the caller, because deviceData is ByVal.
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

            ' A new analyzer is created for each comparison, so no analyzer state carries over
            ' between requests.
            Dim analyzer = Me.CreateStoreAnalyzer()

            Return Me.PerformChangeAnalysis(analyzer,
                                            projectData,
                                            deviceData,
                                            mode,
                                            info)

        End Function

        ''' <summary>
        ''' Overridable, so a subclass can take the store data from elsewhere. The lookup asks for
        ''' the "Store" context typed as BinaryResourceConfigurationData.
        ''' </summary>
        Protected Overridable Function GetStoreConfigurationData(ByVal data As IResourceConfigurationData) As IResourceConfigurationData
            Return Me.GetConfigurationDataFromContext(Of BinaryResourceConfigurationData)(data, StoreConfigurationContext)
        End Function

#End Region

    End Class

End Namespace
