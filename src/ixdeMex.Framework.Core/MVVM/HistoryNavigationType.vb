' Kinds of history navigation, as pushed through IHistoryNavigation's WhenNavigated stream.
Namespace MVVM

    Public Enum HistoryNavigationType

        Back
        Forward
        Root
        HistoryItem
        NewItem

    End Enum

End Namespace
