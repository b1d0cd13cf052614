' Lets a series expose legend entries, each pairing an ArgbColor with a text label, as a read-only
' sequence.
Imports ixdeMex.Framework.Core.Media

Namespace Charting

    Public Interface ILegendBarColor

        ReadOnly Property LegendBar() As IEnumerable(Of ILegendBarColorItem)

    End Interface

    Public Interface ILegendBarColorItem
        ReadOnly Property Color() As ArgbColor
        ReadOnly Property Label() As String
    End Interface

End Namespace
