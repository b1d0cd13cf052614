' Turns time-stamped coordinate series into rates of change by regressing values against elapsed
' seconds, and tags each rate with the epoch of the newest point used. Every regression method
' builds a window of points and converts its epochs to whole seconds since the window's first
' epoch. It then hands those seconds and the values to Trends.CalcLinearRegressionSlope; the 3D
' forms call it once per axis and combine the three slopes as a vector length. A window is either
' a fixed count of preceding list entries or a minutes-wide time gate, and the Last variants
' compute only the window ending at the latest epoch. The helpers at the end give a two-point rate
' and convert between per-second and per-day values.
Imports System.Math
Imports System.Collections.Generic
Namespace Core.Calcs
''' <summary>
''' Holds only Shared functions and a nested result type, so calls share no state and each result
''' depends only on the arguments passed in.
''' </summary>
Public Class Velocity

#Region "Business Objects"

    ''' <summary>
    ''' One output per window: Epoch is the newest epoch inside the window, and Velocity is either a
    ''' single regression slope or, for the 3D forms, the length of the three-slope vector.
    ''' </summary>
    Public Class VelocityResult

        Public Property Epoch As Date
        ''' <summary>
        ''' The regression time axis is in whole seconds, which is the scale MPerSToMPerDay expects.
        ''' </summary>
        Public Property Velocity As Double

    End Class

#End Region

#Region "1D Regression Methods"

    ''' <summary>
    ''' Slides a window of EpochsInRegression consecutive list entries ending at each index and
    ''' emits one result per full window. With 5 values and EpochsInRegression 3, the windows are
    ''' indices 0-2, 1-3 and 2-4, giving 3 results. Windows follow list order, not epoch order, so
    ''' Values should already be chronological. A list shorter than the window returns an empty
    ''' list.
    ''' </summary>
    Public Shared Function Calculate1DRegressionVelocities(Values As List(Of ixdeMex.Framework.Core.Coordinates.SingleDimensionCoordinate), EpochsInRegression As Integer) As List(Of VelocityResult)


        ' Nothing in gives Nothing out, which callers must tell apart from an empty result list.
        If Values Is Nothing Then
            Return Nothing

        Else

            '--- Calculate calaratary information -------------------------------------------------------------------
            Dim VelocityResults As New List(Of VelocityResult)

            ' ValueCounter is the last index of the window being built.
            For ValueCounter As Integer = 0 To Values.Count - 1
                ' Skips leading indices that cannot yet fill a window; an EpochsInRegression of 1
                ' lets every index qualify, with a one-point window.
                If ValueCounter >= EpochsInRegression - 1 Then

                    '--- Collect the GPS Positions for x number of epochs -------------------------------------------
                    Dim Epochs As New List(Of Date)
                    Dim GPSValues As New List(Of Double)

                    ' EpochsCheck is incremented before the test, so the look-back stops after
                    ' exactly EpochsInRegression points or at index 0, whichever comes first.
                    Dim EpochsCheck As Integer = 0
                    For ValueLookBackCounter As Integer = ValueCounter To 0 Step -1

                        EpochsCheck += 1
                        If EpochsCheck > EpochsInRegression Then Exit For

                        ' Inserting at the front while walking backward leaves Epochs and
                        ' GPSValues in ascending list order and paired index for index.
                        Epochs.Insert(0, Values.Item(ValueLookBackCounter).Epoch)
                        GPSValues.Insert(0, Values.Item(ValueLookBackCounter).Value)

                    Next

                    '--- First, get the date differences from the first and make them actual values ------------------
                    Dim DateDifferences As New List(Of Double)
                    For Each EpochValue As Date In Epochs
                        ' The x values are whole seconds since the window's first epoch, so the
                        ' first is always 0. For example, 10:00:00, 10:00:05 and 10:00:10 give 0,
                        ' 5 and 10. DateDiff returns a Long, which Val turns into a Double, and
                        ' sub-second gaps are dropped.
                        DateDifferences.Add(Val(DateDiff(DateInterval.Second, Epochs.Item(0), EpochValue)))
                    Next

                    '--- Now get the slope ----------------------------------------------------------------------------
                    Dim EastingSlope As Double = Trends.CalcLinearRegressionSlope(DateDifferences, GPSValues)


                    Dim ResultToBeAdded As New VelocityResult
                    ' The newest epoch in the window is Values(ValueCounter).Epoch, so each result
                    ' lines up with the input point that closed its window.
                    ResultToBeAdded.Epoch = Epochs.Item(Epochs.Count - 1)
                    ResultToBeAdded.Velocity = EastingSlope
                    VelocityResults.Add(ResultToBeAdded)

                End If
            Next
            Return VelocityResults

        End If


    End Function

