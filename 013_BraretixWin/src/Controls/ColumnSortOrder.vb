' Sort directions for a column, numbered from 1, so zero names no member.
Imports Braretix.Win.Controls

Namespace Controls

    Public Enum ColumnSortOrder
        Ascending = 1
        Descending = 2
    End Enum

End Namespace
