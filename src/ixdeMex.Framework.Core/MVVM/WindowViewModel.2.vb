' Holds a window's visibility and size limits as notifying properties. Width and height start at
' 800 by 600, the minimums at 0 and the maximums at Double.MaxValue. The setters store values as
' given, without checking them against each other.
Namespace MVVM
   Public Class WindowViewModel
      Inherits PageViewModel
      Implements IWindow

      Private _IsVisible As Boolean
      Private _Width As Double = 800
      Private _Height As Double = 600
      Private _MinWidth As Double = 0
      ''' <summary>
      ''' Double.MaxValue stands for no upper bound on the width, and likewise on the height below.
      ''' </summary>
      Private _MaxWidth As Double = Double.MaxValue
      Private _MinHeight As Double = 0
      Private _MaxHeight As Double = Double.MaxValue

      Sub New()
         ' Passes Nothing to the PageViewModel constructor; no other setup is done here.
         MyBase.New(Nothing)
      End Sub

      Public Property IsVisible As Boolean Implements IWindow.IsVisible
         Get
            Return _IsVisible
         End Get
         Set(value As Boolean)
            Me.SetValue(_IsVisible, value, Nothing, "IsVisible", False)
         End Set
      End Property

      ''' <summary>
      ''' Nothing clamps Width between MinWidth and MaxWidth, so a caller can store, say, Width 50
      ''' with MinWidth 100.
      ''' </summary>
      Public Property Width As Double
         Get
            Return _Width
         End Get
         Set(value As Double)
            Me.SetValue(_Width, value, Nothing, "Width", False)
         End Set
      End Property

      Public Property Height As Double
         Get
            Return _Height
         End Get
         Set(value As Double)
            Me.SetValue(_Height, value, Nothing, "Height", False)
         End Set
      End Property

      Public Property MinWidth As Double
         Get
            Return _MinWidth
         End Get
         Set(value As Double)
            Me.SetValue(_MinWidth, value, Nothing, "MinWidth", False)
         End Set
      End Property

      Public Property MaxWidth As Double
         Get
            Return _MaxWidth
         End Get
         Set(value As Double)
            Me.SetValue(_MaxWidth, value, Nothing, "MaxWidth", False)
         End Set
      End Property

      Public Property MinHeight As Double
         Get
            Return _MinHeight
         End Get
         Set(value As Double)
            Me.SetValue(_MinHeight, value, Nothing, "MinHeight", False)
         End Set
      End Property

      Public Property MaxHeight As Double
         Get
            Return _MaxHeight
         End Get
         Set(value As Double)
            Me.SetValue(_MaxHeight, value, Nothing, "MaxHeight", False)
         End Set
      End Property
   End Class
End Namespace
