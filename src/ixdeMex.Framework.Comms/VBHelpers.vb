Public Module VBHelpers
	''' <summary>
	''' CIInt and CType in VB(.Net) doesn't work correctly for negative integers. When used for negative numbers, these function will cast the double from like -2.3 to -2 like a the expected ceiling function.
	''' However, for negative numbers, it will incorrectly cast -2.8 to -3, like a flooring function. This funciton will take that into account and act appropriately like the posted CInt explanation.
	''' </summary>
	Public Function ConversionFix(Number As Double) As Double
		' Truncates toward zero for both signs: 2.8 gives 2 and -2.8 gives -2.
		If Number >= 0 Then Return Math.Floor(Number) Else Return -(Math.Floor(-Number))
	End Function

End Module
