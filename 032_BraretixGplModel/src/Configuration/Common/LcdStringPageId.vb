' Fixed LCD string page numbers; the members carry explicit values rather than forming a sequence.
Namespace Configuration.Common
    Public Enum LcdStringPageId
        Languages = 7

        FavoriteGroups = 46

        AboutAndMain = 64

        Passwords = 66
    End Enum
End Namespace
