Imports System.ComponentModel
Imports Braretix.Shared.Properties
Imports Braretix.Gpl.Info

Namespace Configuration
    ''' <summary>
    ''' Represents a custom tag that is already declared, set and used by the FE developer.
    ''' 
    ''' 
    ''' ATTENTION :
    ''' 	if you add new voc attributes , make sure to add support in <see cref="RALNEZO.Gpl.Model.BACnet.ConfigurationProperties.BacnetObjectState.HaystackTags"/>.
    ''' 
    ''' </summary>
    ''' <remarks></remarks>
    <Serializable()> _
    <DisplayName("Haystack Tag")> _
    Public Class HaystackTag
        Inherits TagComponent

        ''' <summary>
        ''' The string names the private method below that supplies the preset names, so it must
        ''' stay equal to that method's name if either is renamed.
        ''' </summary>
        <CustomEnumProvider("OnQueryNames", False, False)> _
        Public Overrides ReadOnly Property Name() As GenericProperty(Of String)
            Get
                Return MyBase.Name
            End Get
        End Property

        ''' <summary>
        ''' As with Name, the string must match the name of the method OnQueryKinds below.
        ''' </summary>
        <CustomEnumProvider("OnQueryKinds", False, True)> _
        Public Overrides ReadOnly Property Kind() As GenericProperty(Of TagKind)
            Get
                Return MyBase.Kind
            End Get
        End Property

#Region "Serialization"

        ''' <summary>
        ''' Common constructor for xml or soap deserialization.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub
        ''' <summary>
        ''' Constructors are not inherited, so this one must be declared here for a HaystackTag to
        ''' be rebuilt by a formatter through its base.
        ''' </summary>
        Public Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

#End Region

        ''' <summary>
        ''' Implemented event driven behavior for haystack tag definited as separate property. 
        ''' 
        ''' </summary>
        ''' <param name="e">The rised event.</param>
        ''' <remarks>
        ''' The arguments recieved are traversing through all proxies, finaly returning that one that trigger original event.
        ''' <para>This method is called after all event handlers have executed, before the event is bubbled up to parent itens. </para>
        ''' </remarks>
        Protected Overrides Sub OnPropertyChanged(ByVal e As [Shared].Properties.PropertyValueChangedEventArgs)
            ' Specific property implementation.
            If e.RootEvent.ValueChanged Then
                ' isName is always True, so each comparison below simply tests which property
                ' raised the root event, Name first and then Kind.
                Dim isName As Boolean = True
                ' The property that is raising this event should the processed.
                If (isName = (e.RootEvent.Property Is Name)) Then
                    ' The specific behavior goes here
                    ' Note : it would be a good practice to extend this with global resourceDefinition properties that are older.
                    ' Order properties so that the default haystack will be described everythime.The specific will aupdate the existing value.
                    Select Case (Name.Value)
                        ' These labels must match the names given by OnQueryNames; any other name
                        ' falls to Case Else.
                        Case "boiler"
                            ' The read-only flag is cleared before Kind is assigned and set again
                            ' after it, so the preset kind ends up locked against the user.
                            Kind.AddAttribute(New ReadOnlyPropertyAttribute(False))

                            Kind.Value = TagKind.Marker

                            Kind.AddAttribute(New ReadOnlyPropertyAttribute(True))
                            ' Preset names leave Kind not operational, while Case Else makes it
                            ' operational.
                            Kind.AddAttribute(New OperationalAttribute(False))
                        ' Both names share the String kind.
                        Case "siteRef", "dis"
                            ' The provided haystack tag won't be (kind)changed , is read only. 
                            Kind.AddAttribute(New ReadOnlyPropertyAttribute(False))

                            Kind.Value = TagKind.String

                            Kind.AddAttribute(New ReadOnlyPropertyAttribute(True))
                            Kind.AddAttribute(New OperationalAttribute(False))
                        Case "area"
                            ' The provided haystack tag won't be (kind)changed , is read only. At display 'ReadOnly will be on.
                            Kind.AddAttribute(New ReadOnlyPropertyAttribute(False))

                            Kind.Value = TagKind.Numeric

                            Kind.AddAttribute(New ReadOnlyPropertyAttribute(True))
                            Kind.AddAttribute(New OperationalAttribute(False))
                        ' Any other name unlocks Kind, resets it to String and clears Data, so a
                        ' tag renamed away from a preset keeps neither the locked kind nor the old
                        ' value.
                        Case Else
                            ' User choice , haystack tag will be manualy changed , so type and value changes are allowed.
                            ' User change kind.

                            Kind.AddAttribute(New ReadOnlyPropertyAttribute(False))
                            Kind.AddAttribute(New OperationalAttribute(True))
                            Kind.Value = TagKind.String
                            ' The value is set always by user , no default set will be considered.
                            Data.Value = String.Empty
                    End Select
                ElseIf (isName = (e.RootEvent.Property Is Kind)) Then
                    ' Reset proper value.
                    Select Case (Kind.Value)
                        ' A change of kind resets Data to that kind's empty value: False, an empty
                        ' string or 0.
                        Case TagKind.Boolean
                            Data.Value = False
                            Data.AddAttribute(New OperationalAttribute(True))
                        ' Only Marker makes Data not operational, since a marker tag carries no
                        ' value.
                        Case TagKind.Marker
                            Data.Value = String.Empty
                            Data.AddAttribute(New OperationalAttribute(False))
                        Case TagKind.Numeric
                            ' The literal 0 is stored boxed as an Integer, not as a Double.
                            Data.Value = 0
                            Data.AddAttribute(New OperationalAttribute(True))
                        Case TagKind.String
                            Data.Value = String.Empty
                            Data.AddAttribute(New OperationalAttribute(True))
                    End Select
                End If
            End If
            ' The base call runs after Kind and Data have been adjusted, so the change bubbles to
            ' parents with the tag already consistent.
            MyBase.OnPropertyChanged(e)
        End Sub

        ''' <summary>
        ''' Proivde default list of tags used with  infrastructure analytics.
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function OnQueryNames() As List(Of PropertyEnumMember)

            ' Ids 1 to 4 follow the list order; the strings are the exact names matched in
            ' OnPropertyChanged.
            Dim result As New List(Of PropertyEnumMember)
            result.Add(New PropertyEnumMember(1, "boiler"))
            result.Add(New PropertyEnumMember(2, "siteRef"))
            result.Add(New PropertyEnumMember(3, "dis"))
            result.Add(New PropertyEnumMember(4, "area"))

            Return result
        End Function

        ''' <summary>
        ''' Provide list of kinds available for custom defined tag.
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function OnQueryKinds() As List(Of PropertyEnumMember)

            Dim result As New List(Of PropertyEnumMember)
            ' Ids run 0 to 3 in this order, and the shown text is the enum member name, so
            ' renaming a TagKind member changes what is offered.
            result.Add(New PropertyEnumMember(0, TagKind.String.ToString()))
            result.Add(New PropertyEnumMember(1, TagKind.Marker.ToString()))
            result.Add(New PropertyEnumMember(2, TagKind.Boolean.ToString()))
            result.Add(New PropertyEnumMember(3, TagKind.Numeric.ToString()))

            Return result
        End Function
    End Class
End Namespace
