' Holds a byte buffer with a width and height behind IImageData. The constructor stores the array
' reference as passed and never checks its length against width and height.
Namespace Media
Public Class ImageData
  Implements IImageData

  Public Sub New(data As Byte(), width As Integer, height As Integer)
    _Data = data
    _Width = width
    _Height = height
  End Sub

  Private _Data As Byte()

  Public ReadOnly Property Data As Byte() Implements IImageData.Data
    Get
      Return _Data
    End Get
  End Property

  Private _Width As Integer

  Public ReadOnly Property Width As Integer Implements IImageData.Width
    Get
      Return _Width
    End Get
  End Property

  Private _Height As Integer

  Public ReadOnly Property Height As Integer Implements IImageData.Height
    Get
      Return _Height
    End Get
  End Property
End Class
End Namespace
