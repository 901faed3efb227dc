''' <summary>
''' Represents the engineering units class
''' </summary>
Namespace Tools
''' <summary>
''' Shared-only helper used by the project format conversion rules. It switches units, display
''' formats and numeric values on project items between the US and SI measurement systems. It also
''' maps values between the EngineeringUnits, SmartVueUnit and SmartVueUnitIcon enumerations through
''' normalized lowercase names. The lookup tables are built lazily on first access and then reused
''' by every later call.
''' </summary>
Public NotInheritable Class Units

    ''' <summary>
    ''' Dictionnary of Enumeration (to simulate the use of generic in class static like the one who are inside this class the 12/2011
    ''' </summary>
    Private Shared m_EnumHolder As Dictionary(Of System.Type, Dictionary(Of String, Object))

    ''' <summary>
    ''' Represents a dictionnary to find by key the good unit name 
    ''' </summary>
    Private Shared m_Keys As Dictionary(Of String, String)

    ''' <summary>
    ''' Gets the enumuration holder.
    ''' </summary>
    ''' <value>The enumeration holder.</value>
    Public Shared ReadOnly Property EnumHolder() As Dictionary(Of System.Type, Dictionary(Of String, Object))
        Get
            ' Every read of the enum tables goes through the lazy initializer, so the first caller
            ' pays for building both m_Keys and m_EnumHolder.
            InitializeEnumHolder()
            Return m_EnumHolder
        End Get
    End Property

    ''' <summary>
    ''' Gets the dictionnary used to solve the problem in LonTypeFormatInfo and Unit.
    ''' </summary>
    ''' <value>The keys.</value>
    Public Shared ReadOnly Property Keys() As Dictionary(Of String, String)
        Get
            ' GetStandardName reads this property while the tables are still being built. The
            ' re-entrant call returns at once because m_EnumHolder has already been assigned by
            ' then.
            InitializeEnumHolder()
            Return m_Keys
        End Get
    End Property

    ''' <summary>
    ''' Initializes the enum holder.
    ''' </summary>
    Private Shared Sub InitializeEnumHolder()
        ' The Nothing test is the only guard, so the tables are built once and kept for the life
        ' of the process.
        If m_EnumHolder Is Nothing Then
            ' In order to the function to work we need to call it 
            FillKeys()

            ' m_EnumHolder must be assigned before the loop below. GetStandardName calls Keys,
            ' which calls back into this method; with the field still Nothing, that call would run
            ' FillKeys again and recurse without end.
            m_EnumHolder = New Dictionary(Of Type, Dictionary(Of String, Object))
            ' Each of the three enum types gets its own table keyed by standard name. A member of
            ' one enum can then be found in another by looking up the same key.
            For Each ciType As System.Type In {GetType(Braretix.Network.Data.Units.EngineeringUnits), GetType(Braretix.Gpl.Model.Configuration.Common.SmartVueUnit), GetType(Braretix.Gpl.Model.Configuration.Common.SmartVueUnitIcon)}
                Dim dictionary As New Dictionary(Of String, Object)
                For Each ciValue As [Enum] In [Enum].GetValues(ciType)
                    ' Keys are lowercase member names, or the SmartVueUnit name that m_Keys maps
                    ' them to. Dictionary.Add throws ArgumentException on the first access if two
                    ' members of one enum produce the same standard name.
                    dictionary.Add(GetStandardName(ciValue.ToString), ciValue)
                Next
                ' The table is keyed by the enum Type, which is why ConvertEnum can pick the table
                ' from GetType(T).
                m_EnumHolder.Add(ciType, dictionary)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Fills the keys.
    ''' </summary>
    Private Shared Sub FillKeys()
        ' m_Keys maps a lowercase EngineeringUnits name to the lowercase SmartVueUnit name that
        ' GetKey matched. It is rebuilt from scratch each time this runs.
        m_Keys = New Dictionary(Of String, String)
        For Each cieUnit As Braretix.Network.Data.Units.EngineeringUnits In [Enum].GetValues(GetType(Braretix.Network.Data.Units.EngineeringUnits))
            Dim key As String = GetKey(cieUnit.ToString)
            ' Equality means either the names already match or GetKey found no match. In both
            ' cases no entry is stored, and GetStandardName falls back to the lowercase name.
            If Not key.Equals(cieUnit.ToString.ToLower) Then
                m_Keys.Add(cieUnit.ToString.ToLower, key)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Builds m_Keys in the opposite direction from FillKeys. Each key is a SmartVueUnit
    ''' description with spaces removed, and each value is the lowercase member name. Running it
    ''' replaces whatever FillKeys stored.
    ''' </summary>
    Private Shared Sub FillKeysFast()
        m_Keys = New Dictionary(Of String, String)
        For Each cieUnit As Braretix.Gpl.Model.Configuration.Common.SmartVueUnit In [Enum].GetValues(GetType(Braretix.Gpl.Model.Configuration.Common.SmartVueUnit))
            ' Every SmartVueUnit member must carry a DescriptionAttribute. Otherwise
            ' GetDescriptionKey dereferences Nothing and throws NullReferenceException.
            Dim key As String = GetDescriptionKey(cieUnit)
            If Not key.Equals(cieUnit.ToString.ToLower) Then
                m_Keys.Add(key, cieUnit.ToString.ToLower)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Gets an uniconized key.
    ''' </summary>
    ''' <param name="key">The key.</param>
    ''' <returns>S string representing the unique key</returns>
    Private Shared Function GetKey(ByVal key As String) As String
        ' Three pipe-delimited variants are built: the lowercase name, the name with every "per"
        ' removed, and the name with every "of" removed. For an input like KilogramsPerHour this
        ' gives "|kilogramsperhour|kilogramshour|kilogramsperhour|". Replace removes the substring
        ' wherever it occurs, not only as a whole word.
        Dim generatedKey As String = String.Format("|{0}|{1}|{2}|", key.ToLower, key.ToLower.Replace("per", ""), key.ToLower.Replace("of", ""))
        ' Members are tried in enum order and the first one that matches wins.
        For Each cieUnit As Braretix.Gpl.Model.Configuration.Common.SmartVueUnit In [Enum].GetValues(GetType(Braretix.Gpl.Model.Configuration.Common.SmartVueUnit))
            ' The surrounding pipes force a whole-segment match. A short name therefore cannot
            ' match inside a longer variant, e.g. "hour" does not match "kilogramshour".
            If generatedKey.Contains(String.Format("|{0}|", cieUnit.ToString.ToLower)) Then
                Return cieUnit.ToString.ToLower
            End If
        Next
        ' With no SmartVueUnit match, the input comes back lowercased. FillKeys treats that as "no
        ' mapping".
        Return key.ToLower
    End Function

    ''' <summary>
    ''' Gets the key of an enumeration value.
    ''' </summary>
    ''' <param name="value">The value.</param>
    ''' <returns>Returns string</returns>
    Private Shared Function GetDescriptionKey(ByVal value As Braretix.Gpl.Model.Configuration.Common.SmartVueUnit) As String
        ' Example: a description "Kilograms Per Hour" becomes "kilogramsperhour".
        Return Tools.Units.GetEnumMemberAttribute(Of System.ComponentModel.DescriptionAttribute)(value).Description.Replace(" ", String.Empty).ToLower
    End Function

    ''' <summary>
    ''' Gets the enumeration value member attribute
    ''' </summary>
    ''' <typeparam name="T">The type of the attribute.</typeparam>
    ''' <param name="value">The value containing the attribute.</param>
    ''' <returns>Returns instance of T</returns>
    Private Shared Function GetEnumMemberAttribute(Of T As Attribute)(ByVal value As Object) As T
        ' ToString of an enum gives the member name, which is also the name of its backing field.
        ' A combined or undefined value yields text that names no field, so the method returns
        ' Nothing.
        Dim fiInfo As System.Reflection.FieldInfo = value.GetType().GetField(value.ToString)
        If fiInfo Is Nothing Then Return Nothing
        ' TryCast returns Nothing when the member has no attribute of type T.
        Return TryCast(Attribute.GetCustomAttribute(fiInfo, GetType(T)), T)
    End Function

    ''' <summary>
    ''' Gets the unit.
    ''' </summary>
    ''' <param name="id">The id.</param>
    Public Shared Function GetUnit(ByVal id As Object) As Braretix.Network.Data.Units.Unit
        ' id may be an EngineeringUnits value or a number convertible to one. ScalarProperty
        ' values and Unit Ids both reach UnitsManager this way.
        Return Braretix.Network.Data.Units.UnitsManager.GetUnit(CType(id, Braretix.Network.Data.Units.EngineeringUnits))
    End Function

    ''' <summary>
    ''' Determines whether [is symbol need change] [the specified context].
    ''' </summary>
    ''' <param name="context">The context.</param>
    ''' <param name="format">The format.</param>
    ''' <returns>
    ''' <c>true</c> if [is symbol need change] [the specified context]; otherwise, <c>false</c>.
    ''' </returns>
    Public Shared Function MeasurementSystemNeedChange(ByVal context As Conversion.Gfx.Rules.ProjectFormatConversionContext, ByVal format As Braretix.Network.Data.Units.Unit) As Boolean
        ' Delegates to the MeasurementSystem overload, using the system the conversion context
        ' targets.
        Return MeasurementSystemNeedChange(context.MeasurementSystem, format)
    End Function

    ''' <summary>
    ''' Determines whether [is format need change measurement system] [the specified target].
    ''' </summary>
    ''' <param name="target">The target.</param>
    ''' <param name="format">The format.</param>
    ''' <returns>
    ''' <c>true</c> if [is format need change measurement system] [the specified target]; otherwise, <c>false</c>.
    ''' </returns>
    Public Shared Function MeasurementSystemNeedChange(ByVal target As Braretix.Network.Data.MeasurementSystem, ByVal format As Braretix.Network.Data.Units.Unit) As Boolean
        ' True only when a unit is given, it belongs to another system, its group has a US base
        ' unit, and that US base differs from the SI base. Groups whose two base units share an Id
        ' are never converted.
        Return (format IsNot Nothing AndAlso Not target.Equals(format.MeasurementSystem) AndAlso format.Group.BaseUsUnit IsNot Nothing AndAlso Not format.Group.BaseUsUnit.Id = format.Group.BaseSiUnit.Id)
    End Function

    ''' <summary>
    ''' Determines whether [is symbol need change] [the specified context].
    ''' </summary>
    ''' <param name="context">The context.</param>
    ''' <param name="format">The format.</param>
    ''' <returns>
    ''' <c>true</c> if [is symbol need change] [the specified context]; otherwise, <c>false</c>.
    ''' </returns>
    Public Shared Function MeasurementSystemNeedChange(ByVal context As Conversion.Gfx.Rules.ProjectFormatConversionContext, ByVal format As Braretix.Network.Data.Lon.TypeFormatInfo) As Boolean
        ' Delegates to the TypeFormatInfo overload with the context's target measurement system.
        Return MeasurementSystemNeedChange(context.MeasurementSystem, format)
    End Function

    ''' <summary>
    ''' Determines whether [is format need change measurement system] [the specified target].
    ''' </summary>
    ''' <param name="target">The target.</param>
    ''' <param name="format">The format.</param>
    ''' <returns>
    ''' <c>true</c> if [is format need change measurement system] [the specified target]; otherwise, <c>false</c>.
    ''' </returns>
    Public Shared Function MeasurementSystemNeedChange(ByVal target As Braretix.Network.Data.MeasurementSystem, ByVal format As Braretix.Network.Data.Lon.TypeFormatInfo) As Boolean
        ' For format-info descriptors, only format names containing "#" count as convertible. A
        ' null or empty name always gives False.
        Return (format IsNot Nothing AndAlso Not target.Equals(format.ConversionInfo.MeasurementSystem) AndAlso Not String.IsNullOrEmpty(format.FormatName) AndAlso format.FormatName.Contains("#"))
    End Function

    ''' <summary>
    ''' Convert the value between formats.
    ''' </summary>
    ''' <param name="value">The value.</param>
    ''' <param name="fromFormat">The from format.</param>
    ''' <param name="toFormat">The to format.</param>
    Public Shared Function Convert(ByVal value As Object, ByVal fromFormat As Braretix.Network.Data.Lon.TypeFormatInfo, ByVal toFormat As Braretix.Network.Data.Lon.TypeFormatInfo) As Object
        ' Non-numeric, empty, NaN or infinite values pass through unchanged, so callers may send
        ' any stored value.
        If Not IsConvertibleValue(value) Then
            Return value
        Else
            ' Linear conversion through a common base: base = value × fromMultiplier + fromOffset,
            ' then result = (base − toOffset) / toMultiplier. Example: value 5, from (×2, +10), to
            ' (×4, +2) gives (5×2+10−2)/4 = 4.5. Both ConversionInfo objects must be
            ' FormatConversionInfo, or DirectCast throws.
            Return (((value * DirectCast(fromFormat.ConversionInfo, Braretix.Network.Data.Lon.Drf.FormatConversionInfo).Multiplier) + DirectCast(fromFormat.ConversionInfo, Braretix.Network.Data.Lon.Drf.FormatConversionInfo).Offset) - DirectCast(toFormat.ConversionInfo, Braretix.Network.Data.Lon.Drf.FormatConversionInfo).Offset) / DirectCast(toFormat.ConversionInfo, Braretix.Network.Data.Lon.Drf.FormatConversionInfo).Multiplier
        End If
    End Function

    ''' <summary>
    ''' Convert the value between formats.
    ''' </summary>
    ''' <param name="value">The value.</param>
    ''' <param name="format">The from format.</param>
    ''' <param name="target">The target to create to format from the measurement system.</param>
    Public Shared Function Convert(ByVal value As Object, ByVal format As Braretix.Network.Data.Lon.TypeFormatInfo, ByVal target As Braretix.Network.Data.MeasurementSystem) As Object
        If Not IsConvertibleValue(value) Then
            Return value
        Else
            ' The target format is a clone of the source switched to the default format of the
            ' target system. The caller's format is never altered.
            Return Convert(value, format, Units.ConvertFormat(format, target))
        End If
    End Function

    ''' <summary>
    ''' Convert the value between formats.
    ''' </summary>
    ''' <param name="value">The value.</param>
    ''' <param name="format">The from format.</param>
    ''' <param name="target">The target to create to format from the measurement system.</param>
    Public Shared Function Convert(ByVal value As Object, ByVal format As Braretix.Network.Data.Units.Unit, ByVal target As Braretix.Network.Data.MeasurementSystem) As Object
        If Not IsConvertibleValue(value) Then
            Return value
        Else
            ' The target is the base unit of the source unit's group for the requested system.
            Return Convert(value, format, Units.ConvertFormat(format, target))
        End If
    End Function

    Public Shared Function Convert(ByVal value As Object, ByVal fromFormat As Braretix.Network.Data.Units.Unit, ByVal toFormat As Braretix.Network.Data.Units.Unit) As Object
        If Not IsConvertibleValue(value) Then
            Return value
        Else
            ' The value is coerced to Double, so a numeric string such as "12.5" is accepted here.
            ' Unit.ConvertValue does the arithmetic.
            Return fromFormat.ConvertValue(CDbl(value), toFormat)
        End If
    End Function

    ''' <summary>
    ''' Is convertible value.
    ''' </summary>
    ''' <param name="value">The value.</param>
    ''' <returns>
    ''' <c>true</c> if [is convertible value] [the specified value]; otherwise, <c>false</c>.
    ''' </returns>
    Public Shared Function IsConvertibleValue(ByVal value As Object) As Boolean
        ' False for Nothing, empty text and non-numeric text, and for Double or Single NaN and
        ' infinities. Example: 3 and "7" give True, while "" and Double.PositiveInfinity give
        ' False.
        If (Not String.IsNullOrEmpty(value) AndAlso IsNumeric(value)) AndAlso Not (value.GetType.Equals(GetType(Double)) AndAlso (Double.IsNaN(value) OrElse Double.IsInfinity(value))) AndAlso Not (value.GetType.Equals(GetType(Single)) AndAlso (Single.IsNaN(value) OrElse Single.IsInfinity(value))) Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Converts the format from a measurement system to another.
    ''' </summary>
    ''' <param name="format">The format.</param>
    ''' <param name="target">The target.</param>
    ''' <returns>The converted format.</returns>
    Public Shared Function ConvertFormat(ByVal format As Braretix.Network.Data.Lon.TypeFormatInfo, ByVal target As Braretix.Network.Data.MeasurementSystem) As Braretix.Network.Data.Lon.TypeFormatInfo
        ' Cloning keeps the source descriptor intact, because ChangeToDefaultUS/SI change the
        ' object they are called on.
        Dim result As Braretix.Network.Data.Lon.TypeFormatInfo = format.Clone
        ' Any target other than US is treated as SI.
        If target = Braretix.Network.Data.MeasurementSystem.US Then
            result.ChangeToDefaultUS()
        Else
            result.ChangeToDefaultSI()
        End If
        Return result
    End Function

    ''' <summary>
    ''' Converts the format from a measurement system to another.
    ''' </summary>
    ''' <param name="format">The format.</param>
    ''' <param name="target">The target.</param>
    ''' <returns>The converted format.</returns>
    Public Shared Function ConvertFormat(ByVal format As Braretix.Network.Data.Units.Unit, ByVal target As Braretix.Network.Data.MeasurementSystem) As Braretix.Network.Data.Units.Unit
        ' Returns the group's base unit for the target system. Like the other overload, every
        ' non-US target selects the SI base unit.
        Return IIf(target = Braretix.Network.Data.MeasurementSystem.US, format.Group.BaseUsUnit, format.Group.BaseSiUnit)
    End Function

    ''' <summary>
    ''' Changes the format.
    ''' </summary>
    ''' <param name="context">The context.</param>
    ''' <param name="item">The item.</param>
    ''' <param name="formatName">Name of the format.</param>
    ''' <param name="owner">The owner.</param>
    Public Shared Function ChangeFormat(ByVal context As Conversion.Gfx.Rules.ProjectFormatConversionContext, ByVal item As Object, ByVal formatName As String, ByVal owner As Conversion.Gfx.Rules.BaseConversionRule) As Boolean
        ' Returns True only when a format was actually replaced or rewritten. A query that throws
        ' is logged and treated like a missing format, giving False.
        Dim format As Object = Nothing
        Try
            format = Braretix.Shared.Tools.ObjectTools.GetObjectFromQuery(item, formatName)
        Catch ex As Exception
            Loggers.Logger.Error(String.Format("An error occured while getting format object with name {0} from the object {1}.", formatName, item.GetType.Name), ex)
        End Try
        If format IsNot Nothing Then
            ' With Select Case True, the first Case whose type test holds runs the matching
            ' handler. Any other runtime type falls through to False.
            Select Case True
                Case TypeOf format Is Braretix.Gpl.Model.Shapes.Blocks.EngineeringUnitsFormat
                    Return ChangeEngineeringUnitsFormat(context, item, format, formatName, owner)
                Case TypeOf format Is Braretix.Gpl.Model.Shapes.Blocks.DrfFormat
                    Return ChangeDrfFormat(context, item, format, formatName, owner)
                Case TypeOf format Is Braretix.Gpl.Model.Configuration.ScalarProperty
                    Return ChangeScalarFormat(context, item, format, owner)
                Case TypeOf format Is Braretix.Shared.Properties.GenericProperty(Of Braretix.Gpl.Model.Configuration.Common.SmartVueUnit)
                    Return ChangeSmartVueFormat(context, item, format, owner)
                ' Icon properties hold a value-holder object rather than the enum itself, so they
                ' need their own handler.
                Case TypeOf format Is Braretix.Shared.Properties.GenericProperty(Of Braretix.Gpl.Model.Configuration.Common.ISmartVueValueHolder)
                    Return ChangeSmartVueIconFormat(context, item, format, owner)
            End Select
        End If
        Return False
    End Function

    Private Shared Function ChangeEngineeringUnitsFormat(ByVal context As Conversion.Gfx.Rules.ProjectFormatConversionContext, ByVal item As Object, ByVal format As Braretix.Gpl.Model.Shapes.Blocks.EngineeringUnitsFormat, ByVal formatName As String, ByVal owner As Conversion.Gfx.Rules.BaseConversionRule) As Boolean
        ' formatName is a slash-separated query path. The last segment names the property to set
        ' and the rest locates the object that owns it. For "Block/Format", the "Format" property
        ' of item's "Block" is set; with no slash, the property is set on item itself.
        Dim indexOf As Integer = formatName.LastIndexOf("/")
        Dim pValueName As String = formatName
        Dim objProperty As Object = item
        If indexOf > -1 Then
            pValueName = formatName.Substring(indexOf + 1)
            objProperty = Braretix.Shared.Tools.ObjectTools.GetObjectFromQuery(item, formatName.Remove(indexOf))
        End If
        ' Only units that belong to another system and have a distinct base unit in that system
        ' are replaced.
        If MeasurementSystemNeedChange(context, format.Units) Then
            Dim targetUnit As Braretix.Network.Data.Units.Unit = ConvertFormat(format.Units, context.MeasurementSystem)
            ' The message is built only when info logging is enabled, to avoid formatting costs
            ' otherwise.
            If Loggers.Logger.IsInfoEnabled Then owner.AddConversionInfo(String.Format("The format {0} is converted from {1} to {2} on the object {3}", formatName, format.Units.Name, targetUnit.Name, item.GetType.Name))
            ' A new EngineeringUnitsFormat wrapping the target unit is assigned through the
            ' setter, public or not, instead of mutating the existing format object.
            objProperty.GetType.InvokeMember(pValueName, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.SetProperty, Nothing, objProperty, New Object() {New Braretix.Gpl.Model.Shapes.Blocks.EngineeringUnitsFormat(targetUnit)})
            Return True
        End If
        Return False
    End Function

    Private Shared Function ChangeDrfFormat(ByVal context As Conversion.Gfx.Rules.ProjectFormatConversionContext, ByVal item As Object, ByVal format As Braretix.Gpl.Model.Shapes.Blocks.DrfFormat, ByVal formatName As String, ByVal owner As Conversion.Gfx.Rules.BaseConversionRule) As Boolean
        Dim indexOf As Integer = formatName.LastIndexOf("/")
        Dim pValueName As String = formatName
        Dim objProperty As Object = item
        If indexOf > -1 Then
            pValueName = formatName.Substring(indexOf + 1)
            objProperty = Braretix.Shared.Tools.ObjectTools.GetObjectFromQuery(item, formatName.Remove(indexOf))
        End If
        ' Uses the TypeFormatInfo rule, so only "#"-style format names in another system qualify.
        If MeasurementSystemNeedChange(context, format.Format) Then
            ' targetFormat is a clone set to the default of the context's system. The old
            ' descriptor stays attached to the old DrfFormat.
            Dim targetFormat As Braretix.Network.Data.Lon.TypeFormatInfo = ConvertFormat(format.Format, context.MeasurementSystem)
            If Loggers.Logger.IsInfoEnabled Then owner.AddConversionInfo(String.Format("The format {0} is converted from {1} to {2} on the object {3}", formatName, format.Format.FormatName, targetFormat.FormatName, item.GetType.Name))
            ' The new DrfFormat is written through reflection in the same way as the
            ' engineering-units case.
            objProperty.GetType.InvokeMember(pValueName, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.SetProperty, Nothing, objProperty, New Object() {New Braretix.Gpl.Model.Shapes.Blocks.DrfFormat(targetFormat)})
            Return True
        End If
        Return False
    End Function

    Private Shared Function ChangeScalarFormat(ByVal context As Conversion.Gfx.Rules.ProjectFormatConversionContext, ByVal item As Object, ByVal format As Braretix.Gpl.Model.Configuration.ScalarProperty, ByVal owner As Conversion.Gfx.Rules.BaseConversionRule) As Boolean
        ' Value holds an EngineeringUnits number. It is read once so the original can still be
        ' logged after being overwritten.
        Dim currUnit As Braretix.Network.Data.Units.EngineeringUnits = format.Value
        Dim cieUnits As Braretix.Network.Data.Units.Unit = GetUnit(currUnit)
        If MeasurementSystemNeedChange(context, cieUnits) Then
            ' The property is rewritten in place with the Id of the target base unit.
            format.Value = ConvertFormat(cieUnits, context.MeasurementSystem).Id
            If Loggers.Logger.IsInfoEnabled Then
                Dim newUnit As Braretix.Network.Data.Units.EngineeringUnits = format.Value
                owner.AddConversionInfo(String.Format("The format {0} on SmartVueUnit is converted from {1} to {2} on the object {3}", format.DisplayName, currUnit.ToString, newUnit.ToString, item.GetType.Name))
            End If
            Return True
        End If
        Return False
    End Function

    Private Shared Function ChangeSmartVueFormat(ByVal context As Conversion.Gfx.Rules.ProjectFormatConversionContext, ByVal item As Object, ByVal format As Braretix.Shared.Properties.GenericProperty(Of Braretix.Gpl.Model.Configuration.Common.SmartVueUnit), ByVal owner As Conversion.Gfx.Rules.BaseConversionRule) As Boolean
        Dim currUnit As Braretix.Gpl.Model.Configuration.Common.SmartVueUnit = format.Value
        ' The SmartVueUnit member is mapped to EngineeringUnits by shared standard name, with any
        ' "Blink" prefix stripped. A name absent from the EngineeringUnits table throws
        ' KeyNotFoundException.
        Dim cieUnits As Braretix.Network.Data.Units.Unit = GetUnit(ConvertEnum(Of Braretix.Network.Data.Units.EngineeringUnits)(currUnit, False))
        If MeasurementSystemNeedChange(context, cieUnits) Then
            ' The target unit's Id is mapped back to a SmartVueUnit member by name and stored in
            ' place.
            format.Value = ConvertEnum(Of Braretix.Gpl.Model.Configuration.Common.SmartVueUnit)(ConvertFormat(cieUnits, context.MeasurementSystem).Id, False)
            If Loggers.Logger.IsInfoEnabled Then
                Dim newUnit As Braretix.Gpl.Model.Configuration.Common.SmartVueUnit = format.Value
                owner.AddConversionInfo(String.Format("The format {0} on SmartVueUnit is converted from {1} to {2} on the object {3}", format.DisplayName, currUnit.ToString, newUnit.ToString, item.GetType.Name))
            End If
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Units the change to measurement system.
    ''' </summary>
    ''' <param name="context">The context.</param>
    ''' <param name="item">The item.</param>
    ''' <param name="format">The format.</param>
    ''' <returns>
    ''' <c>true</c> if [is property changed] [the specified format]; otherwise, <c>false</c>.
    ''' </returns>
    Private Shared Function ChangeSmartVueIconFormat(ByVal context As Conversion.Gfx.Rules.ProjectFormatConversionContext, ByVal item As Object, ByVal format As Braretix.Shared.Properties.GenericProperty(Of Braretix.Gpl.Model.Configuration.Common.ISmartVueValueHolder), ByVal owner As Conversion.Gfx.Rules.BaseConversionRule) As Boolean
        ' ValueSelect holds the icon enum currently selected in the holder.
        Dim currUnit As Braretix.Gpl.Model.Configuration.Common.SmartVueUnitIcon = format.Value.ValueSelect
        Dim currentUnit As Braretix.Gpl.Model.Configuration.Common.SmartVueUnitIcon = currUnit
        ' The icon is mapped to an EngineeringUnits member with "Blink" stripped, so blinking and
        ' plain icons resolve to the same unit.
        Dim cieUnits As Braretix.Network.Data.Units.Unit = GetUnit(ConvertEnum(Of Braretix.Network.Data.Units.EngineeringUnits)(currentUnit, False))
        If MeasurementSystemNeedChange(context, cieUnits) Then
            ' If the original icon name starts with "Blink", "blink" is prepended to the target
            ' unit's standard name so the blinking variant is kept. The holder is replaced with a
            ' new SmartVueValueHolder rather than edited.
            format.Value = New Braretix.Gpl.Model.Configuration.Common.SmartVueValueHolder(ConvertEnum(Of Braretix.Gpl.Model.Configuration.Common.SmartVueUnitIcon)(ConvertFormat(cieUnits, context.MeasurementSystem).Id, currentUnit.ToString.StartsWith("Blink"), "Blink"))
            If Loggers.Logger.IsInfoEnabled Then
                Dim newUnit As Braretix.Gpl.Model.Configuration.Common.SmartVueUnitIcon = format.Value.ValueSelect
                owner.AddConversionInfo(String.Format("The format {0} on SmartVueUnitIcon is converted from {1} to {2} on the object {3}", format.DisplayName, currUnit.ToString, newUnit.ToString, item.GetType.Name))
            End If
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Converts every value path on item from the unit of formatObject to the base unit of the
    ''' context's system. Returns True when at least one path was written.
    ''' </summary>
    Public Shared Function ChangeValue(ByVal context As Conversion.Gfx.Rules.ProjectFormatConversionContext, ByVal item As Object, ByVal formatObject As Object, ByVal valuePath As String(), ByVal owner As Conversion.Gfx.Rules.BaseConversionRule, ByVal deltaConversion As Boolean) As Boolean
        Dim nbValues As Integer = 0
        ' GetFormat reduces the many wrapper types to a Unit or a TypeFormatInfo. Anything else
        ' yields Nothing and no conversion.
        Dim fromFormat As Object = GetFormat(formatObject)
        ' fromFormat is typed Object, so the MeasurementSystemNeedChange overload is chosen at run
        ' time from the actual Unit or TypeFormatInfo type.
        If fromFormat IsNot Nothing AndAlso MeasurementSystemNeedChange(context, fromFormat) Then
            ' ConvertFormat is also resolved at run time, so toFormat has the same type as
            ' fromFormat.
            Dim toFormat As Object = ConvertFormat(fromFormat, context.MeasurementSystem)
            If Loggers.Logger.IsInfoEnabled Then
                owner.AddConversionInfo(String.Format("Begin of the value conversion from format [name:{0}-type:{1}] to format [name:{2}-type:{1}]", GetFormatName(fromFormat), fromFormat.GetType.Name, GetFormatName(toFormat)))

                ' The loop is the same in both branches. The info branch only brackets it with
                ' begin and end messages.
                For Each path As String In valuePath
                    ' Each path that ConvertValue writes successfully adds one to the count.
                    nbValues += IIf(ConvertValue(item, path, fromFormat, toFormat, owner, deltaConversion), 1, 0)
                Next
                owner.AddConversionInfo(String.Format("End of the value conversion"))
            Else
                For Each path As String In valuePath
                    nbValues += IIf(ConvertValue(item, path, fromFormat, toFormat, owner, deltaConversion), 1, 0)
                Next
            End If
        End If
        Return nbValues > 0
    End Function

    ''' <summary>
    ''' Resolves the format object by query first. On failure the error is logged, format stays
    ''' Nothing, and the other overload returns False.
    ''' </summary>
    Public Shared Function ChangeValue(ByVal context As Conversion.Gfx.Rules.ProjectFormatConversionContext, ByVal item As Object, ByVal formatName As String, ByVal valuePath As String(), ByVal owner As Conversion.Gfx.Rules.BaseConversionRule, ByVal deltaConversion As Boolean) As Boolean
        Dim format As Object = Nothing
        Try
            format = Braretix.Shared.Tools.ObjectTools.GetObjectFromQuery(item, formatName)
        Catch ex As Exception
            Loggers.Logger.Error(String.Format("An error occured while getting format object with name {0} from the object {1}.", formatName, item.GetType.Name), ex)
        End Try
        Return ChangeValue(context, item, format, valuePath, owner, deltaConversion)
    End Function

    ''' <summary>
    ''' Unwraps a format holder into the descriptor used for conversion. EngineeringUnitsFormat
    ''' gives its Unit, DrfFormat gives its TypeFormatInfo, and the enum-based properties give the
    ''' Unit of the matching EngineeringUnits member. Unknown types give Nothing.
    ''' </summary>
    Private Shared Function GetFormat(ByVal format As Object) As Object
        Dim result As Object = Nothing
        If format Is Nothing Then Return Nothing
        Select Case True
            Case TypeOf format Is Braretix.Gpl.Model.Shapes.Blocks.EngineeringUnitsFormat
                result = CType(format, Braretix.Gpl.Model.Shapes.Blocks.EngineeringUnitsFormat).Units
            Case TypeOf format Is Braretix.Gpl.Model.Shapes.Blocks.DrfFormat
                result = CType(format, Braretix.Gpl.Model.Shapes.Blocks.DrfFormat).Format
            Case TypeOf format Is Braretix.Gpl.Model.Configuration.ScalarProperty
                result = GetUnit(CType(format, Braretix.Gpl.Model.Configuration.ScalarProperty).Value)
            Case TypeOf format Is Braretix.Shared.Properties.GenericProperty(Of Braretix.Gpl.Model.Configuration.Common.SmartVueUnit)
                result = GetUnit(ConvertEnum(Of Braretix.Network.Data.Units.EngineeringUnits)(CType(format, Braretix.Shared.Properties.GenericProperty(Of Braretix.Gpl.Model.Configuration.Common.SmartVueUnit)).Value, False))
            Case Else
                Dim formatType As Type = format.GetType
                If formatType.IsGenericType Then
                    ' Comparing generic type definitions matches any closed GenericProperty. The
                    ' SmartVueUnit form was already caught by the case above.
                    If formatType.GetGenericTypeDefinition = GetType(Braretix.Shared.Properties.GenericProperty(Of )) Then
                        ' The first public property named "Value" is used, and the loop stops
                        ' there.
                        For Each mbProperty As Reflection.PropertyInfo In formatType.GetProperties
                            If mbProperty.Name = "Value" Then
                                ' The property value's name must map to an EngineeringUnits
                                ' member, or ConvertEnum throws KeyNotFoundException.
                                result = GetUnit(ConvertEnum(Of Braretix.Network.Data.Units.EngineeringUnits)(mbProperty.GetValue(format, Nothing), False))
                                Exit For
                            End If
                        Next
                    End If
                End If
        End Select
        Return result
    End Function

    ''' <summary>
    ''' Produces a label for log messages only. Units are shown by Id and format infos by
    ''' FormatName; Nothing and unrecognized types give an empty string.
    ''' </summary>
    Public Shared Function GetFormatName(ByVal format As Object) As String
        If format IsNot Nothing Then
            Select Case True
                Case TypeOf format Is Braretix.Network.Data.Units.Unit
                    Return CType(format, Braretix.Network.Data.Units.Unit).Id.ToString
                Case TypeOf format Is Braretix.Network.Data.Lon.TypeFormatInfo
                    Return CType(format, Braretix.Network.Data.Lon.TypeFormatInfo).FormatName
                Case TypeOf format Is Braretix.Gpl.Model.Shapes.Blocks.EngineeringUnitsFormat
                    Return CType(format, Braretix.Gpl.Model.Shapes.Blocks.EngineeringUnitsFormat).Units.Id.ToString
                Case TypeOf format Is Braretix.Gpl.Model.Shapes.Blocks.DrfFormat
                    Return CType(format, Braretix.Gpl.Model.Shapes.Blocks.DrfFormat).Format.FormatName
                Case TypeOf format Is Braretix.Gpl.Model.Configuration.ScalarProperty
                    Return GetUnit(CType(format, Braretix.Gpl.Model.Configuration.ScalarProperty).Value).Id.ToString
                Case TypeOf format Is Braretix.Shared.Properties.GenericProperty(Of Braretix.Gpl.Model.Configuration.Common.SmartVueUnit)
                    Return CType(format, Braretix.Shared.Properties.GenericProperty(Of Braretix.Gpl.Model.Configuration.Common.SmartVueUnit)).Value.ToString
            End Select
        End If
        Return String.Empty
    End Function

    ''' <summary>
    ''' Reads the value at path, converts it, and writes it back through reflection. Returns False,
    ''' after logging, when the property cannot be found, coerced or set.
    ''' </summary>
    Public Shared Function ConvertValue(ByVal item As Object, ByVal path As String, ByVal format As Object, ByVal toFormat As Object, ByVal owner As Conversion.Gfx.Rules.BaseConversionRule, ByVal deltaConversion As Boolean) As Boolean
        ' The path must resolve to a non-null value, because ToString is called on the result to
        ' keep the original text for logging.
        Dim currValue As String = Braretix.Shared.Tools.ObjectTools.GetObjectFromQuery(item, path).ToString
        Dim newValue As Object = Convert(Braretix.Shared.Tools.ObjectTools.GetObjectFromQuery(item, path), format, toFormat)
        If deltaConversion Then
            ' Delta conversion subtracts the converted zero so the offsets cancel and only the
            ' scale applies. With from (×2, +10) and to (×4, +2), 5 converts to 4.5 and zero to 2,
            ' leaving 2.5, which is 5×2/4.
            newValue = newValue - Convert(0.0, format, toFormat)
        End If
        ' Splits path into an owner path and a property name, in the same way as the format
        ' setters.
        Dim indexOf As Integer = path.LastIndexOf("/")
        Dim pValueName As String = path
        Dim objProperty As Object = item
        If indexOf > -1 Then
            pValueName = path.Substring(indexOf + 1)
            objProperty = Braretix.Shared.Tools.ObjectTools.GetObjectFromQuery(item, path.Remove(indexOf))
        End If
        Dim valueProperty As Reflection.PropertyInfo = Nothing
        Try
            ' GetProperty throws AmbiguousMatchException when several properties share the name,
            ' e.g. a redeclared property with another type. The retry asks for the one typed
            ' Object.
            valueProperty = objProperty.GetType.GetProperty(pValueName)
        Catch ex As Reflection.AmbiguousMatchException
            valueProperty = objProperty.GetType.GetProperty(pValueName, GetType(Object))
        End Try
        ' With no matching property, the value is left unchanged and the path does not count as
        ' converted.
        If valueProperty Is Nothing Then
            Loggers.Logger.Error(String.Format("An error occured while converting the value {0} to {1} on the property {2} of object {3}.", currValue, newValue.ToString, path, item.GetType.Name))
            Return False
        Else
            Try
                ' The Double result is coerced to the property's declared type. For an Integer
                ' property, 4.5 becomes 4 because Convert rounds half to even.
                newValue = System.Convert.ChangeType(newValue, valueProperty.PropertyType)
            Catch ex As Exception
                Loggers.Logger.Error(String.Format("An error occured while converting the value {0} to type {1} on the property {2} of object {3}.", currValue, valueProperty.PropertyType.Name, path, item.GetType.Name), ex)
                Return False
            End Try
            Try
                ' Every value that reaches this point is also written to the console, whatever the
                ' log level.
                Console.WriteLine(String.Format("The value {0} converted to the value {1} on the property {2} of the object {3} (from {4} to {5}).", currValue, newValue.ToString, path, item.GetType.Name, GetFormatName(format), GetFormatName(toFormat)))
                ' Exceptions thrown by the setter are caught below and reported as a failed
                ' conversion.
                valueProperty.SetValue(objProperty, newValue, Nothing)
                If Loggers.Logger.IsInfoEnabled Then
                    owner.AddConversionInfo(String.Format("The value {0} converted to the value {1} on the property {2} of the object {3}.", currValue, newValue.ToString, path, item.GetType.Name))
                End If
                Return True
            Catch ex As Exception
                Loggers.Logger.Error(String.Format("An error occured while converting the value {0} to {1} on the property {2} of object {3}.", currValue, newValue.ToString, path, item.GetType.Name), ex)
                Return False
            End Try
        End If
    End Function

    ''' <summary>
    ''' Gets the standard name of a unit.
    ''' </summary>
    ''' <param name="value">The unit name. </param>
    ''' <returns>Return a string representing the universal standard unit key.
    ''' </returns>
    Private Shared Function GetStandardName(ByVal value As String) As String
        ' Going through Keys triggers lazy initialization on first use. Lookup is by lowercase
        ' name, and the result is the mapped SmartVueUnit name or the lowercase input.
        If Keys.ContainsKey(value.ToLower) Then
            Return Keys.Item(value.ToLower)
        Else
            Return value.ToLower
        End If
    End Function

    Private Shared Function GetStandardNameWithFiltrageBlink(ByVal value As String) As String
        ' The prefix test is case-sensitive, so only names starting exactly with "Blink" are
        ' stripped.
        If value.StartsWith("Blink") Then
            Return GetStandardName(value.Substring("Blink".Length))
        Else
            Return GetStandardName(value)
        End If
    End Function

    ''' <summary>
    ''' Converts with the corret method.
    ''' </summary>
    ''' <typeparam name="T">The enumuration type. </typeparam>
    ''' <param name="value">The value the object value. </param>
    ''' <returns>Retruns the <see cref="T"/></returns>
    Public Shared Function ConvertEnum(Of T)(ByVal value As Object, ByVal isPrefixed As Boolean, ByVal ParamArray prefix As String()) As T
        ' T must be one of the three enum types registered in EnumHolder, or the first Item lookup
        ' throws KeyNotFoundException. When prefixed, only the first prefix is used, lowercased
        ' and placed before the standard name, and any "Blink" already in the value is not
        ' stripped.
        If isPrefixed AndAlso prefix IsNot Nothing AndAlso prefix.Length > 0 Then
            Return EnumHolder.Item(GetType(T)).Item(prefix(0).ToLower & GetStandardName(value.ToString))
        Else
            ' Without a prefix, any leading "Blink" is removed before lookup, so icon members
            ' resolve to their plain unit name.
            Return EnumHolder.Item(GetType(T)).Item(GetStandardNameWithFiltrageBlink(value.ToString))
        End If
    End Function

    ''' <summary>
    ''' Gets the unit from xml tridium.
    ''' </summary>
    ''' <param name="xmlNode">The XML node.</param>
    ''' <returns>Returns string unit.</returns>
    ''' <remarks>Should implement in the interface bacnet a method to return the unit not from the extended but in the object itself</remarks>
    Public Shared Function GetTridiumXmlUnitName(ByVal xmlNode As System.Xml.XmlNode) As String
        ' The node must have a "v" attribute; otherwise Attributes("v") is Nothing and reading
        ' Value throws.
        Dim unitValue As String = xmlNode.Attributes("v").Value
        ' The unit is located by searching the attribute text for the "units=u" marker.
        Dim indexOf As Integer = unitValue.IndexOf("units=u")
        Select Case indexOf
            Case Is < 0
                ' Without the marker the node carries no unit, and an empty string is returned.
                Return String.Empty
            ' When the text already begins with the marker, it is used as is.
            Case 0
            Case Else
                ' Everything before the marker is dropped so the split below starts at it.
                unitValue = unitValue.Substring(indexOf)
        End Select
        ' Element 1 is the text between the first ':' or ';' after the marker and the next one. If
        ' no separator follows the marker, indexing element 1 throws IndexOutOfRangeException.
        Return unitValue.Split(New Char() {":"c, ";"c})(1)
    End Function
End Class
End Namespace
