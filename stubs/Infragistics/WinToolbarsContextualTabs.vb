' Stand-in for the commercial Infragistics WinForms library (UltraWinToolbars): key lookups on a
' contextual tab group's tabs, as the library's tab collections offer them.
Imports System.Runtime.CompilerServices

Namespace Infragistics.Win.UltraWinToolbars
    Public Module ContextualTabGroupTabsExtensions
        <Extension()>
        Public Function Exists(tabs As IEnumerable(Of RibbonTab), key As String) As Boolean
            Return tabs.Any(Function(t) String.Equals(t.Key, key, StringComparison.OrdinalIgnoreCase))
        End Function

        <Extension()>
        Public Function Item(tabs As IEnumerable(Of RibbonTab), key As String) As RibbonTab
            Dim tab As RibbonTab = tabs.FirstOrDefault(Function(t) String.Equals(t.Key, key, StringComparison.OrdinalIgnoreCase))
            If tab Is Nothing Then Throw New KeyNotFoundException(key)
            Return tab
        End Function
    End Module
End Namespace
