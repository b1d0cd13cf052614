' Bindable list of a chart's axes; the constructor only records the owning chart and rejects
' Nothing.
Imports ixdeMex.Framework.Core.Collections

Namespace Charting

    Public Class AxesCollection
        Inherits BindableCollection(Of IAxis)

        Private ReadOnly _Chart As Chart

        Public Sub New(chart As Chart)

            If chart Is Nothing Then Throw New ArgumentNullException(NameOf(chart))

            Me._Chart = chart
        End Sub

    End Class

End Namespace
