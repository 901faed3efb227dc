' Adapts the common LCD screen configuration to BACnet resources. SmartVue favorites get their own
' 3-byte encoding, schedules get an extra type writer and a display format read from their XML,
' and each BACnet resource type is mapped to a fixed screen page id. Other favorites and writers
' come from the base class.
Imports System.IO
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Shared.Tools

Namespace Configuration.Bacnet

    Public Class BacnetLcdScreenConfigurationManager
        Inherits LcdScreenConfigurationManager

#Region " Constructor "

        Public Sub New(project As Project, platform As Braretix.Gpl.Model.Platforms.Platform)
            MyBase.New(project, platform)
        End Sub

#End Region

#Region " Methods "

        Protected Overrides Sub CompileFavoriteDefinition(favorite As Favorite, favoritesStream As Stream)
            If TypeOf favorite Is SmartVueFavorite Then
                ' The resource index goes into the high byte and the module object type is OR-ed
                ' into the low byte. Example: index 2 and object type 5 give 0x0205.
                Dim favoriteResourceId As Integer = favorite.Resource.Value.Index << 8
                favoriteResourceId = favoriteResourceId Or CInt(CType(favorite, SmartVueFavorite).ModuleObjectType.Value)
                ' Record layout: one byte of favorite type followed by the 2-byte id in the
                ' platform's default endianness.
                favoritesStream.WriteByte(CType(Me.GetFavoriteType(favorite), Byte))
                favoritesStream.Write(BinaryConverter.GetBytes(CLng(favoriteResourceId), 2, Me.Platform.DefaultEndianness), 0, 2)

                ' Returns so that SmartVue favorites are not also written by the base
                ' implementation.
                Return
            End If

            MyBase.CompileFavoriteDefinition(favorite, favoritesStream)
        End Sub


        Protected Overrides Function CreateResourceInformationWriters() As List(Of LcdResourceTypeInfoWriter)
            Dim result As List(Of LcdResourceTypeInfoWriter) = MyBase.CreateResourceInformationWriters()
            ' Schedule resources get a type information writer in addition to those from the base
            ' list.
            result.Add(New LcdResourceTypeInfoWriter(Me, GetType(BacnetScheduleResource)))

            Return result
        End Function

        Public Overrides Function CreateInformationWriterForResource(res As ResourceUsageInfo) As LcdResourceInfoWriter
            Dim writer As New LcdResourceInfoWriter(Me, res)

            If TypeOf res Is BacnetScheduleResource Then
                writer.CustomResourceFormat = GetCustomFormatForSchedule(CType(res, BacnetScheduleResource))
            End If

            Return writer
        End Function


        Private Function GetCustomFormatForSchedule(schedule As BacnetScheduleResource) As Shapes.Blocks.PortFormat
            Dim service As IScheduleTransformService = Platform.GetService(Of IScheduleTransformService)()
            ' Returns Nothing when the platform offers no transform service or the schedule has no
            ' XML; the writer then keeps its default format.
            If service Is Nothing OrElse String.IsNullOrEmpty(schedule.XmlConfiguration.Value) Then
                Return Nothing
            End If

            Dim format As Shapes.Blocks.PortFormat = Nothing
            Try
                format = service.GetFormat(schedule.XmlConfiguration.Value, Project)
            Catch ex As Exception
                ' A parse failure is only logged at debug level, and Nothing is returned as if no
                ' format existed.
                Log.Log(NLog.LogLevel.Debug, $"Unable to read the Bacnet Schedule {schedule.Index + 1} enumeration from the XML definition. The error was: ", ex)
            End Try

            Return format
        End Function

        Public Overrides Function GetResourcePageId(resourceType As Type) As Integer

            ' Each case compares the type itself, so a subclass of a listed type does not match.
            ' Types not listed fall through and return 0, the Integer default.
            Select Case True
                Case resourceType Is GetType(BacnetAnalogValueResource)
                    Return 37

                Case resourceType Is GetType(BacnetBinaryValueResource)
                    Return 38

                Case resourceType Is GetType(BacnetMultiStateValueResource)
                    Return 39

                Case resourceType Is GetType(BacnetHardwareInputResource)
                    Return 32

                Case resourceType Is GetType(BacnetHardwareOutputResource)
                    Return 33

                Case resourceType Is GetType(BacnetSmartVueModuleResource)
                    Return 34

                Case resourceType Is GetType(BacnetWirelessInputResource)
                    Return 35

                Case resourceType Is GetType(BacnetScheduleResource)
                    Return 43

                Case resourceType Is GetType(BacnetCalendarResource)
                    Return 44
                Case resourceType Is GetType(BacnetPidResource)
                    Return 45
            End Select
        End Function


        Public Overrides Function GetCustomizableConfigHolder() As LcdScreenCustomizableConfigHolder
            ' Creates an inactive customizable LCD resource at index 0 and returns its config
            ' holder.
            Return CType(Me.Project.ResourceManager.CreateInactiveResource(GetType(BacnetLcdScreenCustomizableResource), 0), BacnetLcdScreenCustomizableResource).ConfigHolder
        End Function

#End Region

#Region " Overrides "

        Public Overrides Function LanguageFilters() As String()
            Return New String() {"bacnet"}
        End Function

#End Region

    End Class

End Namespace
