Partial Public Class Categorize


#Region "Shape Functions"

    Public Function isMailable(ByVal nHeight As Decimal?, ByVal nLength As Decimal?, ByVal nThickness As Decimal?, ByVal nWeight As Decimal?, ByVal nIrregular As Integer?, ByVal cMailClass As String, ByVal cMailRate As String) As Boolean?
        Dim bGirth As Boolean?
        Dim bIsRectangular As Boolean = True

        ' A nonpositive value becomes Nothing so that later lifted comparisons yield Nothing. An
        ' If treats that as False, so a missing measure never fails a check below.
        If nHeight <= 0 Then nHeight = Nothing
        If nLength <= 0 Then nLength = Nothing
        If nThickness <= 0 Then nThickness = Nothing
        If nWeight <= 0 Then nWeight = Nothing
        If nIrregular < 0 Then nIrregular = Nothing

        If nThickness > 0 AndAlso nThickness < 0.007 OrElse
           nHeight > 0 AndAlso nHeight < 0.007 OrElse
           nLength > 0 AndAlso nLength < 0.007 Then
            Return False 'malformed size data
        End If
        If nThickness > 0 AndAlso nThickness <= 0.25 Then
            If Not bIsRectangular Then
                Return False 'assume too thick
            ElseIf (nHeight > 0 AndAlso nHeight < 3.5) OrElse (nLength > 0 AndAlso nLength < 5) Then
                Return False 'assume too thick
            End If
        End If
        If nWeight > 1120 Then Return False 'too heavy irrespective of size

        bGirth = GirthSmallEnough(nHeight, nLength, nThickness, bIsRectangular, cMailClass, cMailRate)
        If Not bGirth.HasValue Then
            Return Nothing
        ElseIf Not bGirth.Value Then
            Return False 'too large irrespective of weight
        Else
            If Not nWeight.HasValue OrElse nWeight <= 0 Then
                ' Any missing side makes the product Nothing, so the Else branch runs and the
                ' result is unknown. Example: 4*4*4*13.12 is about 840, which is within 1120, so
                ' this returns True.
                If nHeight * nLength * nThickness * cnMax_Density <= 1120 Then
                    Return True 'assume small enough
                Else
                    Return Nothing 'unknown
                End If
            Else
                Return True 'weight and girth are ok and assume small enough
            End If

        End If
    End Function

    Public Function isHighDensityParcel(ByVal nHeight As Decimal?, ByVal nLength As Decimal?, ByVal nThickness As Decimal?, ByVal nWeight As Decimal?) As Boolean?

        If Not nWeight.HasValue OrElse nWeight <= 0 Then Return Nothing 'didn't try to insure real weight

        'NLADC: 18 OZ to 70 LBS
        'PAR POST: up to 15lbs
        'First Class Flat and SP is up to 5lbs (Destination Facility (DF) and Origin Sectional Center Facility (OSCF))
        If nWeight > 240 Then
            If nHeight <= 0 Then nHeight = Nothing
            If nLength <= 0 Then nLength = Nothing
            If nThickness <= 0 Then nThickness = Nothing

            'enhanced density, 6.67 ounces/inch (8000/1200), refined maximum
            Return (nLength * nHeight > 0 AndAlso nWeight / (nLength * nHeight) > 8000 / 1200) OrElse
                   (nLength * nThickness > 0 AndAlso nWeight / (nLength * nThickness) > 8000 / 1200) OrElse
                   (nHeight * nThickness > 0 AndAlso nWeight / (nHeight * nThickness) > 8000 / 1200)

        Else
            Return False 'didn't make the weight grade for sure on being a high density parcel
        End If

    End Function

    Public Function GirthSmallEnough(ByVal nHeight As Decimal?, ByVal nLength As Decimal?, ByVal nThickness As Decimal?,
                                     ByVal bRectangular As Boolean?, ByVal cMailClass As String, ByVal cMailRate As String) As Boolean?

        If cMailRate = "PARPOST" OrElse cMailClass = "FIRST" Then
            Return GirthSmallEnough(nHeight, nLength, nThickness, bRectangular, 130) 'a bit more liberal Max Girth of 130in for parcel post or First Class
        ElseIf String.IsNullOrEmpty(cMailRate) AndAlso (String.IsNullOrEmpty(cMailClass) OrElse cMailClass = "PSVC") OrElse String.IsNullOrEmpty(cMailClass) AndAlso (String.IsNullOrEmpty(cMailRate) OrElse cMailRate = "REG") Then
            Dim bGirth As Boolean? = GirthSmallEnough(nHeight, nLength, nThickness, bRectangular, 108)
            If Not bGirth.HasValue OrElse bGirth.Value Then
                Return bGirth
            Else
                Dim bGirth130 As Boolean? = GirthSmallEnough(nHeight, nLength, nThickness, bRectangular, 130)
                ' This returns False only when the piece also fails at 130. If it passes at 130,
                ' or the answer is unknown, control falls off the end and the function returns
                ' Nothing.
                If bGirth130 = False Then Return bGirth130
            End If
        Else
            'PS/Regular/PM/Express: check measurements for a max girth of 108in
            Return GirthSmallEnough(nHeight, nLength, nThickness, bRectangular) 'maximum girth = 108in
        End If
    End Function


    Public Function GirthSmallEnough(ByVal nHeight As Decimal?, ByVal nLength As Decimal?, ByVal nThickness As Decimal?,
                                     Optional ByVal bRectangular As Boolean? = True, Optional ByVal nMaxGirth As Decimal = 108) As Boolean?
        Dim nGreatestSide As Decimal, nGirth As Decimal

        ' Missing or nonpositive sides count as 0.
        If Not nHeight.HasValue OrElse nHeight <= 0 Then nHeight = 0
        If Not nLength.HasValue OrElse nLength <= 0 Then nLength = 0
        If Not nThickness.HasValue OrElse nThickness <= 0 Then nThickness = 0

        ' A single side at or over the limit fails before girth is computed.
        If nLength >= nMaxGirth OrElse
           nHeight >= nMaxGirth OrElse
           nThickness >= nMaxGirth Then Return False

        'extract size data from measurements
        nGreatestSide = nLength
        ' The longest side counts as length, and girth is twice the sum of the other two. Example:
        ' for 20x10x5, length is 20, girth is 30, and the total is 50.
        nGirth = 2 * (nHeight + nThickness)
        If nHeight > nGreatestSide Then nGreatestSide = nHeight : nGirth = 2 * (nLength + nThickness)
        If nThickness > nGreatestSide Then nGreatestSide = nThickness : nGirth = 2 * (nHeight + nLength)

        'determine whether piece is sufficiently small
        If nGirth + nGreatestSide > nMaxGirth Then
            ' A Nothing shape counts as non-rectangular here, so an oversize piece of unknown
            ' shape gives Nothing rather than False.
            If Not bRectangular.GetValueOrDefault() Then
                Return Nothing 'insufficient info to rule out because triangular packages allow for a slightly larger size
            Else
                Return False 'definitely too big
            End If
        ElseIf nGirth + nGreatestSide < nMaxGirth Then
            ' With any side zero, a piece under the limit still falls through to the end and
            ' returns Nothing.
            If Not (nHeight = 0 OrElse nLength = 0 OrElse nThickness = 0) Then
                Return True 'presume a rectangular package is present, otherwise the Nothing case below
            End If
        Else
            ' The total equals the limit exactly.
            If Not (nHeight = 0 OrElse nLength = 0 OrElse nThickness = 0) Then
                Return True 'presume rectangular package.  Note: definitely too big was caught above.
            ElseIf Not bRectangular.GetValueOrDefault() Then
                Return Nothing 'lacking knowledge, assume triangular packages allow for a slightly larger size
            Else
                Return False 'assume that a package with too small of length, width, and height never gets that large
            End If
        End If
    End Function

    Public Function Iif(Expression As Boolean, TruePart As String, FalsePart As String) As String
        If Expression Then Return TruePart Else Return FalsePart
    End Function

    Public Function Iif(Expression As Boolean, TruePart As Double, FalsePart As Double) As Double
        If Expression Then Return TruePart Else Return FalsePart
    End Function

    Public Function Iif(Expression As Boolean, TruePart As Boolean, FalsePart As Boolean) As Boolean
        If Expression Then Return TruePart Else Return FalsePart
    End Function

    Public Function NullIf(IsNull As Boolean, Value As Boolean) As Boolean?
        If IsNull Then Return Nothing Else Return Value
    End Function

#End Region

End Class
