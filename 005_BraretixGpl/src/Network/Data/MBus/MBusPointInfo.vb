' Holds one M-Bus data point as settable properties; the ObjectXmlReader attribute names
' MBusPointInfoXmlReader to fill them from XML. Two read-only strings are built from these values
' for display. FunctionFieldAsString uses the enum Description. VifAsString shows either a unit
' name from MBusPointUnitManager or the raw VIF/VIFE codes, depending on IsStandardVifSelected.
' IsPropertySupported answers, by property name, which properties count as supported.
Imports System.ComponentModel

Imports NLog

Imports Braretix.Gpl.Logging.MBus
Imports Braretix.Gpl.Model.Configuration.IP.MBus
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Units
Imports Braretix.Shared.ObjectRead
Imports Braretix.Shared.ObjectRead.Xml
Imports Braretix.Shared.Tools


Namespace Network.Data.MBus

    <ObjectXmlReader(GetType(MBusPointInfoXmlReader))>
    Public Class MBusPointInfo : Implements IReadableObject

        ''' <summary>
        ''' Uses the discovery logger name, the same one MBusPointInfoCollection uses.
        ''' </summary>
        Private ReadOnly m_Log As Logger = LogManager.GetLogger(LoggerNameProvider.Discovery)

        Public Property Index As Integer
        Public Property FunctionField As MBusPointFunctionField
        Public Property Tariff As Integer
        Public Property StorageNumber As Long
        Public Property DeviceSubunit As Integer
        Public Property UnitAsString As String
        Public Property VIF As Byte
        Public Property VIFE As String
        Public Property Unit As Integer
        Public Property AdditionalInfo As Integer

        ''' <summary>
        ''' A point that never had these set keeps unit EU_95 and a multiplier of 1.
        ''' </summary>
        Public Property VifeUnit As EngineeringUnits = CInt(EngineeringUnits.EU_95)
        Public Property Multiplier As Single = 1

        ''' <summary>
        ''' Represents the MBusPointFunctionField enumeration value as string.
        ''' </summary>
        Public ReadOnly Property FunctionFieldAsString As String
            Get
                Return EnumTools.GetEnumMemberDescription(GetType(MBusPointFunctionField), FunctionField)
            End Get
        End Property

        ''' <summary>
        ''' Represents VIF and VIFE in a string.
        ''' </summary>
        Public ReadOnly Property VifAsString As String
            Get

                ' The standard path looks up a name from Unit and AdditionalInfo. Otherwise VIF is
                ' written as two uppercase hex digits, and VIFE is added as it is when it is not
                ' empty; VIF 251 gives "VIF=FB".
                If IsStandardVifSelected Then
                    Return MBusPointUnitManager.GetUnitFullName(Unit, AdditionalInfo)
                Else
                    If String.IsNullOrEmpty(VIFE) Then
                        Return $"VIF={VIF:X2}"
                    Else
                        Return $"VIF={VIF:X2} VIFE={VIFE}"
                    End If
                End If

            End Get
        End Property

        ''' <summary>
        ''' A derived class that returns False here makes IsStandardVifSelected False for every VIF,
        ''' so VifAsString always uses the raw hex form.
        ''' </summary>
        Public Overridable ReadOnly Property IsStandardVifSupported As Boolean
            Get
                Return True
            End Get
        End Property

        Public ReadOnly Property IsStandardVifSelected As Boolean
            Get
                ' A VIF of 0 stands for the standard VIF; any other byte selects the raw form.
                Return IsStandardVifSupported AndAlso VIF = 0
            End Get
        End Property

        Public ReadOnly Property Logger As Logger
            Get
                Return m_Log
            End Get
        End Property

        ''' <summary>
        ''' Looks up a public property by exact, case-sensitive name using reflection. A name that
        ''' matches no property gives False, and so does any exception thrown by the lookup, such as
        ''' one for a Nothing name.
        ''' </summary>
        Public Shared Function IsPropertySupported(ByVal propertyName As String) As Boolean
            Try
                Dim property_ = GetType(MBusPointInfo).GetProperty(propertyName)

                If property_ IsNot Nothing Then
                    ' Select Case True runs the first Case whose expression is True. Index,
                    ' UnitAsString, VifeUnit and Multiplier give False, and every other existing
                    ' property gives True.
                    Select Case True
                        Case String.Equals(property_.Name, NameOf(Index))
                            Return False
                        Case String.Equals(property_.Name, NameOf(UnitAsString))
                            Return False
                        Case String.Equals(property_.Name, NameOf(VifeUnit))
                            Return False
                        Case String.Equals(property_.Name, NameOf(Multiplier))
                            Return False
                        Case Else
                            Return True
                    End Select

                End If

            Catch ex As Exception

            End Try
            Return False
        End Function

    End Class

End Namespace
