Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Lon
Imports Braretix.Network.Data.Lon.Drf
Imports Braretix.Shared.Serialization

Namespace Shapes.Blocks.ShortStack

    ''' <summary>
    ''' Base for the generic network variable input and output blocks. Subclasses supply the Input
    ''' and Output ports, and the Format setter rewrites them, so those ports must exist before
    ''' Format is assigned.
    ''' </summary>
    <Serializable(), SinglePlatformRequirement("ShortStack")>
    Public MustInherit Class GenericShortStackNetworkVariable
        Inherits Block
        Implements IGenericBlock

        ''' <summary>
        ''' This field is not serialized as an object. GetObjectData stores only the full format
        ''' name, and SetObjectData rebuilds the format from that name through the Format setter.
        ''' </summary>
        <NonSerialized()>
        Private m_Format As TypeFormatInfo

        <Browsable(False)>
        Public MustOverride ReadOnly Property InputInput() As InputPort

        <Browsable(False)>
        Public MustOverride ReadOnly Property OutputOutput() As OutputPort

        Public MustOverride Function GetPrimeBlockType() As System.Type Implements IGenericBlock.GetPrimeBlockType

        Public Overrides ReadOnly Property Category() As BlockCategory
            Get
                Return BlockCategory.Generics
            End Get
        End Property

        <Browsable(False)>
        Public Property Format() As TypeFormatInfo
            Get
                Return m_Format
            End Get
            Set(ByVal value As TypeFormatInfo)
                ' Every assignment recomputes the output format and both unit conversions, even
                ' when the value is unchanged.
                m_Format = value
                ' Format has been changed.
                ' Check what the output format should now be.
                If m_Format Is Nothing Then
                    OutputOutput.Format = Nothing
                    InputInput.Configuration.UnitConversion = Nothing
                    OutputOutput.Configuration.UnitConversion = Nothing
                Else
                    ' A format with no type tree carries only its name. The output shows that name
                    ' as constant text and no scaling is applied.
                    If m_Format.TypeRootNode Is Nothing Then
                        ' Only the file name and data number was provided as format.
                        OutputOutput.Format = New ConstantTextFormat(m_Format.FullFormatName)
                        InputInput.Configuration.UnitConversion = Nothing
                        OutputOutput.Configuration.UnitConversion = Nothing
                    Else
                        ' Handle RCT conversion. This may modify the engineering units used below.
                        Dim FormatConversion As Drf.FormatConversionInfo = Nothing
                        ' Scaling comes from the format only for scalar roots that carry
                        ' conversion info. Every other tree gets identity scaling on both ports.
                        If TypeOf m_Format.TypeRootNode Is ScalarTreeNode AndAlso
                            Not m_Format.ConversionInfo Is Nothing Then
                            ' Store the conversion.
                            FormatConversion = m_Format.ConversionInfo
                            ' The input conversion is the inverse of the output conversion. For
                            ' example, multiplier 0.1 and offset -40 give output factors (0.1,
                            ' -40) and input factors (10, 400), so 500*0.1-40 = 10 and 10*10+400 =
                            ' 500.
                            InputInput.Configuration.UnitConversion = New PortScalingConversionInfo(1.0 / FormatConversion.Multiplier, -FormatConversion.Offset / FormatConversion.Multiplier)
                            OutputOutput.Configuration.UnitConversion = New PortScalingConversionInfo(FormatConversion.Multiplier, FormatConversion.Offset)
                        Else
                            ' This is identity scaling, not Nothing as in the name-only and
                            ' cleared cases.
                            InputInput.Configuration.UnitConversion = New PortScalingConversionInfo(1.0, 0.0)
                            OutputOutput.Configuration.UnitConversion = New PortScalingConversionInfo(1.0, 0.0)
                        End If
                        ' Variables to hold the engineering units.
                        Dim ENG_Units_String As String
                        Dim ENG_Units_Index As Integer
                        Dim ENG_Units_Scope As FileScope
                        ' Specific format for scalar leaves.
                        If Not FormatConversion Is Nothing AndAlso Not String.IsNullOrEmpty(FormatConversion.Units) Then
                            ENG_Units_String = FormatConversion.Units
                            ENG_Units_Index = FormatConversion.LanguageIndex
                            ENG_Units_Scope = FormatConversion.LanguageScope
                        Else
                            ' Standard format for all other leaves.
                            ENG_Units_String = m_Format.TypeRootNode.NodeInfo.Units
                            ENG_Units_Index = m_Format.TypeRootNode.NodeInfo.LangUnitIndex
                            ENG_Units_Scope = CType(m_Format.TypeRootNode.NodeInfo.LangUnitScope, FileScope)
                        End If

                        ' The lookup uses only the language index, scope and program id. The units
                        ' string serves only as the fallback test below.
                        Dim OutputUnit As Units.Unit = LonUnitMappingManager.GetUnit(ENG_Units_Index, ENG_Units_Scope, m_Format.ProgramId)
                        ' If no unit is found and the units string is empty, the output keeps
                        ' whatever format it already had.
                        If Not OutputUnit Is Nothing Then
                            ' An engineering unit was present for this field.
                            ' We must emulate its behavior.
                            OutputOutput.Format = New EngineeringUnitsFormat(OutputUnit)
                        ElseIf Not String.IsNullOrEmpty(ENG_Units_String) Then
                            ' No engineering unit available.
                            ' The actual DRF format can however be included to
                            ' replicate at least the valid states.

                            ' We need to clone this format, or we would be sharing this format between different instances.
                            ' when one changes the predefined states, it would actually change the format for all instances. That should not be done.
                            OutputOutput.Format = New DrfFormat(m_Format.Clone())
                            CType(OutputOutput.Format, DrfFormat).AutoSelect = False
                        End If
                    End If

                End If
            End Set
        End Property

        Public Overrides ReadOnly Property ExtraInformation() As String
            Get
                ' A block without a format shows no extra text.
                If Format IsNot Nothing Then
                    Return Format.FullFormatName
                Else
                    Return String.Empty
                End If
            End Get
        End Property

        Public Sub New()
            MyBase.New()
        End Sub

        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
        End Sub

        ''' <summary>
        ''' A block with no format writes no "Format" entry. On load the setter is then never
        ''' called, and the ports keep the formats their constructors gave them.
        ''' </summary>
        Protected Overrides Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.GetObjectData(info, context)
            If m_Format IsNot Nothing Then
                info.AddValue("Format", m_Format.FullFormatName)
            End If
        End Sub

        Protected Overrides Sub SetObjectData(ByVal info As SerializationInfo)
            MyBase.SetObjectData(info)
            ' Format.
            ' If previously saved as a format string.
            Dim FormatString As String = String.Empty
            If SerializationTools.TryGetElementInSerializationInfo(info, "Format", FormatString) Then
                ' This assigns through the property, not the field, so the port formats and
                ' conversions are rebuilt from the saved name.
                Format = New TypeFormatInfo(FormatString)
            End If
        End Sub

    End Class

End Namespace
