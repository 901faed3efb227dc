Namespace Asn
''' <summary>
''' characterstring encoding numbers
''' </summary>
Public Enum AsnCharacterEncoding
    ''' <summary>
    ''' Each value is a fixed encoding number, so renumbering changes how stored strings are read.
    ''' </summary>
    UTF8 = 0
    IBMMicrosoftDBCS = 1
    JISC6226 = 2
    ISO10646UCS4 = 3
    ISO10646UCS2 = 4
    ISO88591 = 5
End Enum
End Namespace
