' Defines the fixed choices for a static year menu as an enum: one button entry for every year
' from 1900 to 2154, then a single Any entry. Nothing here runs any logic. Each member's Tool
' attribute bundles the member itself with a literal caption, the shared ToolIds.StaticYear
' identifier and the ButtonTool type. The member's position sets its number, and only the caption
' ties that number to a calendar year, so the two must be edited together. Any differs from the
' years in its caption and in the extra True argument its attribute passes.
Imports Braretix.Scheduler.UI.Enums.Attributes
Imports Braretix.Scheduler.Drived

Namespace UI.Enums

    ''' <summary>
    ''' Members carry no explicit values, so each takes its position in the list. Item0 is 0, each
    ''' following member is one more, Item254 is 254 and Any is 255. The caption of every year entry
    ''' is therefore 1900 plus the member's value. For example, Item123 has the value 123 and the
    ''' caption "2023". Inserting, removing or reordering a member shifts the value of every member
    ''' after it. Any number already held for a member would then stand for a different year. The
    ''' 256 values, 0 to 255, all fit in one byte. One more member would push Any to 256.
    ''' </summary>
    Public Enum StaticYearMenu
        ''' <summary>
        ''' Each attribute names its own member as its first argument. A copied line must have that
        ''' argument changed together with the member name, or two attributes will carry the same
        ''' member. The caption is a literal and is not computed from the value, so it has to be
        ''' kept equal to 1900 plus the value by hand. Item0 has the value 0 and the caption "1900".
        ''' Every year entry shares ToolIds.StaticYear and the ButtonTool type, so year buttons
        ''' differ only in member and caption.
        ''' </summary>
        <Tool(StaticYearMenu.Item0, "1900", ToolIds.StaticYear, GetType(ButtonTool))> Item0
        ''' <summary>
        ''' Item1 gets 0 + 1 = 1 from its position, and its caption "1901" is 1900 + 1. Naming
        ''' StaticYearMenu.Item1 inside the enum's own declaration compiles because an enum member
        ''' is a constant. Attribute arguments may only be constants, enum values, GetType
        ''' expressions or arrays of these.
        ''' </summary>
        <Tool(StaticYearMenu.Item1, "1901", ToolIds.StaticYear, GetType(ButtonTool))> Item1
        <Tool(StaticYearMenu.Item2, "1902", ToolIds.StaticYear, GetType(ButtonTool))> Item2
        <Tool(StaticYearMenu.Item3, "1903", ToolIds.StaticYear, GetType(ButtonTool))> Item3
        <Tool(StaticYearMenu.Item4, "1904", ToolIds.StaticYear, GetType(ButtonTool))> Item4
        <Tool(StaticYearMenu.Item5, "1905", ToolIds.StaticYear, GetType(ButtonTool))> Item5
        <Tool(StaticYearMenu.Item6, "1906", ToolIds.StaticYear, GetType(ButtonTool))> Item6
        <Tool(StaticYearMenu.Item7, "1907", ToolIds.StaticYear, GetType(ButtonTool))> Item7
        <Tool(StaticYearMenu.Item8, "1908", ToolIds.StaticYear, GetType(ButtonTool))> Item8
        <Tool(StaticYearMenu.Item9, "1909", ToolIds.StaticYear, GetType(ButtonTool))> Item9
        ''' <summary>
        ''' Item10 has the value 10 and the caption "1910", the first decade step. The base year
        ''' 1900 is a multiple of 100, so the last two digits of every year caption match the last
        ''' two digits of its member's value. This gives a quick check when scanning the list: 10
        ''' and "1910", 47 and "1947", 147 and "2047", 245 and "2145".
        ''' </summary>
        <Tool(StaticYearMenu.Item10, "1910", ToolIds.StaticYear, GetType(ButtonTool))> Item10
        <Tool(StaticYearMenu.Item11, "1911", ToolIds.StaticYear, GetType(ButtonTool))> Item11
        <Tool(StaticYearMenu.Item12, "1912", ToolIds.StaticYear, GetType(ButtonTool))> Item12
        <Tool(StaticYearMenu.Item13, "1913", ToolIds.StaticYear, GetType(ButtonTool))> Item13
        <Tool(StaticYearMenu.Item14, "1914", ToolIds.StaticYear, GetType(ButtonTool))> Item14
        <Tool(StaticYearMenu.Item15, "1915", ToolIds.StaticYear, GetType(ButtonTool))> Item15
        <Tool(StaticYearMenu.Item16, "1916", ToolIds.StaticYear, GetType(ButtonTool))> Item16
        <Tool(StaticYearMenu.Item17, "1917", ToolIds.StaticYear, GetType(ButtonTool))> Item17
        <Tool(StaticYearMenu.Item18, "1918", ToolIds.StaticYear, GetType(ButtonTool))> Item18
        <Tool(StaticYearMenu.Item19, "1919", ToolIds.StaticYear, GetType(ButtonTool))> Item19
        ''' <summary>
        ''' Enum.GetValues returns members sorted by numeric value, and here declaration order and
        ''' value order are the same. A list built from it starts at Item0 ("1900"), has Item20
        ''' ("1920") as its twenty-first element and ends with Any. Values come only from position,
        ''' so moving a line changes both its value and its place in that order at once.
        ''' </summary>
        <Tool(StaticYearMenu.Item20, "1920", ToolIds.StaticYear, GetType(ButtonTool))> Item20
        <Tool(StaticYearMenu.Item21, "1921", ToolIds.StaticYear, GetType(ButtonTool))> Item21
        <Tool(StaticYearMenu.Item22, "1922", ToolIds.StaticYear, GetType(ButtonTool))> Item22
        <Tool(StaticYearMenu.Item23, "1923", ToolIds.StaticYear, GetType(ButtonTool))> Item23
        <Tool(StaticYearMenu.Item24, "1924", ToolIds.StaticYear, GetType(ButtonTool))> Item24
        <Tool(StaticYearMenu.Item25, "1925", ToolIds.StaticYear, GetType(ButtonTool))> Item25
        <Tool(StaticYearMenu.Item26, "1926", ToolIds.StaticYear, GetType(ButtonTool))> Item26
        <Tool(StaticYearMenu.Item27, "1927", ToolIds.StaticYear, GetType(ButtonTool))> Item27
        <Tool(StaticYearMenu.Item28, "1928", ToolIds.StaticYear, GetType(ButtonTool))> Item28
        <Tool(StaticYearMenu.Item29, "1929", ToolIds.StaticYear, GetType(ButtonTool))> Item29
        <Tool(StaticYearMenu.Item30, "1930", ToolIds.StaticYear, GetType(ButtonTool))> Item30
        <Tool(StaticYearMenu.Item31, "1931", ToolIds.StaticYear, GetType(ButtonTool))> Item31
        <Tool(StaticYearMenu.Item32, "1932", ToolIds.StaticYear, GetType(ButtonTool))> Item32
        <Tool(StaticYearMenu.Item33, "1933", ToolIds.StaticYear, GetType(ButtonTool))> Item33
        <Tool(StaticYearMenu.Item34, "1934", ToolIds.StaticYear, GetType(ButtonTool))> Item34
        <Tool(StaticYearMenu.Item35, "1935", ToolIds.StaticYear, GetType(ButtonTool))> Item35
        <Tool(StaticYearMenu.Item36, "1936", ToolIds.StaticYear, GetType(ButtonTool))> Item36
        <Tool(StaticYearMenu.Item37, "1937", ToolIds.StaticYear, GetType(ButtonTool))> Item37
        <Tool(StaticYearMenu.Item38, "1938", ToolIds.StaticYear, GetType(ButtonTool))> Item38
        <Tool(StaticYearMenu.Item39, "1939", ToolIds.StaticYear, GetType(ButtonTool))> Item39
        <Tool(StaticYearMenu.Item40, "1940", ToolIds.StaticYear, GetType(ButtonTool))> Item40
        <Tool(StaticYearMenu.Item41, "1941", ToolIds.StaticYear, GetType(ButtonTool))> Item41
        <Tool(StaticYearMenu.Item42, "1942", ToolIds.StaticYear, GetType(ButtonTool))> Item42
        <Tool(StaticYearMenu.Item43, "1943", ToolIds.StaticYear, GetType(ButtonTool))> Item43
        <Tool(StaticYearMenu.Item44, "1944", ToolIds.StaticYear, GetType(ButtonTool))> Item44
        <Tool(StaticYearMenu.Item45, "1945", ToolIds.StaticYear, GetType(ButtonTool))> Item45
        <Tool(StaticYearMenu.Item46, "1946", ToolIds.StaticYear, GetType(ButtonTool))> Item46
        <Tool(StaticYearMenu.Item47, "1947", ToolIds.StaticYear, GetType(ButtonTool))> Item47
        <Tool(StaticYearMenu.Item48, "1948", ToolIds.StaticYear, GetType(ButtonTool))> Item48
        <Tool(StaticYearMenu.Item49, "1949", ToolIds.StaticYear, GetType(ButtonTool))> Item49
        ''' <summary>
        ''' Going from a year back to a member means subtracting 1900: "1950" gives 1950 - 1900 =
        ''' 50, which is Item50. Only years 1900 to 2154 land on year entries. Year 1899 gives -1,
        ''' which names no member. Year 2155 gives 255, which is the value of Any, so a year needs a
        ''' range check before this subtraction or 2155 would select Any.
        ''' </summary>
        <Tool(StaticYearMenu.Item50, "1950", ToolIds.StaticYear, GetType(ButtonTool))> Item50
        <Tool(StaticYearMenu.Item51, "1951", ToolIds.StaticYear, GetType(ButtonTool))> Item51
        <Tool(StaticYearMenu.Item52, "1952", ToolIds.StaticYear, GetType(ButtonTool))> Item52
        <Tool(StaticYearMenu.Item53, "1953", ToolIds.StaticYear, GetType(ButtonTool))> Item53
        <Tool(StaticYearMenu.Item54, "1954", ToolIds.StaticYear, GetType(ButtonTool))> Item54
        <Tool(StaticYearMenu.Item55, "1955", ToolIds.StaticYear, GetType(ButtonTool))> Item55
        <Tool(StaticYearMenu.Item56, "1956", ToolIds.StaticYear, GetType(ButtonTool))> Item56
        <Tool(StaticYearMenu.Item57, "1957", ToolIds.StaticYear, GetType(ButtonTool))> Item57
        <Tool(StaticYearMenu.Item58, "1958", ToolIds.StaticYear, GetType(ButtonTool))> Item58
        <Tool(StaticYearMenu.Item59, "1959", ToolIds.StaticYear, GetType(ButtonTool))> Item59
        <Tool(StaticYearMenu.Item60, "1960", ToolIds.StaticYear, GetType(ButtonTool))> Item60
        <Tool(StaticYearMenu.Item61, "1961", ToolIds.StaticYear, GetType(ButtonTool))> Item61
        <Tool(StaticYearMenu.Item62, "1962", ToolIds.StaticYear, GetType(ButtonTool))> Item62
        <Tool(StaticYearMenu.Item63, "1963", ToolIds.StaticYear, GetType(ButtonTool))> Item63
        <Tool(StaticYearMenu.Item64, "1964", ToolIds.StaticYear, GetType(ButtonTool))> Item64
        <Tool(StaticYearMenu.Item65, "1965", ToolIds.StaticYear, GetType(ButtonTool))> Item65
        <Tool(StaticYearMenu.Item66, "1966", ToolIds.StaticYear, GetType(ButtonTool))> Item66
        <Tool(StaticYearMenu.Item67, "1967", ToolIds.StaticYear, GetType(ButtonTool))> Item67
        <Tool(StaticYearMenu.Item68, "1968", ToolIds.StaticYear, GetType(ButtonTool))> Item68
        ''' <summary>
        ''' Converting an Integer to this enum with CType does not check the result against the
        ''' listed members. 69 becomes Item69 ("1969") and 255 becomes Any. 256 or -1 give values
        ''' that have no member name and no Tool attribute, so no caption can be found for them.
        ''' </summary>
        <Tool(StaticYearMenu.Item69, "1969", ToolIds.StaticYear, GetType(ButtonTool))> Item69
        <Tool(StaticYearMenu.Item70, "1970", ToolIds.StaticYear, GetType(ButtonTool))> Item70
        <Tool(StaticYearMenu.Item71, "1971", ToolIds.StaticYear, GetType(ButtonTool))> Item71
        <Tool(StaticYearMenu.Item72, "1972", ToolIds.StaticYear, GetType(ButtonTool))> Item72
        <Tool(StaticYearMenu.Item73, "1973", ToolIds.StaticYear, GetType(ButtonTool))> Item73
        <Tool(StaticYearMenu.Item74, "1974", ToolIds.StaticYear, GetType(ButtonTool))> Item74
        <Tool(StaticYearMenu.Item75, "1975", ToolIds.StaticYear, GetType(ButtonTool))> Item75
        <Tool(StaticYearMenu.Item76, "1976", ToolIds.StaticYear, GetType(ButtonTool))> Item76
        <Tool(StaticYearMenu.Item77, "1977", ToolIds.StaticYear, GetType(ButtonTool))> Item77
        <Tool(StaticYearMenu.Item78, "1978", ToolIds.StaticYear, GetType(ButtonTool))> Item78
        <Tool(StaticYearMenu.Item79, "1979", ToolIds.StaticYear, GetType(ButtonTool))> Item79
        <Tool(StaticYearMenu.Item80, "1980", ToolIds.StaticYear, GetType(ButtonTool))> Item80
        <Tool(StaticYearMenu.Item81, "1981", ToolIds.StaticYear, GetType(ButtonTool))> Item81
        <Tool(StaticYearMenu.Item82, "1982", ToolIds.StaticYear, GetType(ButtonTool))> Item82
        <Tool(StaticYearMenu.Item83, "1983", ToolIds.StaticYear, GetType(ButtonTool))> Item83
        <Tool(StaticYearMenu.Item84, "1984", ToolIds.StaticYear, GetType(ButtonTool))> Item84
        <Tool(StaticYearMenu.Item85, "1985", ToolIds.StaticYear, GetType(ButtonTool))> Item85
        <Tool(StaticYearMenu.Item86, "1986", ToolIds.StaticYear, GetType(ButtonTool))> Item86
        <Tool(StaticYearMenu.Item87, "1987", ToolIds.StaticYear, GetType(ButtonTool))> Item87
        <Tool(StaticYearMenu.Item88, "1988", ToolIds.StaticYear, GetType(ButtonTool))> Item88
        <Tool(StaticYearMenu.Item89, "1989", ToolIds.StaticYear, GetType(ButtonTool))> Item89
        <Tool(StaticYearMenu.Item90, "1990", ToolIds.StaticYear, GetType(ButtonTool))> Item90
        <Tool(StaticYearMenu.Item91, "1991", ToolIds.StaticYear, GetType(ButtonTool))> Item91
        <Tool(StaticYearMenu.Item92, "1992", ToolIds.StaticYear, GetType(ButtonTool))> Item92
        <Tool(StaticYearMenu.Item93, "1993", ToolIds.StaticYear, GetType(ButtonTool))> Item93
        <Tool(StaticYearMenu.Item94, "1994", ToolIds.StaticYear, GetType(ButtonTool))> Item94
        <Tool(StaticYearMenu.Item95, "1995", ToolIds.StaticYear, GetType(ButtonTool))> Item95
        <Tool(StaticYearMenu.Item96, "1996", ToolIds.StaticYear, GetType(ButtonTool))> Item96
        <Tool(StaticYearMenu.Item97, "1997", ToolIds.StaticYear, GetType(ButtonTool))> Item97
        <Tool(StaticYearMenu.Item98, "1998", ToolIds.StaticYear, GetType(ButtonTool))> Item98
        ''' <summary>
        ''' Item99, caption "1999", is the last entry whose caption starts with "19". At the next
        ''' member the value gains a third digit while the caption moves to "20". A caption
        ''' therefore cannot be built by putting "19" in front of the value: "19" &amp; 99 gives
        ''' "1999" here, but "19" &amp; 100 would give "19100" for Item100. Adding 1900 as a number
        ''' gives the right year on both sides.
        ''' </summary>
        <Tool(StaticYearMenu.Item99, "1999", ToolIds.StaticYear, GetType(ButtonTool))> Item99
        ''' <summary>
        ''' Item100 has the value 100 and the caption "2000", the midpoint check for the rule that
        ''' the caption is 1900 plus the value.
        ''' </summary>
        <Tool(StaticYearMenu.Item100, "2000", ToolIds.StaticYear, GetType(ButtonTool))> Item100
        ''' <summary>
        ''' From Item100 to Item199 each caption is "20" followed by the value's last two digits:
        ''' Item101 gives "2001" and Item150 gives "2050". The change of century shows up only in
        ''' the caption text. Every other attribute argument in this block matches the earlier
        ''' entries apart from the member name.
        ''' </summary>
        <Tool(StaticYearMenu.Item101, "2001", ToolIds.StaticYear, GetType(ButtonTool))> Item101
        <Tool(StaticYearMenu.Item102, "2002", ToolIds.StaticYear, GetType(ButtonTool))> Item102
        <Tool(StaticYearMenu.Item103, "2003", ToolIds.StaticYear, GetType(ButtonTool))> Item103
        <Tool(StaticYearMenu.Item104, "2004", ToolIds.StaticYear, GetType(ButtonTool))> Item104
        <Tool(StaticYearMenu.Item105, "2005", ToolIds.StaticYear, GetType(ButtonTool))> Item105
        <Tool(StaticYearMenu.Item106, "2006", ToolIds.StaticYear, GetType(ButtonTool))> Item106
        <Tool(StaticYearMenu.Item107, "2007", ToolIds.StaticYear, GetType(ButtonTool))> Item107
        <Tool(StaticYearMenu.Item108, "2008", ToolIds.StaticYear, GetType(ButtonTool))> Item108
        <Tool(StaticYearMenu.Item109, "2009", ToolIds.StaticYear, GetType(ButtonTool))> Item109
        <Tool(StaticYearMenu.Item110, "2010", ToolIds.StaticYear, GetType(ButtonTool))> Item110
        <Tool(StaticYearMenu.Item111, "2011", ToolIds.StaticYear, GetType(ButtonTool))> Item111
        <Tool(StaticYearMenu.Item112, "2012", ToolIds.StaticYear, GetType(ButtonTool))> Item112
        <Tool(StaticYearMenu.Item113, "2013", ToolIds.StaticYear, GetType(ButtonTool))> Item113
        <Tool(StaticYearMenu.Item114, "2014", ToolIds.StaticYear, GetType(ButtonTool))> Item114
        <Tool(StaticYearMenu.Item115, "2015", ToolIds.StaticYear, GetType(ButtonTool))> Item115
        <Tool(StaticYearMenu.Item116, "2016", ToolIds.StaticYear, GetType(ButtonTool))> Item116
        <Tool(StaticYearMenu.Item117, "2017", ToolIds.StaticYear, GetType(ButtonTool))> Item117
        <Tool(StaticYearMenu.Item118, "2018", ToolIds.StaticYear, GetType(ButtonTool))> Item118
        <Tool(StaticYearMenu.Item119, "2019", ToolIds.StaticYear, GetType(ButtonTool))> Item119
        <Tool(StaticYearMenu.Item120, "2020", ToolIds.StaticYear, GetType(ButtonTool))> Item120
        <Tool(StaticYearMenu.Item121, "2021", ToolIds.StaticYear, GetType(ButtonTool))> Item121
        <Tool(StaticYearMenu.Item122, "2022", ToolIds.StaticYear, GetType(ButtonTool))> Item122
        <Tool(StaticYearMenu.Item123, "2023", ToolIds.StaticYear, GetType(ButtonTool))> Item123
        ''' <summary>
        ''' Calling ToString on a member returns its name, so Item124 shows as "Item124", not
        ''' "2024". The year text exists only in the attribute's caption argument, so showing a year
        ''' for a member requires reading that caption or adding 1900 to the value.
        ''' </summary>
        <Tool(StaticYearMenu.Item124, "2024", ToolIds.StaticYear, GetType(ButtonTool))> Item124
        <Tool(StaticYearMenu.Item125, "2025", ToolIds.StaticYear, GetType(ButtonTool))> Item125
        <Tool(StaticYearMenu.Item126, "2026", ToolIds.StaticYear, GetType(ButtonTool))> Item126
        <Tool(StaticYearMenu.Item127, "2027", ToolIds.StaticYear, GetType(ButtonTool))> Item127
        <Tool(StaticYearMenu.Item128, "2028", ToolIds.StaticYear, GetType(ButtonTool))> Item128
        <Tool(StaticYearMenu.Item129, "2029", ToolIds.StaticYear, GetType(ButtonTool))> Item129
        <Tool(StaticYearMenu.Item130, "2030", ToolIds.StaticYear, GetType(ButtonTool))> Item130
        <Tool(StaticYearMenu.Item131, "2031", ToolIds.StaticYear, GetType(ButtonTool))> Item131
        <Tool(StaticYearMenu.Item132, "2032", ToolIds.StaticYear, GetType(ButtonTool))> Item132
        <Tool(StaticYearMenu.Item133, "2033", ToolIds.StaticYear, GetType(ButtonTool))> Item133
        <Tool(StaticYearMenu.Item134, "2034", ToolIds.StaticYear, GetType(ButtonTool))> Item134
        <Tool(StaticYearMenu.Item135, "2035", ToolIds.StaticYear, GetType(ButtonTool))> Item135
        <Tool(StaticYearMenu.Item136, "2036", ToolIds.StaticYear, GetType(ButtonTool))> Item136
        <Tool(StaticYearMenu.Item137, "2037", ToolIds.StaticYear, GetType(ButtonTool))> Item137
        ''' <summary>
        ''' Enum.Parse accepts a string of digits and returns that number as an enum value, even
        ''' when no member has it. Parsing the caption "2038" therefore yields the value 2038, not
        ''' Item138, whose value is 138, and Enum.IsDefined reports False for 2038. To turn a
        ''' caption back into a member, subtract 1900 first or match against the captions.
        ''' </summary>
        <Tool(StaticYearMenu.Item138, "2038", ToolIds.StaticYear, GetType(ButtonTool))> Item138
        <Tool(StaticYearMenu.Item139, "2039", ToolIds.StaticYear, GetType(ButtonTool))> Item139
        <Tool(StaticYearMenu.Item140, "2040", ToolIds.StaticYear, GetType(ButtonTool))> Item140
        <Tool(StaticYearMenu.Item141, "2041", ToolIds.StaticYear, GetType(ButtonTool))> Item141
        <Tool(StaticYearMenu.Item142, "2042", ToolIds.StaticYear, GetType(ButtonTool))> Item142
        <Tool(StaticYearMenu.Item143, "2043", ToolIds.StaticYear, GetType(ButtonTool))> Item143
        <Tool(StaticYearMenu.Item144, "2044", ToolIds.StaticYear, GetType(ButtonTool))> Item144
        <Tool(StaticYearMenu.Item145, "2045", ToolIds.StaticYear, GetType(ButtonTool))> Item145
        <Tool(StaticYearMenu.Item146, "2046", ToolIds.StaticYear, GetType(ButtonTool))> Item146
        <Tool(StaticYearMenu.Item147, "2047", ToolIds.StaticYear, GetType(ButtonTool))> Item147
        <Tool(StaticYearMenu.Item148, "2048", ToolIds.StaticYear, GetType(ButtonTool))> Item148
        <Tool(StaticYearMenu.Item149, "2049", ToolIds.StaticYear, GetType(ButtonTool))> Item149
        <Tool(StaticYearMenu.Item150, "2050", ToolIds.StaticYear, GetType(ButtonTool))> Item150
        ''' <summary>
        ''' CInt(StaticYearMenu.Item151) + 1900 gives 2051, the same number its caption spells out.
        ''' That arithmetic holds for every member before Any.
        ''' </summary>
        <Tool(StaticYearMenu.Item151, "2051", ToolIds.StaticYear, GetType(ButtonTool))> Item151
        <Tool(StaticYearMenu.Item152, "2052", ToolIds.StaticYear, GetType(ButtonTool))> Item152
        <Tool(StaticYearMenu.Item153, "2053", ToolIds.StaticYear, GetType(ButtonTool))> Item153
        <Tool(StaticYearMenu.Item154, "2054", ToolIds.StaticYear, GetType(ButtonTool))> Item154
        <Tool(StaticYearMenu.Item155, "2055", ToolIds.StaticYear, GetType(ButtonTool))> Item155
        <Tool(StaticYearMenu.Item156, "2056", ToolIds.StaticYear, GetType(ButtonTool))> Item156
        <Tool(StaticYearMenu.Item157, "2057", ToolIds.StaticYear, GetType(ButtonTool))> Item157
        <Tool(StaticYearMenu.Item158, "2058", ToolIds.StaticYear, GetType(ButtonTool))> Item158
        <Tool(StaticYearMenu.Item159, "2059", ToolIds.StaticYear, GetType(ButtonTool))> Item159
        ''' <summary>
        ''' The compiler rejects two members with the same name, but nothing rejects two attributes
        ''' with the same caption. If Item160's "2060" were pasted onto Item161, the build would
        ''' still succeed. Two entries would then share "2060" and none would carry "2061", so
        ''' captions need checking by eye or by a test after any edit.
        ''' </summary>
        <Tool(StaticYearMenu.Item160, "2060", ToolIds.StaticYear, GetType(ButtonTool))> Item160
        <Tool(StaticYearMenu.Item161, "2061", ToolIds.StaticYear, GetType(ButtonTool))> Item161
        <Tool(StaticYearMenu.Item162, "2062", ToolIds.StaticYear, GetType(ButtonTool))> Item162
        <Tool(StaticYearMenu.Item163, "2063", ToolIds.StaticYear, GetType(ButtonTool))> Item163
        <Tool(StaticYearMenu.Item164, "2064", ToolIds.StaticYear, GetType(ButtonTool))> Item164
        <Tool(StaticYearMenu.Item165, "2065", ToolIds.StaticYear, GetType(ButtonTool))> Item165
        <Tool(StaticYearMenu.Item166, "2066", ToolIds.StaticYear, GetType(ButtonTool))> Item166
        <Tool(StaticYearMenu.Item167, "2067", ToolIds.StaticYear, GetType(ButtonTool))> Item167
        <Tool(StaticYearMenu.Item168, "2068", ToolIds.StaticYear, GetType(ButtonTool))> Item168
        <Tool(StaticYearMenu.Item169, "2069", ToolIds.StaticYear, GetType(ButtonTool))> Item169
        <Tool(StaticYearMenu.Item170, "2070", ToolIds.StaticYear, GetType(ButtonTool))> Item170
        <Tool(StaticYearMenu.Item171, "2071", ToolIds.StaticYear, GetType(ButtonTool))> Item171
        <Tool(StaticYearMenu.Item172, "2072", ToolIds.StaticYear, GetType(ButtonTool))> Item172
        <Tool(StaticYearMenu.Item173, "2073", ToolIds.StaticYear, GetType(ButtonTool))> Item173
        <Tool(StaticYearMenu.Item174, "2074", ToolIds.StaticYear, GetType(ButtonTool))> Item174
        <Tool(StaticYearMenu.Item175, "2075", ToolIds.StaticYear, GetType(ButtonTool))> Item175
        ''' <summary>
        ''' GetType(ButtonTool) passes a System.Type that describes the class, not a button
        ''' instance, so declaring the enum creates no controls. The type is resolved at compile
        ''' time. If ButtonTool cannot be found, the build fails at every one of the 256 attributes,
        ''' not only at one entry.
        ''' </summary>
        <Tool(StaticYearMenu.Item176, "2076", ToolIds.StaticYear, GetType(ButtonTool))> Item176
        <Tool(StaticYearMenu.Item177, "2077", ToolIds.StaticYear, GetType(ButtonTool))> Item177
        <Tool(StaticYearMenu.Item178, "2078", ToolIds.StaticYear, GetType(ButtonTool))> Item178
        <Tool(StaticYearMenu.Item179, "2079", ToolIds.StaticYear, GetType(ButtonTool))> Item179
        <Tool(StaticYearMenu.Item180, "2080", ToolIds.StaticYear, GetType(ButtonTool))> Item180
        <Tool(StaticYearMenu.Item181, "2081", ToolIds.StaticYear, GetType(ButtonTool))> Item181
        <Tool(StaticYearMenu.Item182, "2082", ToolIds.StaticYear, GetType(ButtonTool))> Item182
        <Tool(StaticYearMenu.Item183, "2083", ToolIds.StaticYear, GetType(ButtonTool))> Item183
        <Tool(StaticYearMenu.Item184, "2084", ToolIds.StaticYear, GetType(ButtonTool))> Item184
        <Tool(StaticYearMenu.Item185, "2085", ToolIds.StaticYear, GetType(ButtonTool))> Item185
        <Tool(StaticYearMenu.Item186, "2086", ToolIds.StaticYear, GetType(ButtonTool))> Item186
        <Tool(StaticYearMenu.Item187, "2087", ToolIds.StaticYear, GetType(ButtonTool))> Item187
        <Tool(StaticYearMenu.Item188, "2088", ToolIds.StaticYear, GetType(ButtonTool))> Item188
        <Tool(StaticYearMenu.Item189, "2089", ToolIds.StaticYear, GetType(ButtonTool))> Item189
        <Tool(StaticYearMenu.Item190, "2090", ToolIds.StaticYear, GetType(ButtonTool))> Item190
        <Tool(StaticYearMenu.Item191, "2091", ToolIds.StaticYear, GetType(ButtonTool))> Item191
        <Tool(StaticYearMenu.Item192, "2092", ToolIds.StaticYear, GetType(ButtonTool))> Item192
        <Tool(StaticYearMenu.Item193, "2093", ToolIds.StaticYear, GetType(ButtonTool))> Item193
        <Tool(StaticYearMenu.Item194, "2094", ToolIds.StaticYear, GetType(ButtonTool))> Item194
        <Tool(StaticYearMenu.Item195, "2095", ToolIds.StaticYear, GetType(ButtonTool))> Item195
        <Tool(StaticYearMenu.Item196, "2096", ToolIds.StaticYear, GetType(ButtonTool))> Item196
        <Tool(StaticYearMenu.Item197, "2097", ToolIds.StaticYear, GetType(ButtonTool))> Item197
        <Tool(StaticYearMenu.Item198, "2098", ToolIds.StaticYear, GetType(ButtonTool))> Item198
        ''' <summary>
        ''' Item199 closes the 2000s with "2099". Every year caption, from "1900" to "2154", has
        ''' exactly four digits, so sorting the year captions as text gives the same order as
        ''' sorting their values. In an ordinal comparison "Any" sorts after all of them, because a
        ''' letter's character code is above the codes of the digits.
        ''' </summary>
        <Tool(StaticYearMenu.Item199, "2099", ToolIds.StaticYear, GetType(ButtonTool))> Item199
        ''' <summary>
        ''' Item200 has the value 200 and the caption "2100". Entries from here on follow the same
        ''' rule of 1900 plus the value.
        ''' </summary>
        <Tool(StaticYearMenu.Item200, "2100", ToolIds.StaticYear, GetType(ButtonTool))> Item200
        ''' <summary>
        ''' Item201 gives "2101", the second entry of the last block, where each caption is "21"
        ''' followed by the value's last two digits. This block holds only 55 year entries, values
        ''' 200 to 254, so it stops at "2154" rather than running to "2199".
        ''' </summary>
        <Tool(StaticYearMenu.Item201, "2101", ToolIds.StaticYear, GetType(ButtonTool))> Item201
        <Tool(StaticYearMenu.Item202, "2102", ToolIds.StaticYear, GetType(ButtonTool))> Item202
        <Tool(StaticYearMenu.Item203, "2103", ToolIds.StaticYear, GetType(ButtonTool))> Item203
        <Tool(StaticYearMenu.Item204, "2104", ToolIds.StaticYear, GetType(ButtonTool))> Item204
        <Tool(StaticYearMenu.Item205, "2105", ToolIds.StaticYear, GetType(ButtonTool))> Item205
        <Tool(StaticYearMenu.Item206, "2106", ToolIds.StaticYear, GetType(ButtonTool))> Item206
        <Tool(StaticYearMenu.Item207, "2107", ToolIds.StaticYear, GetType(ButtonTool))> Item207
        <Tool(StaticYearMenu.Item208, "2108", ToolIds.StaticYear, GetType(ButtonTool))> Item208
        <Tool(StaticYearMenu.Item209, "2109", ToolIds.StaticYear, GetType(ButtonTool))> Item209
        <Tool(StaticYearMenu.Item210, "2110", ToolIds.StaticYear, GetType(ButtonTool))> Item210
        <Tool(StaticYearMenu.Item211, "2111", ToolIds.StaticYear, GetType(ButtonTool))> Item211
        <Tool(StaticYearMenu.Item212, "2112", ToolIds.StaticYear, GetType(ButtonTool))> Item212
        <Tool(StaticYearMenu.Item213, "2113", ToolIds.StaticYear, GetType(ButtonTool))> Item213
        <Tool(StaticYearMenu.Item214, "2114", ToolIds.StaticYear, GetType(ButtonTool))> Item214
        <Tool(StaticYearMenu.Item215, "2115", ToolIds.StaticYear, GetType(ButtonTool))> Item215
        <Tool(StaticYearMenu.Item216, "2116", ToolIds.StaticYear, GetType(ButtonTool))> Item216
        <Tool(StaticYearMenu.Item217, "2117", ToolIds.StaticYear, GetType(ButtonTool))> Item217
        <Tool(StaticYearMenu.Item218, "2118", ToolIds.StaticYear, GetType(ButtonTool))> Item218
        <Tool(StaticYearMenu.Item219, "2119", ToolIds.StaticYear, GetType(ButtonTool))> Item219
        <Tool(StaticYearMenu.Item220, "2120", ToolIds.StaticYear, GetType(ButtonTool))> Item220
        <Tool(StaticYearMenu.Item221, "2121", ToolIds.StaticYear, GetType(ButtonTool))> Item221
        <Tool(StaticYearMenu.Item222, "2122", ToolIds.StaticYear, GetType(ButtonTool))> Item222
        <Tool(StaticYearMenu.Item223, "2123", ToolIds.StaticYear, GetType(ButtonTool))> Item223
        <Tool(StaticYearMenu.Item224, "2124", ToolIds.StaticYear, GetType(ButtonTool))> Item224
        <Tool(StaticYearMenu.Item225, "2125", ToolIds.StaticYear, GetType(ButtonTool))> Item225
        <Tool(StaticYearMenu.Item226, "2126", ToolIds.StaticYear, GetType(ButtonTool))> Item226
        <Tool(StaticYearMenu.Item227, "2127", ToolIds.StaticYear, GetType(ButtonTool))> Item227
        <Tool(StaticYearMenu.Item228, "2128", ToolIds.StaticYear, GetType(ButtonTool))> Item228
        <Tool(StaticYearMenu.Item229, "2129", ToolIds.StaticYear, GetType(ButtonTool))> Item229
        ''' <summary>
        ''' Item230, caption "2130", passes ToolIds.StaticYear like every other entry, and Any
        ''' passes it too. That identifier therefore cannot tell one year from another, or a year
        ''' from Any. The member, the caption or Any's extra argument has to make that distinction.
        ''' </summary>
        <Tool(StaticYearMenu.Item230, "2130", ToolIds.StaticYear, GetType(ButtonTool))> Item230
        <Tool(StaticYearMenu.Item231, "2131", ToolIds.StaticYear, GetType(ButtonTool))> Item231
        <Tool(StaticYearMenu.Item232, "2132", ToolIds.StaticYear, GetType(ButtonTool))> Item232
        <Tool(StaticYearMenu.Item233, "2133", ToolIds.StaticYear, GetType(ButtonTool))> Item233
        <Tool(StaticYearMenu.Item234, "2134", ToolIds.StaticYear, GetType(ButtonTool))> Item234
        <Tool(StaticYearMenu.Item235, "2135", ToolIds.StaticYear, GetType(ButtonTool))> Item235
        <Tool(StaticYearMenu.Item236, "2136", ToolIds.StaticYear, GetType(ButtonTool))> Item236
        <Tool(StaticYearMenu.Item237, "2137", ToolIds.StaticYear, GetType(ButtonTool))> Item237
        <Tool(StaticYearMenu.Item238, "2138", ToolIds.StaticYear, GetType(ButtonTool))> Item238
        <Tool(StaticYearMenu.Item239, "2139", ToolIds.StaticYear, GetType(ButtonTool))> Item239
        <Tool(StaticYearMenu.Item240, "2140", ToolIds.StaticYear, GetType(ButtonTool))> Item240
        <Tool(StaticYearMenu.Item241, "2141", ToolIds.StaticYear, GetType(ButtonTool))> Item241
        <Tool(StaticYearMenu.Item242, "2142", ToolIds.StaticYear, GetType(ButtonTool))> Item242
        <Tool(StaticYearMenu.Item243, "2143", ToolIds.StaticYear, GetType(ButtonTool))> Item243
        <Tool(StaticYearMenu.Item244, "2144", ToolIds.StaticYear, GetType(ButtonTool))> Item244
        <Tool(StaticYearMenu.Item245, "2145", ToolIds.StaticYear, GetType(ButtonTool))> Item245
        <Tool(StaticYearMenu.Item246, "2146", ToolIds.StaticYear, GetType(ButtonTool))> Item246
        <Tool(StaticYearMenu.Item247, "2147", ToolIds.StaticYear, GetType(ButtonTool))> Item247
        <Tool(StaticYearMenu.Item248, "2148", ToolIds.StaticYear, GetType(ButtonTool))> Item248
        <Tool(StaticYearMenu.Item249, "2149", ToolIds.StaticYear, GetType(ButtonTool))> Item249
        <Tool(StaticYearMenu.Item250, "2150", ToolIds.StaticYear, GetType(ButtonTool))> Item250
        <Tool(StaticYearMenu.Item251, "2151", ToolIds.StaticYear, GetType(ButtonTool))> Item251
        <Tool(StaticYearMenu.Item252, "2152", ToolIds.StaticYear, GetType(ButtonTool))> Item252
        ''' <summary>
        ''' Item253 gives "2153". The declaration has no As clause, so the underlying type is
        ''' Integer, and a value of 256 or more would still be legal for the enum itself. Fitting in
        ''' one byte is a property of the current member list, not a limit the compiler enforces.
        ''' Converting a larger value with CByte raises an OverflowException when overflow checks
        ''' are on, which is the default.
        ''' </summary>
        <Tool(StaticYearMenu.Item253, "2153", ToolIds.StaticYear, GetType(ButtonTool))> Item253
        ''' <summary>
        ''' Item254 is the last year entry, with the value 254 and the caption "2154". The years
        ''' 1900 to 2154 inclusive make 255 entries, values 0 to 254. Any year added after this line
        ''' goes between it and Any, which moves Any to a higher value unless Any is given an
        ''' explicit one.
        ''' </summary>
        <Tool(StaticYearMenu.Item254, "2154", ToolIds.StaticYear, GetType(ButtonTool))> Item254
        ''' <summary>
        ''' Any follows the last year and so takes 255, the highest value in the enum. Code that
        ''' turns a member into a year as 1900 plus the value must test for Any first, because 1900
        ''' + 255 gives 2155, a year that has no entry here. Its caption "Any" does not parse as a
        ''' number, so captions cannot be read back as years for this entry. It is the only member
        ''' that passes a fifth argument, True, to the Tool attribute; every year entry leaves that
        ''' argument out.
        ''' </summary>
        <Tool(StaticYearMenu.Any, "Any", ToolIds.StaticYear, GetType(ButtonTool), True)> Any


    End Enum
End Namespace
