' An abstract base for polar series that holds a radial axis, an angle axis and a radial data
' range that only subclasses may set. ApplyDefaultAxes fills whichever axis is still Nothing from
' a supplied list of axes and leaves explicitly assigned axes untouched.
Imports ixdeMex.Framework.Core.MVVM

Namespace Charting
    Public MustInherit Class PolarAxisSeries
        Inherits Series
        Implements IPolarAxisSeries

        Public Sub New()
        End Sub

#Region "Properties"
        ''' <summary>
        ''' The property accepts any IAxis, but the default assignment in ApplyDefaultAxes only
        ''' picks an IRadialAxis.
        ''' </summary>
        Private _RadialAxis As IAxis
        Public Property RadialAxis As IAxis Implements IPolarAxisSeries.RadialAxis
            Get
                Return _RadialAxis
            End Get
            Set(value As IAxis)
                Me.SetValue(_RadialAxis, value, Nothing, "RadialAxis", False)
            End Set
        End Property

        Private _AngularAxis As IAngleAxis
        Public Property AngularAxis As IAngleAxis Implements IPolarAxisSeries.AngularAxis
            Get
                Return _AngularAxis
            End Get
            Set(value As IAngleAxis)
                Me.SetValue(_AngularAxis, value, Nothing, "AngularAxis", False)
            End Set
        End Property

        Private _RadialRange As DataRange
        Public Property RadialRange As DataRange
            Get
                Return _RadialRange
            End Get
            Protected Set(value As DataRange)
                ' The setter is Protected so that only derived series, which know their data,
                ' publish the range.
                Me.SetValue(_RadialRange, value, Nothing, "RadialRange", False)
            End Set
        End Property
#End Region

#Region "Methods"
        Public Overrides Sub ApplyDefaultAxes(axes As IEnumerable(Of IAxis))
            If Me.RadialAxis Is Nothing Then
                ' The first matching axis in list order is taken. If none matches, FirstOrDefault
                ' yields Nothing and the axis stays unset.
                Me.RadialAxis = axes.OfType(Of IRadialAxis).FirstOrDefault()
            End If
            If Me.AngularAxis Is Nothing Then
                ' The angle axis is checked independently, so a series can receive one default
                ' axis while keeping an explicit other one.
                Me.AngularAxis = axes.OfType(Of IAngleAxis).FirstOrDefault()
            End If
        End Sub
#End Region

    End Class
End Namespace
