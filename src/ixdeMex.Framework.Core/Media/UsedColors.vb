Namespace Media
''' <summary>
'''    Collects the colors which have been used and supplies an unused one.
''' </summary>
Public Class UsedColors

#Region "Fields"

   ''' <summary>
   ''' Use count per available color. Keys are fixed at construction. Add and Remove ignore colors
   ''' outside this set.
   ''' </summary>
   Private ReadOnly _ColorCount As Dictionary(Of String, Integer)

#End Region

#Region "Constructors"

   ''' <summary>
   '''    Constructor
   ''' </summary>
   ''' <param name="availableColors">
   '''    available colors. Usually, this is the collection contained in the
   '''    <see cref="ColorFactory.Colors">
   '''       ColorFactory.Colors
   '''    </see>
   '''    for a specific color type (FillColor, LineColor, SymbolColor...). You can provide your own set of colors if 
   ''' you like. The used color will then be the first color of the available colors that is used the least amount of times 
   ''' .
   ''' </param>
   Public Sub New(availableColors As IEnumerable(Of String))
      If availableColors Is Nothing Then Throw New ArgumentNullException(NameOf(availableColors))
      ' ToDictionary throws on duplicate colors, so each available color must appear once. The
      ' default comparer is case-sensitive, so differently cased hex strings are distinct colors.
      _ColorCount = availableColors.ToDictionary(Function(x) x, Function(x) 0)
      If _ColorCount.Count = 0 Then Throw New ArgumentException("cannot be empty", NameOf(availableColors))
   End Sub

#End Region

#Region "methods"

   ''' <summary>
   '''    Adds a list of used colors
   ''' </summary>
   ''' <param name="colors">used colors [hex]</param>
   Public Sub Add(colors As IEnumerable(Of String))
      colors.ForEach(Sub(x) Add(x))
   End Sub

   ''' <summary>
   '''    Adds a used color
   ''' </summary>
   ''' <param name="color">used color [hex]</param>
   Public Sub Add(color As String)
      ' ContainsKey throws on Nothing, so a Nothing color is not silently ignored.
      If _ColorCount.ContainsKey(color) Then _ColorCount(color) += 1
   End Sub

   ''' <summary>
   '''    Removes a list of unused colors
   ''' </summary>
   ''' <param name="colors">unused colors [hex]</param>
   Public Sub Remove(colors As IEnumerable(Of String))
      colors.ForEach(Sub(x) Remove(x))
   End Sub

   ''' <summary>
   '''    Removes an unused color
   ''' </summary>
   ''' <param name="color">unused color [hex]</param>
   Public Sub Remove(color As String)
      ' Counts never drop below zero, so extra removals have no effect.
      If _ColorCount.ContainsKey(color) Then _ColorCount(color) = Math.Max(0, _ColorCount(color) - 1)
   End Sub

   ''' <summary>
   '''    Clears all colors. Useful if you start with a new collection of
   '''    objects. GetColor still works as the available colors have still been
   '''    supplied in the constructor.
   ''' </summary>
   Public Sub Clear()
      ' Iterates a copy of the entries so values can be reset while looping.
      For Each color In _ColorCount.ToList()
         _ColorCount(color.Key) = 0
      Next
   End Sub

   ''' <summary>
   '''    GetColor returns an unused color. The next unused color after usage is
   '''    considered to be used.
   ''' </summary>
   ''' <returns>used color</returns>
   Public Function GetColor() As String
      ' Picks the lowest count. For example, counts 2, 1, 3 return the second color, whose count
      ' becomes 2. Ties follow the dictionary's enumeration order.
      Dim color = (From x In _ColorCount Order By x.Value Select x.Key).First
      _ColorCount(color) += 1
      Return color
   End Function

#End Region

End Class
End Namespace
