Imports System.ComponentModel
Imports System.Globalization
Imports System.Reactive.Linq
Imports ixdeMex.Framework.Core.Collections
Imports ixdeMex.Framework.Core.MVVM

Namespace Charting

    ''' <summary>
    ''' Base of the chart axes (linear, date/time, angle, radial, magnitude and managed). It holds
    ''' the settings every axis shares and the values the subclasses compute from DataRange:
    ''' ActualBounds, CurrentExtents and CalculatedIntervals.
    ''' </summary>
    Public MustInherit Class Axis
        Inherits DisposableViewModel
        Implements IAxis

        ''' <summary>
        ''' Protected because the class is MustInherit, so only concrete axes construct it; it sets
        ''' nothing itself, so every field starts at its initializer.
        ''' </summary>
        Protected Sub New()
        End Sub

#Region "Settings"

        Private _ID As String
        Public Property ID As String Implements IAxis.ID
            Get
                Return _ID
            End Get
            Set(value As String)
                ' Each setting's setter passes its backing field to the inherited SetValue instead
                ' of assigning it, so whatever change handling the base class does applies to
                ' every setting alike.
                Me.SetValue(_ID, value)
            End Set
        End Property

        Private _Title As String
        Public Property Title As String Implements IAxis.Title
            Get
                Return _Title
            End Get
            Set(value As String)
                Me.SetValue(_Title, value)
            End Set
        End Property

        ''' <summary>
        ''' Starts True, as IsVisible does, so a new axis shows its title until told otherwise.
        ''' </summary>
        Private _DisplayTitle As Boolean = True
        Public Property DisplayTitle As Boolean Implements IAxis.DisplayTitle
            Get
                Return _DisplayTitle
            End Get
            Set(value As Boolean)
                Me.SetValue(_DisplayTitle, value)
            End Set
        End Property

        Private _Units As String
        Public Property Units As String Implements IAxis.Units
            Get
                Return _Units
            End Get
            Set(value As String)
                Me.SetValue(_Units, value)
            End Set
        End Property

        ''' <summary>
        ''' With no initializer this starts at the enum's zero value.
        ''' </summary>
        Private _Position As AxisPosition
        Public Property Position As AxisPosition Implements IAxis.Position
            Get
                Return _Position
            End Get
            Set(value As AxisPosition)
                Me.SetValue(_Position, value)
            End Set
        End Property

        Private _IsVisible As Boolean = True
        Public Property IsVisible As Boolean Implements IAxis.IsVisible
            Get
                Return _IsVisible
            End Get
            Set(value As Boolean)
                Me.SetValue(_IsVisible, value)
            End Set
        End Property

        Private _IsInverted As Boolean
        Public Property IsInverted As Boolean Implements IAxis.IsInverted
            Get
                Return _IsInverted
            End Get
            Set(value As Boolean)
                Me.SetValue(_IsInverted, value)
            End Set
        End Property

        ''' <summary>
        ''' Created once per axis and read-only, so the list object itself cannot be swapped;
        ''' backgrounds change only by editing its contents.
        ''' </summary>
        Public ReadOnly Property Backgrounds As IRangeList(Of IAxisBackground) = New BindableCollection(Of IAxisBackground) Implements IAxis.Backgrounds

        ''' <summary>
        ''' Read from CurrentCulture once, when the axis is built; a later change of culture does
        ''' not reach an existing axis, which keeps this separator until the property is set.
        ''' </summary>
        Private _DecimalSeparator As String = CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
        ''' <summary>
        ''' The decimal separator the value formatters count decimals by.
        ''' </summary>
        Public Property DecimalSeparator As String
            Get
                Return _DecimalSeparator
            End Get
            Set(value As String)
                Me.SetValue(_DecimalSeparator, value)
            End Set
        End Property

        ''' <summary>
        ''' Starts at 10 intervals.
        ''' </summary>
        Private _ViewMaxIntervals As Integer = 10
        ''' <summary>
        ''' The most intervals the view has room for; the axes pick their steps within it.
        ''' </summary>
        Public Property ViewMaxIntervals As Integer
            Get
                Return _ViewMaxIntervals
            End Get
            Set(value As Integer)
                Me.SetValue(_ViewMaxIntervals, value)
            End Set
        End Property

#End Region

#Region "Data and computed values"

        ''' <summary>
        ''' Like the three computed values below, this starts Invalid, so code reading an axis
        ''' before any data arrives must expect that value.
        ''' </summary>
        Private _DataRange As DataRange = DataRange.Invalid
        ''' <summary>
        ''' The combined range of the data shown against this axis (set by the chart's series).
        ''' </summary>
        Public Property DataRange As DataRange Implements IAxis.DataRange
            Get
                Return _DataRange
            End Get
            Set(value As DataRange)
                Me.SetValue(_DataRange, value)
            End Set
        End Property

        Private _CurrentExtents As DataRange = DataRange.Invalid
        ''' <summary>
        ''' Unlike ActualBounds and CalculatedIntervals, this has a public setter, so code outside
        ''' the axis classes can set the shown extents directly.
        ''' </summary>
        Public Property CurrentExtents As DataRange Implements IAxis.CurrentExtents
            Get
                Return _CurrentExtents
            End Get
            Set(value As DataRange)
                Me.SetValue(_CurrentExtents, value)
            End Set
        End Property

        Private _ActualBounds As AxisBounds = AxisBounds.Invalid
        ''' <summary>
        ''' The setter is Protected: only subclasses derive these bounds, while users of IAxis can
        ''' only read them.
        ''' </summary>
        Public Property ActualBounds As AxisBounds Implements IAxis.ActualBounds
            Get
                Return _ActualBounds
            End Get
            Protected Set(value As AxisBounds)
                Me.SetValue(_ActualBounds, value)
            End Set
        End Property

        Private _CalculatedIntervals As AxisBounds = AxisBounds.Invalid
        ''' <summary>
        ''' Also writable only by subclasses.
        ''' </summary>
        Public Property CalculatedIntervals As AxisBounds Implements IAxis.CalculatedIntervals
            Get
                Return _CalculatedIntervals
            End Get
            Protected Set(value As AxisBounds)
                Me.SetValue(_CalculatedIntervals, value)
            End Set
        End Property

        ''' <summary>
        ''' Formats a value of this axis for display.
        ''' </summary>
        Protected Overridable ReadOnly Property ValueFormatter As Func(Of Double, String) Implements IAxis.ValueFormatter
            Get
                ' The default uses Double.ToString() with the current culture, so 2.5 shows as
                ' "2.5" or "2,5" by locale, and it does not use DecimalSeparator; subclasses may
                ' override it. Though Protected, it stays reachable through IAxis.ValueFormatter,
                ' and each read returns a new delegate.
                Return Function(x) x.ToString()
            End Get
        End Property

#End Region


    End Class

End Namespace
