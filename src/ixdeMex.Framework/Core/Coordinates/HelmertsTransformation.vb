Namespace Core.Coordinates

    ''' <summary>
    ''' Calculates the transformatoin parameters between two coordinate systems using Helmert's 2D Transformation algorithm. Requires 3 tie points, a'la:
    ''' Helmert's 2D transformation is based on 4 parameters:
    '''   - Scale change (measured in [ppm] of u)
    '''   - Rotation (measured in radians)
    '''   - Shift in X (measured in metres or feet)
    '''   - Shift in y (measured in metres or feet)
    '''   - easting of the old-system origin in the new system
    '''   - northing of the old-system origin in the new system
    ''' </summary>
    Public Class HelmertsTransformation

#Region "Class Definitions"

        ''' <summary>
        ''' Both positions must be set, since Calculate and CalculateResiduals read them without a
        ''' check. Tag is not read here.
        ''' </summary>
        Public Class HelmertPair

            ''' <summary>
            ''' Allows you to attach an arbitrary object to the HelmertPair, eg: a label, or PointGroup
            ''' </summary>
            Public Property Tag As Object

            Public Property ArbitraryPosition As LocalPosition
            Public Property KnownPosition As LocalPosition

        End Class

        Public Class HelmertResidual

            ''' <summary>
            ''' The input pair that was used to create this residual (Basically links back to the pair in question)
            ''' </summary>
            Public Property InputPair As HelmertPair = Nothing

            Public Property ResidX As Double
            Public Property ResidY As Double
            Public Property ResidZ As Double

            ''' <summary>
            ''' True if this residual was used in the generation of the resulting transformation (Ie: in ComputeTransformation
            ''' </summary>
            ''' <remarks></remarks>
            Public Property UsedInTransformation As Boolean = False

        End Class

        ''' <summary>
        ''' All values stay Nothing until Calculate fills them.
        ''' </summary>
        Public Class TransformationParameters

            ''' <summary>
            ''' The sin(alpha) * s value
            ''' </summary>
            ''' <remarks></remarks>
            Public Property ScaleA1 As Double? = Nothing

            ''' <summary>
            ''' The cos(alpha) * s value
            ''' </summary>
            ''' <remarks></remarks>
            Public Property ScaleB1 As Double? = Nothing

            ''' <summary>
            ''' The X shift of the origin
            ''' </summary>
            ''' <remarks></remarks>
            Public Property ShiftX As Double? = Nothing

            ''' <summary>
            ''' The Y shift of the origin
            ''' </summary>
            ''' <remarks></remarks>
            Public Property ShiftY As Double? = Nothing

            ''' <summary>
            ''' The Z shift of the origin
            ''' </summary>
            ''' <remarks></remarks>
            Public Property ShiftZ As Double? = Nothing

            ''' <summary>
            ''' X/Y location of the _KnownX axis origin in the _ArbitraryX system
            ''' </summary>
            ''' <remarks></remarks>
            Public Property ArbOrigin As LocalPosition = Nothing

            ''' <summary>
            ''' X/Y location of the _KnownX axis origin in the _KnownX system
            ''' </summary>
            ''' <remarks></remarks>
            Public Property KnownOrigin As LocalPosition = Nothing

            ''' <summary>
            ''' Helmerts scale factor. Calculated by sqrt(_ScaleA1 ^ 2 + _ScaleB1 ^ 2). [·u] tends to be in ppm
            ''' </summary>
            ''' <remarks></remarks>
            Public ReadOnly Property ScaleFactor As Double?
                Get
                    If Me.ScaleA1 Is Nothing Or Me.ScaleB1 Is Nothing Then
                        Return Nothing
                    Else
                        ' This is a plain ratio, not ppm. ScaleA1 0 and ScaleB1 2 give 2; 0.6 and
                        ' 0.8 give 1.
                        Return Math.Sqrt(Me.ScaleA1 ^ 2 + Me.ScaleB1 ^ 2)
                    End If
                End Get
            End Property

            ''' <summary>
            ''' Helmert's rotation. [r] is measured in radians anticlockwise
            ''' </summary>
            ''' <remarks></remarks>
            Public ReadOnly Property Rotation As Double?
                Get
                    If Me.ScaleA1 Is Nothing Or Me.ScaleB1 Is Nothing Then
                        Return Nothing
                    Else
                        Return ixdeMex.Framework.Core.Calcs.Angles.CalculateAzimuth(Me.ScaleA1, Me.ScaleB1)
                    End If
                End Get
            End Property

        End Class

#End Region

        ''' <summary>
        ''' Returns the active transformation solution as applied to ComputeSolution. See also: TransformArbitraryToKnown
        ''' </summary>
        Public ReadOnly Property ActiveTransformation As TransformationParameters
            Get
                Return _ActiveTransformation
            End Get
        End Property
        ''' <summary>
        ''' This is replaced on every ComputeTransformation call.
        ''' </summary>
        Protected _ActiveTransformation As TransformationParameters = Nothing

        ''' <summary>
        ''' Calculates the Helmert's solution between the AllCoordPairs
        ''' </summary>
        ''' <param name="AllCoordPairs">List of pairs of coordinates to be used as linkage. Required _RequiredMatchPointPairs.</param>
        ''' <param name="ForceScaleToOne">If true, the calculated scale factor must be 1. (Use with caution) (NOTE: if you don't understand _this, set to to false)</param>
        ''' <param name="RejectXResidualThreshold">
        ''' If specified, and a residual on the X value of a pair exceeds this ABS value, the pair will be
        ''' iteratively removed from the calculations, and the result will be recalculated. If all pairs have residual exceeding this value, Nothing is returned.
        ''' </param>
        ''' <param name="RejectYResidualThreshold">
        ''' If specified, and a residual on the Y value of a pair exceeds this ABS value, the pair will be
        ''' iteratively removed from the calculations, and the result will be recalculated. If all pairs have residual exceeding this value, Nothing is returned.
        ''' </param>
        ''' <param name="RejectZResidualThreshold">
        ''' If specified, and a residual on the Z value of a pair exceeds this ABS value, the pair will be
        ''' iteratively removed from the calculations, and the result will be recalculated. If all pairs have residual exceeding this value, Nothing is returned.
        ''' </param>
        ''' <remarks>Requires a minimum of 3 match point pairs</remarks>
        Public Function ComputeTransformation(ByVal AllCoordPairs As List(Of HelmertPair), ByVal ForceScaleToOne As Boolean, _
                                    Optional ByVal RejectXResidualThreshold As Double = Double.MaxValue, Optional ByVal RejectYResidualThreshold As Double = Double.MaxValue, Optional ByVal RejectZResidualThreshold As Double = Double.MaxValue) As List(Of HelmertResidual)

            ' This is a new list, so rejections never alter the caller's list. It holds the same
            ' HelmertPair objects, which lets the Is test below pick out the pairs that were kept.
            Dim CopyOfCoordPairs As List(Of HelmertPair) = (From Pr In AllCoordPairs).ToList
            Dim TransformationResult As TransformationParameters = Nothing

            Dim OutlierFound As Boolean = False

            ' OutlierFound really means "finished": it turns True once a fit is accepted. If fewer
            ' than 3 pairs remain, at the start or after rejections, the loop ends with no result
            ' and Nothing is returned.
            Do Until OutlierFound = True Or CopyOfCoordPairs.Count < 3

                Dim IterationResult As TransformationParameters = Calculate(CopyOfCoordPairs)
                ' Rejection is judged on residuals in the same mode (free or unit scale) as the
                ' final output, although Calculate always fits a free scale.
                Dim TransformationResiduals As List(Of HelmertResidual) = CalculateResiduals(CopyOfCoordPairs, IterationResult, ForceScaleToOne)

                ' Double.MaxValue marks an unset threshold. With all three unset, the first fit is
                ' accepted as is.
                If RejectXResidualThreshold <> Double.MaxValue Or RejectYResidualThreshold <> Double.MaxValue Or RejectZResidualThreshold <> Double.MaxValue Then

                    'First locate the largest residual
                    Dim FoundInvalidPoint As Boolean = False
                    Dim LargestOutlier As HelmertResidual = Nothing
                    Dim LargestOutlierVal As Double = 0
                    ' Only components over their own threshold count; the pair holding the largest
                    ' of them, whether X, Y or Z, is the outlier in this pass. At most one pair is
                    ' dropped per fit, and the remaining pairs are then refitted.
                    For Each Residual In TransformationResiduals
                        If Math.Abs(Residual.ResidX) > RejectXResidualThreshold AndAlso Math.Abs(Residual.ResidX) > LargestOutlierVal Then
                            LargestOutlier = Residual
                            LargestOutlierVal = Math.Abs(Residual.ResidX)
                        End If

                        If Math.Abs(Residual.ResidY) > RejectYResidualThreshold AndAlso Math.Abs(Residual.ResidY) > LargestOutlierVal Then
                            LargestOutlier = Residual
                            LargestOutlierVal = Math.Abs(Residual.ResidY)
                        End If

                        If Math.Abs(Residual.ResidZ) > RejectZResidualThreshold AndAlso Math.Abs(Residual.ResidZ) > LargestOutlierVal Then
                            LargestOutlier = Residual
                            LargestOutlierVal = Math.Abs(Residual.ResidZ)
                        End If

                    Next

                    'Remove the outliers if required
                    If LargestOutlier IsNot Nothing AndAlso (Math.Abs(LargestOutlier.ResidX) > RejectXResidualThreshold Or Math.Abs(LargestOutlier.ResidY) > RejectYResidualThreshold Or Math.Abs(LargestOutlier.ResidZ) > RejectZResidualThreshold) Then
                        'This point exceeds the allowed threshold
                        CopyOfCoordPairs.Remove(LargestOutlier.InputPair)
                        FoundInvalidPoint = True
                    End If

                    If FoundInvalidPoint = False Then
                        OutlierFound = True
                        TransformationResult = IterationResult
                    End If

                Else
                    OutlierFound = True
                    TransformationResult = IterationResult
                End If

            Loop

            ' This is set before the Nothing check, so a failed run clears any earlier solution.
            _ActiveTransformation = TransformationResult

            If TransformationResult Is Nothing Then
                Return Nothing
            End If

            ' Residuals cover every input pair, rejected ones included, all measured against the
            ' final parameters. UsedInTransformation marks the ones that were kept.
            Dim FinalOutputSet As List(Of HelmertResidual) = CalculateResiduals(AllCoordPairs, TransformationResult, ForceScaleToOne)
            For Each Residual In FinalOutputSet
                If (From OutPair In CopyOfCoordPairs Where OutPair Is Residual.InputPair).Any Then
                    'This is a used pair
                    Residual.UsedInTransformation = True
                End If
            Next

            Return FinalOutputSet

        End Function

        ''' <summary>
        ''' Returns a position, where a simple transformation takes place (that is, you start with an arbirary (_ArbitraryX) location and transform
        ''' </summary>
        ''' <param name="PositionToTransform">The position to be converted from _ArbitraryX system -> _KnownX system</param>
        ''' <param name="Parameters">Parameters to base the transformation on</param>
        Public Function TransformArbitraryToKnown(ByVal PositionToTransform As LocalPosition, ByVal Parameters As TransformationParameters, Optional ByVal ForceScaleToOne As Boolean = False) As LocalPosition

            ' ScaleA1 multiplies easting into easting and northing into northing, while ScaleB1
            ' carries the cross terms. The parameters must hold values, for example
            ' ActiveTransformation after a successful ComputeTransformation. The result's Epoch is
            ' left at its default.
            If ForceScaleToOne = False Then
                'Standard (non-scale factoring) transformation algorithm
                Dim newEasting As Double = Parameters.ShiftX + Parameters.ScaleA1 * PositionToTransform.Easting - Parameters.ScaleB1 * PositionToTransform.Northing
                Dim newNorthing As Double = Parameters.ShiftY + Parameters.ScaleB1 * PositionToTransform.Easting + PositionToTransform.Northing * Parameters.ScaleA1
                Dim newElevation As Double = PositionToTransform.Elevation + Parameters.ShiftZ

                Return New LocalPosition With {.Northing = newNorthing, .Easting = newEasting, .Elevation = newElevation}

            Else

                Dim ScalelessTransform As LocalPosition = New LocalPosition

                ScalelessTransform.Northing = Parameters.ShiftY + PositionToTransform.Easting * Parameters.ScaleB1 + PositionToTransform.Northing * Parameters.ScaleA1
                ScalelessTransform.Easting = Parameters.ShiftX + Parameters.ScaleA1 * PositionToTransform.Easting - Parameters.ScaleB1 * PositionToTransform.Northing
                ScalelessTransform.Elevation = PositionToTransform.Elevation + Parameters.ShiftZ


                ' ArbOrigin is the centroid of the fitted arbitrary points, and the fit maps it
                ' exactly onto KnownOrigin, so that point stays fixed when scale is removed. The
                ' parameters must come from Calculate, so that ArbOrigin is set, and ScaleFactor
                ' must be non-zero.
                Dim OriginOfKnownSystem As LocalPosition = Parameters.ArbOrigin
                Dim ScalelessOrigin As LocalPosition = New LocalPosition

                ScalelessOrigin.Northing = Parameters.ShiftY + OriginOfKnownSystem.Easting * Parameters.ScaleB1 + OriginOfKnownSystem.Northing * Parameters.ScaleA1
                ScalelessOrigin.Easting = Parameters.ShiftX + Parameters.ScaleA1 * OriginOfKnownSystem.Easting - Parameters.ScaleB1 * OriginOfKnownSystem.Northing
                ScalelessOrigin.Elevation = OriginOfKnownSystem.Elevation + Parameters.ShiftZ

                'Now scale the images down to remove any scale
                Dim ScaledTransform As LocalPosition = New LocalPosition
                Dim ScaledOrigin As LocalPosition = New LocalPosition

                ScaledTransform.Northing = ScalelessTransform.Northing / Parameters.ScaleFactor
                ScaledTransform.Easting = ScalelessTransform.Easting / Parameters.ScaleFactor
                ScaledTransform.Elevation = ScalelessTransform.Elevation

                ScaledOrigin.Northing = ScalelessOrigin.Northing / Parameters.ScaleFactor
                ScaledOrigin.Easting = ScalelessOrigin.Easting / Parameters.ScaleFactor
                ScaledOrigin.Elevation = ScalelessOrigin.Elevation

                Dim YOffset As Double = ScalelessOrigin.Northing - ScaledOrigin.Northing
                Dim XOffset As Double = ScalelessOrigin.Easting - ScaledOrigin.Easting

                ' This equals the origin image plus (full result − origin image) / ScaleFactor.
                ' Rotation and shifts are kept, and distances from the image of ArbOrigin shrink
                ' to unit scale. Example: full result (E 14, N 24), origin image (10, 20) and
                ' ScaleFactor 2 give (12, 22). Elevation is never scaled.
                Return New LocalPosition With {.Northing = ScaledTransform.Northing + YOffset, .Easting = ScaledTransform.Easting + XOffset, .Elevation = ScaledTransform.Elevation}


            End If

        End Function


#Region "Helper Functions"

        ''' <summary>
        ''' Calculates the Helmert's solution between the AllCoordPairs
        ''' </summary>
        ''' <param name="AllCoordPairs">List of pairs of coordinates to be used as linkage. Required _RequiredMatchPointPairs.</param>
        ''' <remarks>Requires a minimum of 3 match point pairs</remarks>
        Private Function Calculate(ByVal AllCoordPairs As List(Of HelmertPair)) As TransformationParameters

            'This will contain the readings for _ArbitraryX
            Dim listArbX As List(Of Double) = New List(Of Double)
            Dim listArbY As List(Of Double) = New List(Of Double)
            Dim listKnownX As List(Of Double) = New List(Of Double)
            Dim listKnownY As List(Of Double) = New List(Of Double)


            'Due to the nature of Helmert's 2d transformation we need to calculate the mean of both the source and the target
            Dim SumArbX As Double = 0, SumArbY As Double = 0, SumKnownX As Double = 0, SumKnownY As Double = 0
            ' Height is handled apart from the plan fit. ShiftZ is the mean of known minus
            ' arbitrary elevation, with no scale or rotation applied.
            Dim SumDifferenceZ As Double = 0

            For Each cSet As HelmertPair In AllCoordPairs

                SumArbX += cSet.ArbitraryPosition.Easting
                SumArbY += cSet.ArbitraryPosition.Northing
                SumKnownX += cSet.KnownPosition.Easting
                SumKnownY += cSet.KnownPosition.Northing
                SumDifferenceZ = SumDifferenceZ + cSet.KnownPosition.Elevation - cSet.ArbitraryPosition.Elevation

            Next

            ' Count is at least 3 here, because ComputeTransformation only calls this with 3 or
            ' more pairs.
            SumArbX = SumArbX / AllCoordPairs.Count
            SumArbY = SumArbY / AllCoordPairs.Count
            SumKnownX = SumKnownX / AllCoordPairs.Count
            SumKnownY = SumKnownY / AllCoordPairs.Count
            SumDifferenceZ = SumDifferenceZ / AllCoordPairs.Count


            'Generate the differences of the input pairs
            For Each cSet As HelmertPair In AllCoordPairs

                listArbX.Add(cSet.ArbitraryPosition.Easting - SumArbX)
                listArbY.Add(cSet.ArbitraryPosition.Northing - SumArbY)
                listKnownX.Add(cSet.KnownPosition.Easting - SumKnownX)
                listKnownY.Add(cSet.KnownPosition.Northing - SumKnownY)

            Next

            ' Centred eastings and northings go into one list so that a single SumSquare gives
            ' Σ(x² + y²).
            Dim SumAllX As New List(Of Double)
            SumAllX.AddRange(listArbX)
            SumAllX.AddRange(listArbY)

            Dim xySumSquare As Double = SumSquare(SumAllX)

            'Calculate the sum product
            Dim SumProductXLL1 As Double = SumProduct(listArbX, listKnownX) + SumProduct(listArbY, listKnownY)
            Dim SumProductXLL2 As Double = SumProduct(listArbX, listKnownY) - SumProduct(listArbY, listKnownX)

            ' Least-squares fit on the centroid-reduced coordinates. ScaleA1 = Σ(x·X + y·Y) / Σ(x²
            ' + y²) and ScaleB1 = Σ(x·Y − y·X) / Σ(x² + y²). Example: arbitrary (E,N) points
            ' (0,0), (1,0), (0,1) against known (10,20), (10,22), (8,20) give ScaleA1 = 0, ScaleB1
            ' = 2, ShiftX = 10 and ShiftY = 20. If every arbitrary point coincides, numerator and
            ' divisor are both 0, so both values become NaN rather than raising an error.
            Dim _ScaleA1 As Double = SumProductXLL1 / xySumSquare
            Dim _ScaleB1 As Double = SumProductXLL2 / xySumSquare

            ' The shifts are chosen so that the arbitrary centroid maps exactly onto the known
            ' centroid.
            Dim ResultingParams As New TransformationParameters With {.ScaleA1 = _ScaleA1, _
                                                                      .ScaleB1 = _ScaleB1, _
                                                                      .ShiftX = SumKnownX - (_ScaleA1 * SumArbX) + (_ScaleB1 * SumArbY), _
                                                                      .ShiftY = SumKnownY - (_ScaleA1 * SumArbY) - (_ScaleB1 * SumArbX), _
                                                                      .ShiftZ = SumDifferenceZ}

            With ResultingParams
                ' The origins get elevation 0; only their easting and northing are used.
                .ArbOrigin = New LocalPosition With {.Northing = SumArbY, .Easting = SumArbX}
                .KnownOrigin = New LocalPosition With {.Northing = SumKnownY, .Easting = SumKnownX}
            End With

            Return ResultingParams

        End Function

        ''' <summary>
        ''' Each residual is known minus transformed. The unit-scale branch repeats
        ''' TransformArbitraryToKnown step for step, so change both together or the residuals will
        ''' stop matching the transformed positions.
        ''' </summary>
        Private Function CalculateResiduals(ByVal MatchPointPairs As List(Of HelmertPair), ByVal Parameters As TransformationParameters, Optional ByVal ForceScaleToOne As Boolean = False) As List(Of HelmertResidual)

            If ForceScaleToOne = False Then

                Dim AllResiduals As New List(Of HelmertResidual)

                For Each MPP In MatchPointPairs

                    Dim EachResidual As New HelmertResidual

                    With EachResidual
                        .InputPair = MPP
                        .ResidX = MPP.KnownPosition.Easting - (Parameters.ShiftX + (Parameters.ScaleA1 * MPP.ArbitraryPosition.Easting) - (Parameters.ScaleB1 * MPP.ArbitraryPosition.Northing))
                        .ResidY = MPP.KnownPosition.Northing - (Parameters.ShiftY + (MPP.ArbitraryPosition.Easting * Parameters.ScaleB1) + (MPP.ArbitraryPosition.Northing * Parameters.ScaleA1))
                        ' This is the same as known elevation − (arbitrary elevation + ShiftZ).
                        .ResidZ = (MPP.KnownPosition.Elevation - MPP.ArbitraryPosition.Elevation) - Parameters.ShiftZ
                    End With

                    AllResiduals.Add(EachResidual)

                Next

                Return AllResiduals

            Else

                Dim AllResiduals As New List(Of HelmertResidual)

                For Each MPP In MatchPointPairs

                    Dim ScalelessTransform As LocalPosition = New LocalPosition

                    ScalelessTransform.Northing = Parameters.ShiftY + MPP.ArbitraryPosition.Easting * Parameters.ScaleB1 + MPP.ArbitraryPosition.Northing * Parameters.ScaleA1
                    ScalelessTransform.Easting = Parameters.ShiftX + Parameters.ScaleA1 * MPP.ArbitraryPosition.Easting - Parameters.ScaleB1 * MPP.ArbitraryPosition.Northing
                    ScalelessTransform.Elevation = MPP.ArbitraryPosition.Elevation + Parameters.ShiftZ


                    Dim OriginOfKnownSystem As LocalPosition = Parameters.ArbOrigin
                    Dim ScalelessOrigin As LocalPosition = New LocalPosition

                    ScalelessOrigin.Northing = Parameters.ShiftY + OriginOfKnownSystem.Easting * Parameters.ScaleB1 + OriginOfKnownSystem.Northing * Parameters.ScaleA1
                    ScalelessOrigin.Easting = Parameters.ShiftX + Parameters.ScaleA1 * OriginOfKnownSystem.Easting - Parameters.ScaleB1 * OriginOfKnownSystem.Northing
                    ScalelessOrigin.Elevation = OriginOfKnownSystem.Elevation + Parameters.ShiftZ

                    'Now scale the images down to remove any scale
                    Dim ScaledTransform As LocalPosition = New LocalPosition
                    Dim ScaledOrigin As LocalPosition = New LocalPosition

                    ScaledTransform.Northing = ScalelessTransform.Northing / Parameters.ScaleFactor
                    ScaledTransform.Easting = ScalelessTransform.Easting / Parameters.ScaleFactor
                    ScaledTransform.Elevation = ScalelessTransform.Elevation

                    ScaledOrigin.Northing = ScalelessOrigin.Northing / Parameters.ScaleFactor
                    ScaledOrigin.Easting = ScalelessOrigin.Easting / Parameters.ScaleFactor
                    ScaledOrigin.Elevation = ScalelessOrigin.Elevation

                    Dim YOffset As Double = ScalelessOrigin.Northing - ScaledOrigin.Northing
                    Dim XOffset As Double = ScalelessOrigin.Easting - ScaledOrigin.Easting

                    Dim TransformedPosition As LocalPosition = New LocalPosition With {.Northing = ScaledTransform.Northing + YOffset, .Easting = ScaledTransform.Easting + XOffset, .Elevation = ScaledTransform.Elevation}

                    'We now have the data in a transformed system that has a scalefactor of 1
                    Dim Residual As New HelmertResidual

                    With Residual
                        .InputPair = MPP
                        .ResidY = MPP.KnownPosition.Northing - TransformedPosition.Northing
                        .ResidX = MPP.KnownPosition.Easting - TransformedPosition.Easting
                        .ResidZ = MPP.KnownPosition.Elevation - TransformedPosition.Elevation
                    End With

                    AllResiduals.Add(Residual)

                Next

                Return AllResiduals

            End If

        End Function


        Private Function SumSquare(ByVal ParamArray InputVals() As Double) As Double
            'Sums the squares from InputVals (eg: a^2 + b^2 + c^2 + ...)

            Dim sum As Double = 0

            For Each item As Double In InputVals
                sum = sum + (item ^ 2)
            Next

            Return sum

        End Function

        Private Function SumSquare(ByVal InputVals As List(Of Double)) As Double
            Return SumSquare(InputVals.ToArray)
        End Function

        Private Function SumProduct(ByVal List1 As List(Of Double), ByVal List2 As List(Of Double)) As Double
            'What it does, is that it takes the element in the same sequence (index) from both lists, multiplies them and adds to the sum
            'eg: a1 * b1 + a2 * b2 + ... an * bn

            If List1.Count <> List2.Count Then
                ' This is reached only with lists of unequal length. Calculate builds all four
                ' lists in one loop, so they always match there.
                Throw New NotImplementedException
            End If

            Dim Sum As Double = 0

            For i As Integer = 0 To List1.Count - 1
                sum += List1(i) * List2(i)
            Next

            Return sum
        End Function

#End Region


    End Class

    Public Class LocalPosition
        Public Property Epoch As DateTime
        Public Property Northing As Double
        Public Property Easting As Double
        Public Property Elevation As Double

        Public Sub New()
        End Sub

        ''' <summary>
        ''' The argument order is northing, easting, elevation, not easting first.
        ''' </summary>
        Public Sub New(ByVal northing As Double, ByVal easting As Double, ByVal elevation As Double)
            Me.Northing = northing
            Me.Easting = easting
            Me.Elevation = elevation
        End Sub

    End Class

End Namespace
