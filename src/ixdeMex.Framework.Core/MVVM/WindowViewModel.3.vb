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
		Get
			Return _IsVisible
		End Get
		Set(value As Boolean)
			Me.SetValue(_IsVisible, value, Nothing, "IsVisible", False)
		End Set
	End Property

	''' <summary>
	''' Gets or sets the width of the window, default is 800
	''' </summary>
	Public Property Width As Double
		Get
			Return _Width
		End Get
		Set(value As Double)
			Me.SetValue(_Width, value, Nothing, "Width", False)
		End Set
	End Property

	''' <summary>
	''' Gets or sets the height of the window, default is 600
	''' </summary>
	Public Property Height As Double
		Get
			Return _Height
		End Get
		Set(value As Double)
			Me.SetValue(_Height, value, Nothing, "Height", False)
		End Set
	End Property

	''' <summary>
	''' Gets or sets the minimum width of the window, default is 0
	''' </summary>
	Public Property MinWidth As Double
		Get
			Return _MinWidth
		End Get
		Set(value As Double)
			Me.SetValue(_MinWidth, value, Nothing, "MinWidth", False)
		End Set
	End Property

	''' <summary>
	''' Gets or sets the maximum width of the window, default is <see cref="Double.MaxValue"/>
	''' </summary>
	Public Property MaxWidth As Double
		Get
			Return _MaxWidth
		End Get
		Set(value As Double)
			Me.SetValue(_MaxWidth, value, Nothing, "MaxWidth", False)
		End Set
	End Property

	''' <summary>
	''' Gets or sets the minimum height of the window, default is 0
	''' </summary>
	Public Property MinHeight As Double
		Get
			Return _MinHeight
		End Get
		Set(value As Double)
			Me.SetValue(_MinHeight, value, Nothing, "MinHeight", False)
		End Set
	End Property

	''' <summary>
	''' Gets or sets the maximum height of the window, default is <see cref="Double.MaxValue"/>
	''' </summary>
	Public Property MaxHeight As Double
		Get
			Return _MaxHeight
		End Get
		Set(value As Double)
			Me.SetValue(_MaxHeight, value, Nothing, "MaxHeight", False)
		End Set
	End Property

	''' <summary>
	''' Gets or sets the content of the window.
	''' </summary>
	Public Property Content As PageViewModel

	Private _IsVisible As Boolean
	Private _Width As Double = 800
	Private _Height As Double = 600
	Private _MinWidth As Double = 0
	Private _MaxWidth As Double = Double.MaxValue
	Private _MinHeight As Double = 0
	Private _MaxHeight As Double = Double.MaxValue
End Class
End Namespace
