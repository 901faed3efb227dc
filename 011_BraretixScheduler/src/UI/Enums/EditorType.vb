' Maps each value editor choice to a caption and a .NET type through EditorType attributes. The
' enum-level Tool attribute creates the ToolIds.EditorType container, which every member names.
' All twelve members become Drived.StateButtonTool entries sharing the group string
' "EditorTypeSet", with values 0 to 11 in declaration order.
Imports Braretix.Scheduler.UI.Enums.Attributes

Namespace UI.Enums
    <Tool("", "Editor Type", 16, ToolIds.EditorType, New ToolIds() {ToolIds.None}, GetType(EditorType), "", New Boolean() {False}, "", ToolbarButtons.None, Shortcut.None)>
    Public Enum EditorType
        ''' <summary>
        ''' Attributes.EditorType is qualified so that it names the attribute class rather than this
        ''' enum, and Enums.EditorType.[Enum] names the member. The square brackets escape names
        ''' that are Visual Basic keywords.
        ''' </summary>
        <Attributes.EditorType(Enums.EditorType.[Enum], "Enumeration", ToolIds.EditorType, GetType(Drived.StateButtonTool), GetType(System.Enum), "EditorTypeSet")>
        [Enum] = 0
        ''' <summary>
        ''' Boolean is paired with GetType(System.Enum), the same type as the Enum member. A lookup
        ''' from type to member therefore finds two candidates for System.Enum.
        ''' </summary>
        <Attributes.EditorType(Enums.EditorType.[Boolean], "Boolean", ToolIds.EditorType, GetType(Drived.StateButtonTool), GetType(System.Enum), "EditorTypeSet")>
        [Boolean] = 1
        ''' <summary>
        ''' The caption for Single is "Float", while the type argument stays System.Single.
        ''' </summary>
        <Attributes.EditorType(Enums.EditorType.[Single], "Float", ToolIds.EditorType, GetType(Drived.StateButtonTool), GetType(Single), "EditorTypeSet")>
        [Single] = 2
        <Attributes.EditorType(Enums.EditorType.[Double], "Double", ToolIds.EditorType, GetType(Drived.StateButtonTool), GetType(Double), "EditorTypeSet")>
        [Double] = 3
        <Attributes.EditorType(Enums.EditorType.[SByte], "Signed Byte", ToolIds.EditorType, GetType(Drived.StateButtonTool), GetType(SByte), "EditorTypeSet")>
        [SByte] = 4
        <Attributes.EditorType(Enums.EditorType.[Short], "Signed Short", ToolIds.EditorType, GetType(Drived.StateButtonTool), GetType(Short), "EditorTypeSet")>
        [Short] = 5
        <Attributes.EditorType(Enums.EditorType.[Integer], "Signed Integer", ToolIds.EditorType, GetType(Drived.StateButtonTool), GetType(Integer), "EditorTypeSet")>
        [Integer] = 6
        <Attributes.EditorType(Enums.EditorType.[Long], "Signed Long", ToolIds.EditorType, GetType(Drived.StateButtonTool), GetType(Long), "EditorTypeSet")>
        [Long] = 7
        <Attributes.EditorType(Enums.EditorType.[Byte], "Unsigned Byte", ToolIds.EditorType, GetType(Drived.StateButtonTool), GetType(Byte), "EditorTypeSet")>
        [Byte] = 8
        <Attributes.EditorType(Enums.EditorType.[UShort], "Unsigned Short", ToolIds.EditorType, GetType(Drived.StateButtonTool), GetType(UShort), "EditorTypeSet")>
        [UShort] = 9
        <Attributes.EditorType(Enums.EditorType.[UInteger], "Unsigned Integer", ToolIds.EditorType, GetType(Drived.StateButtonTool), GetType(UInteger), "EditorTypeSet")>
        [UInteger] = 10
        <Attributes.EditorType(Enums.EditorType.[ULong], "Unsigned Long", ToolIds.EditorType, GetType(Drived.StateButtonTool), GetType(ULong), "EditorTypeSet")>
        [ULong] = 11
    End Enum
End Namespace
