Imports SolleVo.Objects
Imports SolleVo.Utilities
Imports SolleVo.Constants
Imports System.Data.SqlClient

Partial Public Class Categorize

    ''' <summary>
    ''' The greatest density assumed, in ounces per cubic inch, when a piece has no weight.
    ''' </summary>
    Friend Const cnMax_Density As Decimal = 13.121433900820895732978900524D

    ''' <summary>
    ''' Returns "" when the piece qualifies for strType, and otherwise a short reason naming the
    ''' limit that failed. Measures are in inches and ounces, and a missing one never fails a test.
    ''' </summary>
    Public Function qualifies(ByVal strType As String, ByVal nHeight As Decimal?, ByVal nLength As Decimal?, ByVal nThickness As Decimal?, ByVal nWeight As Decimal?, ByVal cMailClass As String, ByVal cMailRate As String, ByVal nIrregular As Integer?, ByVal nPostCard As Integer?, ByVal lMarketing As Boolean) As String

        Dim sRet As String

        ' Raw values are cleaned as isMailable does, so a nonpositive measure gives Nothing in the
        ' lifted comparisons below, and an If treats that as not failing.
        If nHeight <= 0 Then nHeight = Nothing
        If nLength <= 0 Then nLength = Nothing
        If nThickness <= 0 Then nThickness = Nothing
        If nWeight <= 0 Then nWeight = Nothing
        If nIrregular < 0 Then nIrregular = Nothing
        If Not String.IsNullOrEmpty(cMailClass) Then cMailClass = cMailClass.Trim.ToUpper
        If Not String.IsNullOrEmpty(cMailRate) Then cMailRate = cMailRate.Trim.ToUpper

        ' Another type's test on the same piece, for the types built on it.
        Dim fnQualifies = Function(sType As String) qualifies(sType, nHeight, nLength, nThickness, nWeight, cMailClass, cMailRate, nIrregular, Nothing, False)

        ' Names the first side outside its range (limits inclusive), or gives "".
        Dim fnSides = Function(nMinH As Decimal, nMaxH As Decimal, nMinL As Decimal, nMaxL As Decimal, nMinT As Decimal, nMaxT As Decimal) As String
                          If nHeight < nMinH Then Return "Height under " & nMinH & " in"
                          If nHeight > nMaxH Then Return "Height over " & nMaxH & " in"
                          If nLength < nMinL Then Return "Length under " & nMinL & " in"
                          If nLength > nMaxL Then Return "Length over " & nMaxL & " in"
                          If nThickness < nMinT Then Return "Thickness under " & nMinT & " in"
                          If nThickness > nMaxT Then Return "Thickness over " & nMaxT & " in"
                          Return ""
                      End Function

        ' The Marketing types: a class, when given, must be STD, and the weight under 16 oz.
        Select Case strType
            Case "MARKETING PARCEL", "MACHINABLE MARKETING PARCEL", "IRREGULAR MARKETING PARCEL", "ENHANCED CARRIER ROUTE", "CMM"
                If Not String.IsNullOrEmpty(cMailClass) AndAlso cMailClass <> "STD" Then Return "Not Marketing"
                If nWeight >= 16 Then Return "Weight 16 oz or over"
        End Select

        Select Case strType
            Case "MAILABLE"
                If isMailable(nHeight, nLength, nThickness, nWeight, nIrregular, cMailClass, cMailRate) = False Then Return "Not mailable"

            Case "FIRST", "PER", "CLASS", "AG", "STD", "PSLW", "REG", "NONPROF", "PSVC", "MEDIA", "LIBRARY", "BPM", "PARPOST"
                ' Weight and overall size only: the class's or rate's weight limit and its
                ' maximum length plus girth.
                Dim nMaxWeight As Decimal = 1120, nMaxGirth As Decimal = 108, lUnder16 As Boolean = False
                Select Case strType
                    Case "FIRST" : nMaxWeight = 13 : nMaxGirth = 130
                    Case "STD", "PSLW" : lUnder16 = True
                    Case "REG", "NONPROF" : lUnder16 = (cMailClass <> "PER")
                    Case "BPM" : nMaxWeight = 240
                    Case "PARPOST" : nMaxGirth = 130
                End Select
                If lUnder16 AndAlso nWeight >= 16 Then Return "Weight 16 oz or over"
                If nWeight > nMaxWeight Then Return "Weight over " & nMaxWeight & " oz"
                If GirthSmallEnough(nHeight, nLength, nThickness, True, nMaxGirth) = False Then Return "Length plus girth over " & nMaxGirth & " in"

            Case "POSTCARD", "DOUBLE POSTCARD", "AUTOMATED POSTCARD", "AUTOMATED DOUBLE POSTCARD"
                If nIrregular > 0 Then Return "Not rectangular"
                If Not String.IsNullOrEmpty(cMailClass) AndAlso cMailClass <> "FIRST" Then Return "Not First-Class"
                sRet = fnSides(3.5D, 4.25D, 5D, 6D, 0.007D, 0.016D)
                If sRet <> "" Then Return sRet
                If strType.StartsWith("AUTOMATED") AndAlso (nLength / nHeight < 1.3 OrElse nLength / nHeight > 2.5) Then Return "Aspect ratio not 1.3 to 2.5"

            Case "LETTER"
                If nIrregular > 0 Then Return "Not rectangular"
                sRet = fnSides(3.5D, 6.125D, 5D, 11.5D, 0.007D, 0.25D)
                If sRet <> "" Then Return sRet
                If String.IsNullOrEmpty(cMailClass) OrElse cMailClass = "FIRST" Then
                    If nWeight > 3.5 Then Return "Weight over 3.5 oz"
                ElseIf nWeight > 3.3 Then
                    Return "Weight over 3.3 oz"
                End If

            Case "MACHINABLE LETTER", "AUTOMATED LETTER"
                ' AUTOMATED LETTER keeps the weight limit of LETTER.
                sRet = fnQualifies("LETTER")
                If sRet <> "" Then Return sRet
                If nLength / nHeight < 1.3 OrElse nLength / nHeight > 2.5 Then Return "Aspect ratio not 1.3 to 2.5"
                If strType = "MACHINABLE LETTER" AndAlso nWeight > 3.3 Then Return "Weight over 3.3 oz"
                ' A card larger than a postcard must be at least 0.009 in thick.
                If (nPostCard = 1 OrElse nPostCard = 2) AndAlso (nHeight > 4.25 OrElse nLength > 6) AndAlso nThickness < 0.009 Then Return "Thickness under 0.009 in"

            Case "FLAT", "PER ALTERNATIVE AUTO FLAT"
                If strType <> "FLAT" AndAlso Not String.IsNullOrEmpty(cMailClass) AndAlso cMailClass <> "PER" Then Return "Not Periodicals"
                If nIrregular > 0 Then Return "Not rectangular"
                If Not (nHeight > 6.125 OrElse nLength > 11.5 OrElse nThickness > 0.25) Then Return "Not flat-size"
                If strType <> "FLAT" Then
                    sRet = fnSides(4D, 12D, 4D, 15.75D, 0.009D, 1.25D)
                    If sRet <> "" Then Return sRet
                    If nWeight > 96 Then Return "Weight over 96 oz"
                    Return ""
                End If
                sRet = fnSides(0D, 12D, 0D, 15D, 0D, 0.75D)
                If sRet <> "" Then Return sRet
                ' The weight limit is that of class FIRST or STD, or of rate BPM; a flat's size
                ' is always within their length plus girth.
                If cMailClass = "FIRST" OrElse cMailClass = "STD" Then Return fnQualifies(cMailClass)
                If cMailRate = "BPM" Then Return fnQualifies("BPM")
                If nWeight > 1120 Then Return "Weight over 1120 oz"

            Case "AUTOMATED FLAT", "AFSM 100 FLAT"
                sRet = fnQualifies("FLAT")
                If sRet <> "" Then Return sRet
                sRet = fnSides(5D, 12D, 6D, 15D, 0.009D, 0.75D)
                If sRet <> "" Then Return sRet
                If nWeight > 20 Then Return "Weight over 20 oz"

            Case "MACHINABLE PARCEL", "BARCODED MACHINABLE PARCEL"
                If nIrregular > 0 Then Return "Not rectangular"
                sRet = fnSides(3D, 17D, 6D, 27D, 0.25D, 17D)
                If sRet <> "" Then Return sRet
                If nWeight < 6 Then Return "Weight under 6 oz"
                If nWeight > 400 Then Return "Weight over 400 oz"
                If isHighDensityParcel(nHeight, nLength, nThickness, nWeight) = True Then Return "High density"

            Case "IRREGULAR PARCEL", "PALLETIZATION"
                If strType = "PALLETIZATION" AndAlso isMailable(nHeight, nLength, nThickness, nWeight, nIrregular, cMailClass, cMailRate) = False Then Return "Not mailable"
                ' Within the machinable maximums.
                sRet = fnSides(0D, 17D, 0D, 27D, 0D, 17D)
                If sRet <> "" Then Return sRet
                If nWeight > 400 Then Return "Weight over 400 oz"
                If strType = "PALLETIZATION" Then Return ""
                If isHighDensityParcel(nHeight, nLength, nThickness, nWeight) = True Then Return "High density"
                ' Irregular: not rectangular, or under a machinable minimum.
                If nIrregular.GetValueOrDefault <= 0 AndAlso nWeight >= 6 AndAlso nHeight >= 3 AndAlso nLength >= 6 AndAlso nThickness >= 0.25 Then Return "Machinable, not irregular"

            Case "OUTSIDE PARCEL"
                If nHeight <= 17 AndAlso nLength <= 27 AndAlso nThickness <= 17 AndAlso nWeight <= 400 AndAlso isHighDensityParcel(nHeight, nLength, nThickness, nWeight) = False Then Return "Within machinable limits"
                If nWeight > 1120 Then Return "Weight over 1120 oz"
                If GirthSmallEnough(nHeight, nLength, nThickness, True, 130) = False Then Return "Length plus girth over 130 in"

            Case "MARKETING PARCEL"
                sRet = fnSides(0D, 9D, 0D, 12D, 0.009D, 2D)
                If sRet <> "" Then Return sRet
                ' A piece up to 0.25 in thick must be at least 3.5 x 5 in.
                If nThickness <= 0.25 AndAlso nHeight < 3.5 Then Return "Height under 3.5 in"
                If nThickness <= 0.25 AndAlso nLength < 5 Then Return "Length under 5 in"

            Case "MACHINABLE MARKETING PARCEL", "IRREGULAR MARKETING PARCEL"
                Return fnQualifies(strType.Replace(" MARKETING", ""))

            Case "CMM"
                ' Any shape, so nIrregular is not tested.
                sRet = fnSides(3.5D, 12D, 5D, 15D, 0.007D, 0.75D)
                If sRet <> "" Then Return sRet
                If nWeight > 3.3 Then Return "Weight over 3.3 oz"

            Case "CARRIER ROUTE", "ENHANCED CARRIER ROUTE"
                Select Case cMailRate
                    Case "PARPOST", "MEDIA", "LIBRARY", "PSLW"
                        Return "Rate " & cMailRate & " not carrier route"
                End Select
                If fnQualifies("LETTER") = "" OrElse fnQualifies("FLAT") = "" Then Return ""
                If lMarketing AndAlso fnQualifies("MARKETING PARCEL") = "" Then Return ""
                Return "Not letter or flat" & If(lMarketing, " or marketing parcel", "")

            Case Else
                Return "Unknown type " & strType
        End Select

        Return ""

    End Function

End Class
