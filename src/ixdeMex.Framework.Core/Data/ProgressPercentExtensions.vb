' Lets an IProgress(Of ProgressPercent) be reported with a plain number and text instead of
' building a ProgressPercent first.
Namespace Data
Public Module ProgressPercentExtensions

    <Runtime.CompilerServices.Extension()> _
    Public Sub Report(target As System.IProgress(Of ProgressPercent), percent As Double, Optional details As String = Nothing)
        target.Report(New ProgressPercent(percent, details))
    End Sub

End Module
End Namespace
