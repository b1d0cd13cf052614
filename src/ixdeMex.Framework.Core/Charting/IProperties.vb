' Supplies fixed property-name strings for chart series, grouped by series kind: general series,
' line series, series placed on X and Y axes, and data-point series. Each name sits in a private
' shared field and is exposed through a shared read-only property that returns it. Callers can
' then refer to a series property through a shared member instead of repeating a string literal.
' Each returned string is spelled exactly like the property that returns it, so the member name
' and its value stay the same.
Imports System

Namespace Charting
Public NotInheritable Class ISeriesProperties
    ''' <summary>
    ''' Only the initializer assigns this field, so the getter returns the same string on every
    ''' call.
    ''' </summary>
    Private Shared _Title As String = "Title"
    Public Shared ReadOnly Property Title As String
        Get
            Return _Title
        End Get
    End Property

    Private Shared _Color As String = "Color"
    Public Shared ReadOnly Property Color As String
        Get
            Return _Color
        End Get
    End Property

    Private Shared _IsVisible As String = "IsVisible"
    Public Shared ReadOnly Property IsVisible As String
        Get
            Return _IsVisible
        End Get
    End Property
End Class


Public NotInheritable Class ILineSeriesProperties
    Private Shared _Thickness As String = "Thickness"
    Public Shared ReadOnly Property Thickness As String
        Get
            Return _Thickness
        End Get
    End Property

    Private Shared _Marker As String = "Marker"
    Public Shared ReadOnly Property Marker As String
        Get
            Return _Marker
        End Get
    End Property

    Private Shared _MarkerSize As String = "MarkerSize"
    Public Shared ReadOnly Property MarkerSize As String
        Get
            Return _MarkerSize
        End Get
    End Property
End Class


Public NotInheritable Class IXYAxisSeriesProperties

    Private Shared _XAxis As String = "XAxis"
    Public Shared ReadOnly Property XAxis As String
        Get
            Return _XAxis
        End Get
    End Property

    Private Shared _YAxis As String = "YAxis"
    Public Shared ReadOnly Property YAxis As String
        Get
            Return _YAxis
        End Get
    End Property
End Class


Public NotInheritable Class IDataPointSeriesProperties

    ''' <summary>
    ''' The private constructor stops code outside the class from creating an instance. That suits a
    ''' class whose members are all shared.
    ''' </summary>
    Private Sub New()
    End Sub

    Private Shared _XRange As String = "XRange"
    Public Shared ReadOnly Property XRange As String
        Get
            Return _XRange
        End Get
    End Property

    Private Shared _YRange As String = "YRange"
    Public Shared ReadOnly Property YRange As String
        Get
            Return _YRange
        End Get
    End Property

    Private Shared _XFormatter As String = "XFormatter"
    Public Shared ReadOnly Property XFormatter As String
        Get
            Return _XFormatter
        End Get
    End Property

    Private Shared _YFormatter As String = "YFormatter"
    Public Shared ReadOnly Property YFormatter As String
        Get
            Return _YFormatter
        End Get
    End Property

    Private Shared _HasData As String = "HasData"
    Public Shared ReadOnly Property HasData As String
        Get
            Return _HasData
        End Get
    End Property
End Class

''' <summary>
''' This class declares no members, so it supplies no names.
''' </summary>
Public NotInheritable Class IChartProperties
End Class
End Namespace
