Imports System.Windows
Imports ixdeMex.Framework.Core.BindableObject

Namespace MVVM
''' <summary>
''' Defines the ViewModel that can be used in a view-model based app using windows.
''' </summary>
Public Class WindowViewModel
	Inherits PageViewModel

	''' <summary>
	''' A window is itself a page view model, while the page it shows is held separately in Content.
	''' Size limits default to 0 and Double.MaxValue, so the default 800 by 600 size lies within
	''' them.
	''' </summary>
	Sub New()
		MyBase.New(Nothing)
	End Sub

	''' <summary>
	''' Gets or sets whether or not the window is visible at this time
	''' </summary>
	Public Property IsVisible As Boolean

	''' <summary>
	''' Gets or sets the width of the window, default is 800
	''' </summary>
	Public Property Width As Double = 800

	''' <summary>
	''' Gets or sets the height of the window, default is 600
	''' </summary>
	Public Property Height As Double = 600

	''' <summary>
	''' Gets or sets the minimum width of the window, default is 0
	''' </summary>
	Public Property MinWidth As Double = 0

	''' <summary>
	''' Gets or sets the maximum width of the window, default is <see cref="Double.MaxValue"/>
	''' </summary>
	Public Property MaxWidth As Double = Double.MaxValue

	''' <summary>
	''' Gets or sets the minimum height of the window, default is 0
	''' </summary>
	Public Property MinHeight As Double = 0

	''' <summary>
	''' Gets or sets the maximum height of the window, default is <see cref="Double.MaxValue"/>
	''' </summary>
	Public Property MaxHeight As Double = Double.MaxValue

	''' <summary>
	''' Gets or sets the content of the window.
	''' </summary>
	Public Property Content As PageViewModel

End Class
End Namespace
