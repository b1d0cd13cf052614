Namespace Spatial

    ''' <summary>
    ''' represents a 3D viewport
    ''' </summary>
    Public Interface IViewport3D

        ''' <summary>
        ''' gets the viewport width in pixels
        ''' </summary>
        ReadOnly Property Width As Double

        ''' <summary>
        ''' gets the viewport height in pixels
        ''' </summary>
        ReadOnly Property Height As Double

    End Interface

End Namespace