#End Region

#Region "3D Regression Methods"

    ''' <summary>
    ''' Uses the same count-based window as Calculate1DRegressionVelocities. It then regresses
    ''' Northing, Easting and Elevation separately against one shared seconds axis and reports the
    ''' length of the slope vector.
    ''' </summary>
    Public Shared Function Calculate3DRegressionVelocities(LocalPositions As List(Of ixdeMex.Framework.Core.Coordinates.LocalPosition), EpochsInRegression As Integer) As List(Of VelocityResult)


        If LocalPositions Is Nothing Then
            Return Nothing

        Else

            '--- Calculate calaratary information -------------------------------------------------------------------
            Dim VelocityResults As New List(Of VelocityResult)

            For ValueCounter As Integer = 0 To LocalPositions.Count - 1
                ' As in the 1D form, the first EpochsInRegression - 1 positions produce no result.
                If ValueCounter >= EpochsInRegression - 1 Then

                    '--- Collect the GPS Positions for x number of epochs -------------------------------------------
                    Dim Epochs As New List(Of Date)
                    Dim GPSNorthings As New List(Of Double)
                    Dim GPSEastings As New List(Of Double)
                    Dim GPSElevations As New List(Of Double)

                    Dim EpochsCheck As Integer = 0
                    For ValueLookBackCounter As Integer = ValueCounter To 0 Step -1

                        EpochsCheck += 1
                        If EpochsCheck > EpochsInRegression Then Exit For

                        ' All four lists receive the same index in the same order, so position k
                        ' in each refers to the same LocalPosition.
                        Epochs.Insert(0, LocalPositions.Item(ValueLookBackCounter).Epoch)
                        GPSNorthings.Insert(0, LocalPositions.Item(ValueLookBackCounter).Northing)
                        GPSEastings.Insert(0, LocalPositions.Item(ValueLookBackCounter).Easting)
                        GPSElevations.Insert(0, LocalPositions.Item(ValueLookBackCounter).Elevation)

                    Next

                    '--- First, get the date differences from the first and make them actual values ------------------
                    Dim DateDifferences As New List(Of Double)
                    For Each EpochValue As Date In Epochs
                        DateDifferences.Add(Val(DateDiff(DateInterval.Second, Epochs.Item(0), EpochValue)))
                    Next

                    '--- Now get the slope ----------------------------------------------------------------------------
                    Dim NorthingSlope As Double = Trends.CalcLinearRegressionSlope(DateDifferences, GPSNorthings)
                    Dim EastingSlope As Double = Trends.CalcLinearRegressionSlope(DateDifferences, GPSEastings)
                    Dim ElevationSlope As Double = Trends.CalcLinearRegressionSlope(DateDifferences, GPSElevations)

                    ' Combines the component slopes as a vector length. For example, slopes of 0.3
                    ' north, 0.4 east and 0 elevation give 0.5. The result is never negative, so
                    ' the direction of travel is not kept.
                    Dim TotalSlope As Double = Sqrt(NorthingSlope ^ 2 + EastingSlope ^ 2 + ElevationSlope ^ 2)

                    Dim ResultToBeAdded As New VelocityResult
                    ResultToBeAdded.Epoch = Epochs.Item(Epochs.Count - 1)
                    ResultToBeAdded.Velocity = TotalSlope
                    VelocityResults.Add(ResultToBeAdded)

                End If
            Next
            Return VelocityResults

        End If


    End Function

    ''' <summary>
    ''' Unlike the count-based method, each point's window is every value with an epoch in the
    ''' half-open interval (epoch - timeGateMinutes, epoch], searched over the whole list, so input
    ''' order does not matter. A point yields a result only if its window holds at least
    ''' minimumPointsInGate values. For example, with a 10 minute gate at 12:00, a point at 11:50 is
    ''' excluded and points from 11:50:01 through 12:00 are included.
    ''' </summary>
    Public Shared Function CalculateTemporal1DRegressionVelocities(ByVal values As List(Of ixdeMex.Framework.Core.Coordinates.SingleDimensionCoordinate), ByVal timeGateMinutes As Integer, ByVal minimumPointsInGate As Integer) As List(Of VelocityResult)

        Try

            If values Is Nothing Then
                Return Nothing

            Else

                '--- Calculate calaratary information -------------------------------------------------------------------
                Dim VelocityResults As New List(Of VelocityResult)

                ' Every index gets its own window, so points that share an epoch produce separate
                ' results with identical windows and epochs.
                For ValueCounter As Integer = 0 To values.Count - 1

                    '--- Cycle through each value, and collect time gated values ------------------------------------
                    Dim EpochsList As New List(Of Date)
                    Dim CoordValues As New List(Of Double)

                    '--- Collect all data into a tempoary list inside the time gate --------------------------------------
                    Dim TimeGatedValues = From x In values Where x.Epoch > values.Item(ValueCounter).Epoch.AddMinutes(-1 * timeGateMinutes) _
                                     AndAlso x.Epoch <= values.Item(ValueCounter).Epoch _
                                     Order By x.Epoch

                    ' TimeGatedValues is a deferred query, so Count and each Select below re-run
                    ' the filter and sort over the whole list. With a positive gate the current
                    ' point always falls inside its own window, so the count is at least 1.
                    If TimeGatedValues.Count >= minimumPointsInGate Then

                        '--- Get Epochs and Values ------------------------------------------------------------------
                        EpochsList = (From x In TimeGatedValues Select x.Epoch).ToList
                        ' Order By is a stable sort, so both Selects see the same order and epochs
                        ' stay paired with values.
                        CoordValues = (From x In TimeGatedValues Select x.Value).ToList

                        '--- First, get the date differences from the first and make them actual values ------------------
                        Dim DateDifferences As New List(Of Double)
                        For Each EpochValue As Date In EpochsList
                            DateDifferences.Add(Val(DateDiff(DateInterval.Second, EpochsList.Item(0), EpochValue)))
                        Next

                        '--- Now get the slope ----------------------------------------------------------------------------
                        Dim Slope As Double = Trends.CalcLinearRegressionSlope(DateDifferences, CoordValues)

                        Dim ResultToBeAdded As New VelocityResult
                        ' The gate ends at the current epoch and includes it, so the last sorted
                        ' epoch equals values(ValueCounter).Epoch.
                        ResultToBeAdded.Epoch = EpochsList.Item(EpochsList.Count - 1)
                        ResultToBeAdded.Velocity = Slope
                        VelocityResults.Add(ResultToBeAdded)
                    End If

                Next

                Return VelocityResults

            End If
        Catch ex As Exception
            ' Writes the input sizes to the console, then rethrows so the caller still receives
            ' the exception.
            Console.WriteLine("Temp 3d Reg Error: " & values.Count.ToString & "," & timeGateMinutes.ToString & "," & minimumPointsInGate.ToString)
            Throw ex
        End Try


    End Function

    ''' <summary>
    ''' Uses the time-gated windows of CalculateTemporal1DRegressionVelocities with the per-axis
    ''' slopes and vector length of Calculate3DRegressionVelocities. Each point whose gate holds
    ''' enough positions yields one result.
    ''' </summary>
    Public Shared Function CalculateTemporal3DRegressionVelocities(ByVal localPositions As List(Of ixdeMex.Framework.Core.Coordinates.LocalPosition), ByVal timeGateMinutes As Integer, ByVal minimumPointsInGate As Integer) As List(Of VelocityResult)

        Try

            If localPositions Is Nothing Then
                Return Nothing

            Else

                '--- Calculate calaratary information -------------------------------------------------------------------
                Dim VelocityResults As New List(Of VelocityResult)

                For ValueCounter As Integer = 0 To localPositions.Count - 1
                    '--- Cycle through each value, and collect time gated values ------------------------------------
                    Dim EpochsList As New List(Of Date)
                    Dim NorthingList As New List(Of Double)
                    Dim EastingList As New List(Of Double)
                    Dim ElevationList As New List(Of Double)

                    '--- Collect all data into a tempoary list inside the time gate --------------------------------------
                    Dim TimeGatedLocalPositions = From x In localPositions Where x.Epoch > localPositions.Item(ValueCounter).Epoch.AddMinutes(-1 * timeGateMinutes) _
                                     AndAlso x.Epoch <= localPositions.Item(ValueCounter).Epoch _
                                     Order By x.Epoch

                    ' Each of the four Selects below re-runs this gated query; the stable sort
                    ' gives every run the same order, so the axis lists stay aligned with
                    ' EpochsList.
                    If TimeGatedLocalPositions.Count >= minimumPointsInGate Then

                        '--- Get Epochs and Values ------------------------------------------------------------------
                        EpochsList = (From x In TimeGatedLocalPositions Select x.Epoch).ToList
                        NorthingList = (From x In TimeGatedLocalPositions Select x.Northing).ToList
                        EastingList = (From x In TimeGatedLocalPositions Select x.Easting).ToList
                        ElevationList = (From x In TimeGatedLocalPositions Select x.Elevation).ToList

                        '--- First, get the date differences from the first and make them actual values ------------------
                        Dim DateDifferences As New List(Of Double)
                        For Each EpochValue As Date In EpochsList
                            DateDifferences.Add(Val(DateDiff(DateInterval.Second, EpochsList.Item(0), EpochValue)))
                        Next

                        '--- Now get the slope ----------------------------------------------------------------------------
                        Dim NorthingSlope As Double = Trends.CalcLinearRegressionSlope(DateDifferences, NorthingList)
                        Dim EastingSlope As Double = Trends.CalcLinearRegressionSlope(DateDifferences, EastingList)
                        Dim ElevationSlope As Double = Trends.CalcLinearRegressionSlope(DateDifferences, ElevationList)
                        ' As in the count-based 3D form, this is a non-negative magnitude, e.g.
                        ' 0.3 and 0.4 with no vertical slope give 0.5.
                        Dim ResultantVelocity As Double = Sqrt(NorthingSlope ^ 2 + EastingSlope ^ 2 + ElevationSlope ^ 2)

                        Dim ResultToBeAdded As New VelocityResult
                        ResultToBeAdded.Epoch = EpochsList.Item(EpochsList.Count - 1)
                        ResultToBeAdded.Velocity = ResultantVelocity
                        VelocityResults.Add(ResultToBeAdded)
                    End If

                Next

                Return VelocityResults

            End If
        Catch ex As Exception
            Console.WriteLine("Temp 3d Reg Error: " & localPositions.Count.ToString & "," & timeGateMinutes.ToString & "," & minimumPointsInGate.ToString)
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Computes only the window ending at the latest epoch in the list. It returns one result, or
    ''' Nothing when the list is Nothing or the window holds fewer than minimumPointsInGate points.
    ''' An empty list makes the Max aggregate throw InvalidOperationException, which the Catch logs
    ''' and rethrows.
    ''' </summary>
    Public Shared Function CalculateLastTemporal1DRegressionVelocity(ByVal values As List(Of ixdeMex.Framework.Core.Coordinates.SingleDimensionCoordinate), ByVal timeGateMinutes As Integer, ByVal minimumPointsInGate As Integer) As VelocityResult

        Try

            If values Is Nothing Then
                Return Nothing

            Else

                ' The list's maximum epoch anchors the gate, so the input need not be sorted.
                Dim maxEpoch As Date = Aggregate x In values Into Max(x.Epoch)

                '--- Collect all data into a tempoary list inside the time gate --------------------------------------
                Dim TimeGatedValues = From x In values Where x.Epoch > maxEpoch.AddMinutes(-1 * timeGateMinutes) Order By x.Epoch

                ' No upper bound is needed because no epoch exceeds maxEpoch. For example,
                ' maxEpoch 12:00 and a 5 minute gate keep points strictly after 11:55.
                If TimeGatedValues.Count < minimumPointsInGate Then
                    Return Nothing
                Else

                    '--- Get Epochs and Values ------------------------------------------------------------------
                    Dim EpochsList As List(Of Date) = (From x In TimeGatedValues Select x.Epoch).ToList
                    Dim ResultValueList As List(Of Double) = (From x In TimeGatedValues Select x.Value).ToList


                    '--- First, get the date differences from the first and make them actual values ------------------
                    Dim DateDifferences As New List(Of Double)
                    For Each EpochValue As Date In EpochsList
                        DateDifferences.Add(Val(DateDiff(DateInterval.Second, EpochsList.Item(0), EpochValue)))
                    Next

                    '--- Now get the slope ----------------------------------------------------------------------------
                    Dim ResultantSlope As Double = Trends.CalcLinearRegressionSlope(DateDifferences, ResultValueList)
                    ' The last sorted epoch is maxEpoch, so the result is stamped with the newest
                    ' point in the list.
                    Dim ResultToBeAdded As New VelocityResult With {.Epoch = EpochsList.Item(EpochsList.Count - 1), .Velocity = ResultantSlope}
                    Return ResultToBeAdded

                End If

            End If
        Catch ex As Exception
            Console.WriteLine("Temp 1d Reg Error: " & values.Count.ToString & "," & timeGateMinutes.ToString & "," & minimumPointsInGate.ToString)
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' This is the single-window counterpart of CalculateTemporal3DRegressionVelocities. The gate
    ''' is anchored at the list's maximum epoch and the result is the length of the three per-axis
    ''' slopes, or Nothing on a null list or too few points.
    ''' </summary>
    Public Shared Function CalculateLastTemporal3DRegressionVelocity(ByVal localPositions As List(Of ixdeMex.Framework.Core.Coordinates.LocalPosition), ByVal timeGateMinutes As Integer, ByVal minimumPointsInGate As Integer) As VelocityResult

        Try

            If localPositions Is Nothing Then
                Return Nothing

            Else

                '--- Calculate calaratary information -------------------------------------------------------------------
                Dim maxEpoch As Date = Aggregate x In localPositions Into Max(x.Epoch)

                '--- Collect all data into a tempoary list inside the time gate --------------------------------------
                Dim TimeGatedLocalPositions = From x In localPositions Where x.Epoch > maxEpoch.AddMinutes(-1 * timeGateMinutes) Order By x.Epoch

                If TimeGatedLocalPositions.Count < minimumPointsInGate Then
                    Return Nothing
                Else

                    '--- Get Epochs and Values ------------------------------------------------------------------
                    Dim EpochsList As List(Of Date) = (From x In TimeGatedLocalPositions Select x.Epoch).ToList
                    ' The three axis lists come from separate runs of the same stably sorted
                    ' query, so index k in each matches EpochsList index k.
                    Dim NorthingList As List(Of Double) = (From x In TimeGatedLocalPositions Select x.Northing).ToList
                    Dim EastingList As List(Of Double) = (From x In TimeGatedLocalPositions Select x.Easting).ToList
                    Dim ElevationList As List(Of Double) = (From x In TimeGatedLocalPositions Select x.Elevation).ToList


                    '--- First, get the date differences from the first and make them actual values ------------------
                    Dim DateDifferences As New List(Of Double)
                    For Each EpochValue As Date In EpochsList
                        DateDifferences.Add(Val(DateDiff(DateInterval.Second, EpochsList.Item(0), EpochValue)))
                    Next

                    '--- Now get the slope ----------------------------------------------------------------------------
                    Dim NorthingSlope As Double = Trends.CalcLinearRegressionSlope(DateDifferences, NorthingList)
                    Dim EastingSlope As Double = Trends.CalcLinearRegressionSlope(DateDifferences, EastingList)
                    Dim ElevationSlope As Double = Trends.CalcLinearRegressionSlope(DateDifferences, ElevationList)
                    ' A non-negative magnitude, so a point moving steadily in any direction gives
                    ' the same value.
                    Dim ResultantVelocity As Double = Sqrt(NorthingSlope ^ 2 + EastingSlope ^ 2 + ElevationSlope ^ 2)
                    Dim ResultToBeAdded As New VelocityResult With {.Epoch = EpochsList.Item(EpochsList.Count - 1), .Velocity = ResultantVelocity}
                    Return ResultToBeAdded

                End If

            End If
        Catch ex As Exception
            Console.WriteLine("Temp 3d Reg Error: " & localPositions.Count.ToString & "," & timeGateMinutes.ToString & "," & minimumPointsInGate.ToString)
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Regresses the horizontal distance from resetPosition rather than each coordinate, so the
    ''' result is the rate of moving away from the reset location (positive) or toward it
    ''' (negative). Elevation is ignored. It returns Nothing when either input is Nothing or when
    ''' the latest-epoch gate holds too few points.
    ''' </summary>
    Public Shared Function CalculateLastTemporal2DDisplacementRegressionVelocity(ByVal resetPosition As ixdeMex.Framework.Core.Coordinates.LocalPosition, ByVal localPositions As List(Of ixdeMex.Framework.Core.Coordinates.LocalPosition), ByVal timeGateMinutes As Integer, ByVal minimumPointsInGate As Integer) As VelocityResult

        Try

            ' Both Nothing checks return before any query runs, so localPositions is known to be
            ' non-null whenever the Catch reads its Count.
            If resetPosition Is Nothing Then
                Return Nothing

            Else

                If localPositions Is Nothing Then
                    Return Nothing

                Else

                    '--- Calculate calaratary information -------------------------------------------------------------------
                    Dim maxEpoch As Date = Aggregate x In localPositions Into Max(x.Epoch)

                    '--- Collect all data into a tempoary list inside the time gate --------------------------------------
                    Dim TimeGatedLocalPositions = From x In localPositions Where x.Epoch > maxEpoch.AddMinutes(-1 * timeGateMinutes) Order By x.Epoch

                    If TimeGatedLocalPositions.Count < minimumPointsInGate Then
                        Return Nothing
                    Else

                        '--- Get Epochs and Values ------------------------------------------------------------------
                        Dim EpochsList As List(Of Date) = (From x In TimeGatedLocalPositions Select x.Epoch).ToList
                        ' Distance uses only Northing and Easting: a reset at (0,0) and a point at
                        ' northing 3, easting 4 gives 5. A point circling the reset at a constant
                        ' radius gives a slope near zero even though it is moving.
                        Dim DisplacementList As List(Of Double) = (From x In TimeGatedLocalPositions Select Sqrt((x.Northing - resetPosition.Northing) ^ 2 + (x.Easting - resetPosition.Easting) ^ 2)).ToList

                        '--- First, get the date differences from the first and make them actual values ------------------
                        Dim DateDifferences As New List(Of Double)
                        For Each EpochValue As Date In EpochsList
                            DateDifferences.Add(Val(DateDiff(DateInterval.Second, EpochsList.Item(0), EpochValue)))
                        Next

                        '--- Now get the slope ----------------------------------------------------------------------------
                        Dim ResultantSlope As Double = Trends.CalcLinearRegressionSlope(DateDifferences, DisplacementList)
                        ' Unlike the 3D vector forms, this slope keeps its sign, so a negative
                        ' Velocity means closing on resetPosition.
                        Dim ResultToBeAdded As New VelocityResult With {.Epoch = EpochsList.Item(EpochsList.Count - 1), .Velocity = ResultantSlope}
                        Return ResultToBeAdded

                    End If

                End If

            End If
        Catch ex As Exception
            Console.WriteLine("Temp 3d Reg Error: " & localPositions.Count.ToString & "," & timeGateMinutes.ToString & "," & minimumPointsInGate.ToString)
            Throw ex
        End Try

    End Function

    Public Shared Function CalculateLastTemporal3DDisplacementRegressionVelocity(ByVal resetPosition As ixdeMex.Framework.Core.Coordinates.LocalPosition, ByVal localPositions As List(Of ixdeMex.Framework.Core.Coordinates.LocalPosition), ByVal timeGateMinutes As Integer, ByVal minimumPointsInGate As Integer) As VelocityResult

        Try

            If resetPosition Is Nothing Then
                Return Nothing

            Else

                If localPositions Is Nothing Then
                    Return Nothing

                Else

                    '--- Calculate calaratary information -------------------------------------------------------------------
                    Dim maxEpoch As Date = Aggregate x In localPositions Into Max(x.Epoch)

                    '--- Collect all data into a tempoary list inside the time gate --------------------------------------
                    Dim TimeGatedLocalPositions = From x In localPositions Where x.Epoch > maxEpoch.AddMinutes(-1 * timeGateMinutes) Order By x.Epoch

                    If TimeGatedLocalPositions.Count < minimumPointsInGate Then
                        Return Nothing
                    Else

                        '--- Get Epochs and Values ------------------------------------------------------------------
                        Dim EpochsList As List(Of Date) = (From x In TimeGatedLocalPositions Select x.Epoch).ToList
                        ' For example, offsets of 2 in northing, 3 in easting and 6 in elevation
                        ' give a distance of 7.
                        Dim DisplacementList As List(Of Double) = (From x In TimeGatedLocalPositions Select Sqrt((x.Northing - resetPosition.Northing) ^ 2 + (x.Easting - resetPosition.Easting) ^ 2 + (x.Elevation - resetPosition.Elevation) ^ 2)).ToList

                        '--- First, get the date differences from the first and make them actual values ------------------
                        Dim DateDifferences As New List(Of Double)
                        For Each EpochValue As Date In EpochsList
                            DateDifferences.Add(Val(DateDiff(DateInterval.Second, EpochsList.Item(0), EpochValue)))
                        Next

                        '--- Now get the slope ----------------------------------------------------------------------------
                        Dim ResultantSlope As Double = Trends.CalcLinearRegressionSlope(DateDifferences, DisplacementList)
                        Dim ResultToBeAdded As New VelocityResult With {.Epoch = EpochsList.Item(EpochsList.Count - 1), .Velocity = ResultantSlope}
                        Return ResultToBeAdded

                    End If

                End If

            End If
        Catch ex As Exception
            Console.WriteLine("Temp 3d Reg Error: " & localPositions.Count.ToString & "," & timeGateMinutes.ToString & "," & minimumPointsInGate.ToString)
            Throw ex
        End Try

    End Function

