' Defines an enumeration register that works in one of two modes, chosen by whether an icon type
' is set. With an icon type it is an icon register: its start base icon and offset describe an
' icon range. Without one it links to a SmartVueEnumeration held by the scene manager, and it is
' saved by that enumeration's position in the manager's list. InternalCompile packs a start base
' into the top byte and the default value into the low 16 bits of the compiled default, in both
' modes. The XML constructor looks enumerations up by index, so the scene manager's enumerations
' must already be loaded when registers are read.
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Xml
Namespace Configuration.Common
    Public Class SmartVueEnumRegister
        Inherits SmartVueRegister

        Private m_DefaultValue As GenericProperty(Of Double) = New GenericProperty(Of Double)(Me, "DefaultValue", 0)
        Private m_Offset As GenericProperty(Of Integer) = New GenericProperty(Of Integer)(Me, "Offset", 0)
        Friend m_EnumerationValue As GenericProperty(Of SmartVueEnumeration) = New GenericProperty(Of SmartVueEnumeration)(Me, "EnumerationValue")
        ''' <summary>
        ''' Nothing makes this a plain enumeration register; any type makes it an icon register (see
        ''' IsIconRegister).
        ''' </summary>
        Private m_IconType As System.Type = Nothing

        ''' <summary>
        ''' May be negative; compilation folds it into 0..255 before placing it in the top byte of
        ''' the compiled default.
        ''' </summary>
        Private m_StartBaseIcon As GenericProperty(Of Integer) = New GenericProperty(Of Integer)(Me, "StartBaseIcon", 0)


        Public Overrides ReadOnly Property Type As GenericProperty(Of SmartVueRegisterType)
            Get
                Return New GenericProperty(Of SmartVueRegisterType)(Me, "Type", SmartVueRegisterType.Enumeration)
            End Get
        End Property
        Public Property DefaultValue As GenericProperty(Of Double)
            Get
                Return Me.m_DefaultValue
            End Get
            Set(value As GenericProperty(Of Double))
                Me.m_DefaultValue = value
            End Set
        End Property

        Public Property Offset As GenericProperty(Of Integer)
            Get
                Return Me.m_Offset
            End Get
            Set(value As GenericProperty(Of Integer))

                Me.m_Offset = value
            End Set
        End Property

        Public Property IconType As System.Type
            Get
                Return Me.m_IconType
            End Get
            Set(value As System.Type)
                Me.m_IconType = value
            End Set
        End Property

        Public Property EnumerationValue As GenericProperty(Of SmartVueEnumeration)
            Get
                ' Reading this property can change the register: it links the first enumeration
                ' when none is set. InternalCompile, WriteXml and the enumeration's list of linked
                ' registers read the field directly, so they never trigger this default.
                If Not Me.IsIconRegister AndAlso Me.m_EnumerationValue.Value Is Nothing AndAlso Me.SceneManager IsNot Nothing AndAlso Me.SceneManager.Enumerations.Count > 0 Then
                    Me.m_EnumerationValue.Value = Me.SceneManager.Enumerations(0)
                End If
                Return Me.m_EnumerationValue
            End Get
            Set(value As GenericProperty(Of SmartVueEnumeration))
                Me.m_EnumerationValue = value
            End Set
        End Property

        Public ReadOnly Property IsIconRegister As Boolean
            Get
                Return Not Me.m_IconType Is Nothing
            End Get
        End Property

        Public Property StartBaseIcon As GenericProperty(Of Integer)
            Get
                Return Me.m_StartBaseIcon
            End Get
            Set(value As GenericProperty(Of Integer))
                Me.m_StartBaseIcon = value
            End Set
        End Property

        ''' <summary>
        ''' Passes Nothing as the icon type, so a register built this way starts as a plain
        ''' enumeration register.
        ''' </summary>
        Public Sub New()
            Me.New(Nothing)
        End Sub

        Public Sub New(iconType As System.Type)
            MyBase.New()
            Me.m_IconType = iconType
        End Sub

        Public Sub New(node As System.Xml.XmlNode, sceneManager As SmartVueSceneManager)
            ' Chaining to the parameterless constructor leaves the icon type Nothing until the
            ' iconType attribute sets it below.
            Me.New()
            Me.Name.Value = XmlTools.GetAttributeValue("name", node, String.Empty)
            Me.Section = CType(XmlTools.GetAttributeValue("section", node, SmartVueRegisterSection.StandardRegisters), SmartVueRegisterSection)
            ' Parsed with the invariant culture, to match the invariant ToString used by WriteXml.
            Me.m_DefaultValue.Value = Double.Parse(XmlTools.GetAttributeValue("defaultValue", node, 0), Globalization.CultureInfo.InvariantCulture)
            Me.m_Offset.Value = XmlTools.GetAttributeValue("offsetValue", node, 0)
            Me.m_StartBaseIcon.Value = XmlTools.GetAttributeValue("startBaseIcon", node, 0)
            Dim iconType As String = XmlTools.GetAttributeValue("iconType", node, String.Empty)
            If Not String.IsNullOrEmpty(iconType) Then
                ' Type.GetType is called with throwOnError False and ignoreCase True, so a name
                ' that cannot be resolved gives Nothing and the register loads as a plain
                ' enumeration register.
                Me.m_IconType = System.Type.GetType(iconType, False, True)
            End If
            ' The enum attribute is a position in sceneManager.Enumerations; when it is missing
            ' the result is -1 and no enumeration is linked.
            Dim enumIndex As Integer = Integer.Parse(XmlTools.GetAttributeValue("enum", node, "-1"))
            If enumIndex > -1 Then
                m_EnumerationValue.Value = sceneManager.Enumerations(enumIndex)
            End If
        End Sub

        Protected Overrides Sub InternalCompile(registerProperty As ISmartVueRegisterParameters, toResource As ISmartVueSceneConfigurationResource, output As SmartVueCompilationOutput)
            If Me.IsIconRegister Then
                ' Folds a signed start base into one byte: -1 becomes 255, 5 stays 5.
                Dim startBaseValue As UInt32 = CType(IIf(Me.StartBaseIcon.Value < 0, Me.StartBaseIcon.Value + 256, Me.StartBaseIcon.Value), UInt32)
                ' The start base fills bits 24 to 31 and the default value, converted with CLng,
                ' keeps only its low 16 bits. With a start base of 2 and a default of 3 the result
                ' is &H02000003, which is 33554435.
                registerProperty.DefaultValue = CType(startBaseValue << 24, Int64) Or (CLng(Me.DefaultValue.Value) And &HFFFF)
                registerProperty.Parameters = Me.Offset.Value
                ' The register fields are already filled when this error is added, so the error is
                ' the only sign that a unit icon has no unit type.
                If Me.IconType Is GetType(SmartVueUnitIcon) AndAlso Me.Offset.Value = 0 Then
                    ' Un MOFICON_UNIT peut avoir un Offset à 0 (None) si une erreur de programmation 
                    ' fait linker l'offset comme versCommon (comme dans la T1). Ce cas ne produit cependant
                    ' une erreur jusqu'au moment de la compilation.
                    output.AddError("The Unit register must be linked to a specific unit type.", Compilation.ErrorSeverity.Critical, Me)
                End If
            Else
                ' Needs a linked enumeration that is still in a scene manager: once it has been
                ' removed, or has no manager, its Index is -1 and the link is ignored.
                If Me.m_EnumerationValue.Value IsNot Nothing AndAlso Me.m_EnumerationValue.Value.Index > -1 Then
                    ' Uses the start index that SmartVueEnumeration.Compile records. The
                    ' enumeration must therefore be compiled into the same output first; otherwise
                    ' the field holds its earlier value, which is 0 on a new enumeration.
                    registerProperty.Parameters = Me.m_EnumerationValue.Value.StringTableStartIndex + 1
                    ' Uses the same one-byte folding and packing as the icon branch, but takes the
                    ' start base from the linked enumeration.
                    Dim startBaseValue As UInt32 = CType(IIf(Me.m_EnumerationValue.Value.StartBase.Value < 0, Me.m_EnumerationValue.Value.StartBase.Value + 256, Me.m_EnumerationValue.Value.StartBase.Value), UInt32)
                    registerProperty.DefaultValue = CType(startBaseValue << 24, Int64) Or (CLng(Me.DefaultValue.Value) And &HFFFF)
                ElseIf Me.SceneManager.DefaultRegisters(3) Is Me OrElse Me.SceneManager.DefaultRegisters(7) Is Me OrElse Me.SceneManager.ConstantRegisters(1) Is Me Then
                    registerProperty.Parameters = Me.Offset.Value
                    registerProperty.DefaultValue = 0
                Else
                    ' Parameters and DefaultValue are left untouched here, so the critical error
                    ' is what stops the output from being used.
                    output.AddError("The enumeration register must have a valid enumeration linked to it.", Compilation.ErrorSeverity.Critical, Me)
                End If
            End If
        End Sub

        Public Overrides Sub WriteXml(writer As Xml.XmlWriter)
            writer.WriteStartElement("Register")
            writer.WriteAttributeString("type", CInt(Me.Type.Value))
            writer.WriteAttributeString("name", Me.Name.Value)
            ' Invariant formatting writes "1.5" in every locale, which is what the XML constructor
            ' parses.
            writer.WriteAttributeString("defaultValue", Me.m_DefaultValue.Value.ToString(Globalization.CultureInfo.InvariantCulture))
            writer.WriteAttributeString("offsetValue", Me.m_Offset.Value)
            writer.WriteAttributeString("section", CInt(Section))
            writer.WriteAttributeString("startBaseIcon", Me.m_StartBaseIcon.Value)
            If Me.m_IconType IsNot Nothing Then
                ' Only FullName is written. Type.GetType resolves a name without an assembly only
                ' in the calling assembly or mscorlib.
                writer.WriteAttributeString("iconType", Me.m_IconType.FullName)
            End If
            ' Reads the field directly, so saving never links a default enumeration. Index is
            ' computed at write time and is -1 for an enumeration no longer in the manager, and -1
            ' reloads as no link.
            If Me.m_EnumerationValue.Value IsNot Nothing Then
                writer.WriteAttributeString("enum", Me.m_EnumerationValue.Value.Index)
            End If
            writer.WriteEndElement()
        End Sub

        ''' <summary>
        ''' Unit icons take their count from their offset; for example, offset 7 gives 3 and offset
        ''' 2 gives 0. Other icon types use their SmartVueSelectableIconAttribute, and registers
        ''' that are not icon registers give 0.
        ''' </summary>
        Public Function GetNumberOfSelectableIcons() As Integer
            If Me.m_IconType Is Nothing Then Return 0
            If Me.m_IconType Is GetType(SmartVueUnitIcon) Then
                Select Case Me.m_Offset.Value
                    Case 1
                        Return 2
            
                    Case 3
                        Return 2
            
                    Case 5
                        Return 2
            
                    Case 7
                        Return 3
            
                    Case 13
                        Return 2

                    Case Else
                        Return 0

                End Select
            End If
            ' With inherit False, only an attribute declared on the icon type itself counts, not
            ' one on a base type.
            If Me.m_IconType.IsDefined(GetType(SmartVueSelectableIconAttribute), False) Then
                Return CType(Me.m_IconType.GetCustomAttributes(GetType(SmartVueSelectableIconAttribute), False)(0), SmartVueSelectableIconAttribute).NumberOfSelectableIcons
            End If
            Return 0
        End Function

        ''' <summary>
        ''' The icon ranges an icon register offers to an enumeration filter: none for other registers.
        ''' </summary>
        Public Function GetSupportedIconRanges() As List(Of SmartVueIconRange)
            ' A new list is built on every call, so a caller can change it without affecting other
            ' callers.
            Dim ranges As New List(Of SmartVueIconRange)
            If Me.m_IconType Is Nothing Then Return ranges
            ranges.Add(SmartVueIconRange.Standard)
            ranges.Add(SmartVueIconRange.Blink)
            ranges.Add(SmartVueIconRange.Navigation)
            ranges.Add(SmartVueIconRange.BlinkNavigation)
            Return ranges
        End Function

    End Class


End Namespace