#End Region

#Region "Point to Point Calculation Methods"

    ''' <summary>
    ''' Gives the rate between two single measurements as the value change divided by the whole
    ''' seconds from Meas1Epoch to Meas2Epoch. For example, 1.0 to 1.6 over 120 seconds gives 0.005,
    ''' and swapping the pairs gives the same result. If DateDiff returns 0, as for identical
    ''' epochs, the Double division yields infinity or NaN rather than throwing.
    ''' </summary>
    Public Shared Function CalculateP2PVelocity(Meas1Value As Double, Meas1Epoch As Date, Meas2Value As Double, Meas2Epoch As Date) As Double

        Dim ValueDiff As Double = Meas2Value - Meas1Value
        ' DateDiff returns a Long second count, so fractions of a second are dropped before the
        ' division.
        Dim TimeDiff As Long = DateDiff(DateInterval.Second, Meas1Epoch, Meas2Epoch)
        Return ValueDiff / TimeDiff

    End Function


#End Region

#Region "Unit Convsion Methods"

    ''' <summary>
    ''' Multiplies by 86,400 seconds per day, e.g. 0.001 m/s becomes 86.4 m/day.
    ''' </summary>
    Public Shared Function MPerSToMPerDay(MPerSValue As Double) As Double

        Return (MPerSValue * 60 * 60 * 24)

    End Function

    ''' <summary>
    ''' Inverse of MPerSToMPerDay: dividing by 60, 60 and 24 turns 86.4 m/day back into 0.001 m/s.
    ''' </summary>
    Public Shared Function MPerDayToMPerS(MPerDayValue As Double) As Double

        Return (MPerDayValue / 60 / 60 / 24)

    End Function

#End Region

End Class
End Namespace
