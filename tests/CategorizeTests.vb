' Each job of the library through New Categorize(), as a caller uses it, then the rules they rest on.
Public Class CategorizeTests

    ''' <summary>
    ''' xUnit builds a new instance of the test class for each test, so every test gets a fresh
    ''' Categorize here.
    ''' </summary>
    Private ReadOnly oCat As New Categorize()

    ' categorize with no rate, lAutoFlat off, and the other flags off unless named.
    Private Function Catg(nHeight As Decimal?, nLength As Decimal?, nThickness As Decimal?, nWeight As Decimal?, cMailClass As String, cForceCatg As String,
                          Optional nIrregular As Integer? = Nothing, Optional nPostCard As Integer? = Nothing, Optional lCMM As Boolean = False,
                          Optional lMarketing As Boolean = False, Optional lMachLtr As Boolean = False, Optional lSortAuto As Boolean = False) As String
        Return oCat.categorize(nHeight, nLength, nThickness, nWeight, cMailClass, "", nIrregular, nPostCard, lCMM, lMarketing, lMachLtr, lSortAuto, False, cForceCatg)
    End Function

    Private Function Q(strType As String, nHeight As Decimal?, nLength As Decimal?, nThickness As Decimal?, nWeight As Decimal?, Optional cMailClass As String = "",
                       Optional cMailRate As String = "", Optional nIrregular As Integer? = Nothing, Optional nPostCard As Integer? = Nothing,
                       Optional lMarketing As Boolean = False) As String
        ' Class and rate default to "", which qualifies treats as not given, so no class or rate
        ' rule applies unless a test names one.
        Return oCat.qualifies(strType, nHeight, nLength, nThickness, nWeight, cMailClass, cMailRate, nIrregular, nPostCard, lMarketing)
    End Function

    <Fact>
    Public Sub Categorize_SortsEnvelopeBoxAndOverweightPiece()
        Assert.Equal("AUTOMATED LETTER", Catg(4.125D, 9.5D, 0.1D, 1D, "FIRST", "L", lMachLtr:=True, lSortAuto:=True))
        Assert.Equal("MACHINABLE PARCEL", Catg(6D, 12D, 10D, 80D, "PSVC", "P"))
        Assert.Equal("1C PARCEL", Catg(6D, 12D, 10D, 80D, "FIRST", "P"))
        Assert.Equal("NONMAILABLE", Catg(6D, 12D, 10D, 1200D, "PSVC", "P"))
    End Sub

    <Fact>
    Public Sub CategorizeFriendly_NamesKnownAndKeepsUnknown()
        Assert.Equal("Ground Advantage Parcel", oCat.categorizeFriendly("1C PARCEL"))
        Assert.Equal("Odd Box", oCat.categorizeFriendly("Odd Box"))
    End Sub

    <Fact>
    Public Sub CategorySize_GroupsLetterFlatAndOutsideParcel()
        Assert.Equal("LETTER", oCat.categorySize(4.125D, 9.5D, 0.1D, 1D, "FIRST", "", Nothing, False))
        Assert.Equal("FLAT", oCat.categorySize(9D, 12D, 0.5D, 8D, "STD", "", Nothing, False))
        Assert.Equal("OUTSIDE PARCEL", oCat.categorySize(20D, 30D, 20D, 640D, "PSVC", "", Nothing, False))
        Assert.Equal("NONMAILABLE", oCat.categorySize(6D, 12D, 10D, 1200D, "PSVC", "", Nothing, False))
    End Sub

    <Fact>
    Public Sub MailpieceInfo_WritesCategoryAndOneRowPerType()
        Dim oDoc = XDocument.Parse(oCat.mailpiece_Info(4.125D, 9.5D, 0.1D, 1D, "FIRST", "", Nothing, Nothing, False, False, True, True, False, ""))
        Assert.Equal("AUTOMATED LETTER", oDoc.Root.@category)
        Assert.Equal("Automation Letter", oDoc.Root.@categoryFriendly)
        Assert.Equal("LETTER", oDoc.Root.@categorysize)
        Dim oRows = oDoc.Root.<piece_info>.ToDictionary(Function(e) e.<type>.Value, Function(e) e.<qualifies>.Value)
        Assert.Equal(37, oRows.Count)
        Assert.Equal("", oRows("LETTER"))
        Assert.NotEqual("", oRows("FLAT"))
    End Sub

    <Fact>
    Public Sub EscapeXMLchars_EscapesOnce()
        Assert.Equal("a &amp; &lt;b&gt; &quot;c&quot; &apos;d&apos;", oCat.escapeXMLchars("a & <b> ""c"" 'd'"))
        Assert.Equal("a &amp; b", oCat.escapeXMLchars("a &amp; b"))
    End Sub

    <Fact>
    Public Sub IsMailable_TrueFalseOrUnknown()
        ' Thickness 0.1 with sides 4.125 and 9.5 passes the thin-piece minimums, and FIRST takes
        ' the 130 in limit: 9.5 plus girth 8.45 gives 17.95, so girth is True, and a known weight
        ' makes the result True.
        Assert.True(oCat.isMailable(4.125D, 9.5D, 0.1D, 1D, Nothing, "FIRST", ""))
        ' A weight of 1200 fails the 1120 oz limit before girth is checked.
        Assert.False(oCat.isMailable(4.125D, 9.5D, 0.1D, 1200D, Nothing, "FIRST", ""))
        ' A missing thickness counts as 0, so the girth total 17 is under 108 but the piece has a
        ' zero side, and the unknown girth result passes straight through.
        Assert.Null(oCat.isMailable(4D, 9D, Nothing, Nothing, Nothing, "", ""))
    End Sub

    <Fact>
    Public Sub IsHighDensityParcel_ByWeightPerArea()
        ' Weight 400 is over 240; the smallest face, 6 by 6, is 36, and 400/36 is about 11.1, over
        ' 8000/1200 (about 6.67).
        Assert.True(oCat.isHighDensityParcel(6D, 8D, 6D, 400D))
        ' Every face is 144, and 400/144 is about 2.78, within the limit.
        Assert.False(oCat.isHighDensityParcel(12D, 12D, 12D, 400D))
        ' At 240 oz or less the density is never computed.
        Assert.False(oCat.isHighDensityParcel(6D, 8D, 6D, 200D))
    End Sub

    <Fact>
    Public Sub GirthSmallEnough_ByLimitAndByClass()
        ' Longest side 20 plus girth 40 is 60, under the default 108.
        Assert.True(oCat.GirthSmallEnough(10D, 20D, 10D))
        Assert.False(oCat.GirthSmallEnough(20D, 30D, 20D))
        ' A Nothing shape counts as non-rectangular, so the oversize piece gives Nothing instead
        ' of False.
        Assert.Null(oCat.GirthSmallEnough(20D, 30D, 20D, Nothing))
        ' Six arguments with strings select the class overload; FIRST raises the limit to 130, and
        ' 110 fits.
        Assert.True(oCat.GirthSmallEnough(20D, 30D, 20D, True, "FIRST", ""))
        ' STD with no rate matches neither the FIRST nor the blank-or-PSVC branch, so the plain
        ' 108 check fails.
        Assert.False(oCat.GirthSmallEnough(20D, 30D, 20D, True, "STD", ""))
    End Sub

    <Fact>
    Public Sub Qualifies_AnswersEmptyOrReason()
        Assert.Equal("", Q("LETTER", 4.125D, 9.5D, 0.1D, 1D, "FIRST"))
        Assert.Equal("Weight over 3.5 oz", Q("LETTER", 4.125D, 9.5D, 0.1D, 4D, "FIRST"))
        Assert.NotEqual("", Q("PARCEL OF SORTS", 4.125D, 9.5D, 0.1D, 1D))
    End Sub

    <Fact>
    Public Sub Qualifies_ClassWeightAndGirthLimits()
        Assert.Equal("Weight over 13 oz", Q("FIRST", 6D, 9D, 1D, 14D))
        Assert.Equal("Weight 16 oz or over", Q("STD", 6D, 9D, 1D, 16D))
        Assert.Equal("Weight over 240 oz", Q("BPM", 6D, 9D, 1D, 241D))
        ' With no class, REG counts as not Periodicals, so the 16 oz Marketing limit applies.
        Assert.Equal("Weight 16 oz or over", Q("REG", 6D, 9D, 1D, 16D))
        Assert.Equal("", Q("REG", 6D, 9D, 1D, 16D, "PER"))
        Assert.Equal("Weight over 1120 oz", Q("PSVC", 6D, 9D, 1D, 1121D))
        ' Longest side 30 plus girth 2*(20+20) gives 110, over 108; PARPOST below passes the same
        ' box at 130.
        Assert.Equal("Length plus girth over 108 in", Q("PSVC", 20D, 30D, 20D, 100D))
        Assert.Equal("", Q("PARPOST", 20D, 30D, 20D, 100D))
    End Sub

    <Fact>
    Public Sub Qualifies_PostcardLimits()
        Assert.Equal("", Q("POSTCARD", 4D, 6D, 0.01D, 0.5D, "FIRST"))
        Assert.Equal("Length over 6 in", Q("POSTCARD", 4D, 7D, 0.01D, 0.5D))
        Assert.Equal("Not First-Class", Q("DOUBLE POSTCARD", 4D, 6D, 0.01D, 0.5D, "STD"))
        ' 5/4.25 is about 1.18, under the 1.3 minimum.
        Assert.Equal("Aspect ratio not 1.3 to 2.5", Q("AUTOMATED POSTCARD", 4.25D, 5D, 0.01D, 0.5D))
    End Sub

    <Fact>
    Public Sub Qualifies_LetterLimits()
        Assert.Equal("Height over 6.125 in", Q("LETTER", 6.5D, 9.5D, 0.1D, 1D))
        Assert.Equal("Weight over 3.3 oz", Q("LETTER", 4D, 9D, 0.1D, 3.4D, "STD"))
        Assert.Equal("Not rectangular", Q("LETTER", 4D, 9D, 0.1D, 1D, nIrregular:=1))
        ' The piece first passes LETTER, then 6/5 = 1.2 fails the aspect test.
        Assert.Equal("Aspect ratio not 1.3 to 2.5", Q("MACHINABLE LETTER", 5D, 6D, 0.1D, 1D))
        Assert.Equal("Weight over 3.3 oz", Q("MACHINABLE LETTER", 4D, 9D, 0.1D, 3.4D, "FIRST"))
        ' AUTOMATED LETTER keeps the 3.5 oz limit that fails MACHINABLE LETTER on the line above.
        Assert.Equal("", Q("AUTOMATED LETTER", 4D, 9D, 0.1D, 3.4D, "FIRST"))
        ' Height 5 is over the postcard maximum of 4.25, so a card must be at least 0.009 in
        ' thick.
        Assert.Equal("Thickness under 0.009 in", Q("MACHINABLE LETTER", 5D, 9D, 0.008D, 1D, nPostCard:=1))
    End Sub

    <Fact>
    Public Sub Qualifies_FlatLimits()
        ' No side exceeds a letter maximum, so the piece is not flat-size.
        Assert.Equal("Not flat-size", Q("FLAT", 4D, 9D, 0.1D, 1D))
        Assert.Equal("Thickness over 0.75 in", Q("FLAT", 9D, 12D, 1D, 8D))
        Assert.Equal("Weight over 13 oz", Q("FLAT", 9D, 12D, 0.5D, 14D, "FIRST"))
        ' The PSVC class matches neither FIRST nor STD, so the BPM rate sets the 240 oz limit.
        Assert.Equal("Weight over 240 oz", Q("FLAT", 9D, 12D, 0.5D, 241D, "PSVC", "BPM"))
        ' PER has no weight test of its own here, so the only limit is 1120.
        Assert.Equal("", Q("FLAT", 9D, 12D, 0.5D, 241D, "PER"))
        Assert.Equal("Weight over 20 oz", Q("AUTOMATED FLAT", 9D, 12D, 0.5D, 21D))
        ' The base FLAT test passes because length 12 is over 11.5, then the 5 in minimum height
        ' fails.
        Assert.Equal("Height under 5 in", Q("AFSM 100 FLAT", 4D, 12D, 0.5D, 8D))
    End Sub

    <Fact>
    Public Sub Qualifies_ParcelLimits()
        Assert.Equal("", Q("MACHINABLE PARCEL", 6D, 12D, 10D, 80D))
        Assert.Equal("Weight under 6 oz", Q("MACHINABLE PARCEL", 6D, 12D, 10D, 5D))
        Assert.Equal("Not rectangular", Q("BARCODED MACHINABLE PARCEL", 6D, 12D, 10D, 80D, nIrregular:=1))
        Assert.Equal("High density", Q("MACHINABLE PARCEL", 6D, 8D, 6D, 400D))
        Assert.Equal("Weight over 400 oz", Q("MACHINABLE PARCEL", 10D, 20D, 10D, 401D))
        ' Under 6 oz misses a machinable minimum, so a rectangular piece still counts as
        ' irregular.
        Assert.Equal("", Q("IRREGULAR PARCEL", 6D, 12D, 10D, 5D))
        Assert.Equal("Machinable, not irregular", Q("IRREGULAR PARCEL", 6D, 12D, 10D, 80D))
        Assert.Equal("Length over 27 in", Q("IRREGULAR PARCEL", 6D, 30D, 10D, 80D))
        Assert.Equal("Within machinable limits", Q("OUTSIDE PARCEL", 6D, 12D, 10D, 80D))
        ' High density removes the piece from the machinable range, and 8 plus girth 24 is well
        ' under 130.
        Assert.Equal("", Q("OUTSIDE PARCEL", 6D, 8D, 6D, 400D))
        Assert.Equal("Length plus girth over 130 in", Q("OUTSIDE PARCEL", 30D, 60D, 30D, 400D))
        ' PALLETIZATION returns before the density and irregular tests.
        Assert.Equal("", Q("PALLETIZATION", 6D, 12D, 10D, 80D))
        Assert.Equal("Weight over 400 oz", Q("PALLETIZATION", 6D, 12D, 10D, 500D))
        ' Thickness 0.1 at height 3, under 3.5, makes isMailable False.
        Assert.Equal("Not mailable", Q("PALLETIZATION", 3D, 4D, 0.1D, 1D))
    End Sub

    <Fact>
    Public Sub Qualifies_MarketingAndPeriodicalsOnlyTypes()
        Assert.Equal("", Q("MARKETING PARCEL", 6D, 9D, 1D, 8D, "STD"))
        Assert.Equal("Not Marketing", Q("MARKETING PARCEL", 6D, 9D, 1D, 8D, "FIRST"))
        ' fnSides allows any height, but a piece at most 0.25 thick needs 3.5 in.
        Assert.Equal("Height under 3.5 in", Q("MARKETING PARCEL", 3D, 9D, 0.2D, 8D, "STD"))
        ' The Marketing pre-check rejects 16 oz before the call is passed on to MACHINABLE PARCEL.
        Assert.Equal("Weight 16 oz or over", Q("MACHINABLE MARKETING PARCEL", 6D, 9D, 1D, 16D, "STD"))
        Assert.Equal("", Q("PER ALTERNATIVE AUTO FLAT", 9D, 12D, 1D, 8D, "PER"))
        Assert.Equal("Not Periodicals", Q("PER ALTERNATIVE AUTO FLAT", 9D, 12D, 1D, 8D, "STD"))
        Assert.Equal("Not Marketing", Q("ENHANCED CARRIER ROUTE", 9D, 12D, 0.5D, 8D, "FIRST"))
        Assert.Equal("Length over 15 in", Q("CMM", 5D, 16D, 0.2D, 2D, "STD"))
    End Sub

    <Fact>
    Public Sub Qualifies_CarrierRouteByShapeAndRate()
        Assert.Equal("", Q("CARRIER ROUTE", 4D, 9D, 0.1D, 1D))
        Assert.NotEqual("", Q("CARRIER ROUTE", 4D, 9D, 0.1D, 1D, "", "PARPOST"))
        ' Thickness 1 fails LETTER (over 0.25) and FLAT (over 0.75), and with lMarketing off the
        ' Marketing parcel test is never tried.
        Assert.NotEqual("", Q("CARRIER ROUTE", 6D, 9D, 1D, 8D, "STD"))
        ' The same box passes here because lMarketing lets MARKETING PARCEL qualify it.
        Assert.Equal("", Q("ENHANCED CARRIER ROUTE", 6D, 9D, 1D, 8D, "STD", lMarketing:=True))
    End Sub

    <Fact>
    Public Sub Categorize_RelabelsFirstClassParcelsAndPeriodicalLetters()
        Assert.Equal("IRREGULAR PARCEL", Catg(6D, 12D, 10D, 80D, "PSVC", "", nIrregular:=1))
        Assert.Equal("1C IRREGULAR PARCEL", Catg(6D, 12D, 10D, 80D, "FIRST", "", nIrregular:=1))
        Assert.Equal("PER NONAUTOMATION LETTER", Catg(4D, 9D, 0.1D, 1D, "PER", "L", lMachLtr:=True))
        Assert.Equal("AUTOMATED LETTER", Catg(4D, 9D, 0.1D, 1D, "PER", "L", lMachLtr:=True, lSortAuto:=True))
    End Sub

    <Fact>
    Public Sub Categorize_PostcardsAndDoublePostcards()
        Assert.Equal("POSTCARD", Catg(4D, 6D, 0.01D, 0.5D, "FIRST", "", nPostCard:=1))
        Assert.Equal("DOUBLE POSTCARD", Catg(4D, 6D, 0.01D, 1D, "FIRST", "", nPostCard:=2))
        Assert.Equal("NONMACHINABLE LETTER", Catg(5D, 9D, 0.01D, 1D, "FIRST", "", nPostCard:=1))
    End Sub

    <Fact>
    Public Sub Categorize_CmmOnlyWithLCmm()
        Assert.Equal("CMM", Catg(5D, 8D, 0.2D, 2D, "STD", "", nIrregular:=1, lCMM:=True))
        Assert.Equal("NONMAILABLE", Catg(5D, 8D, 0.2D, 4D, "STD", "", lCMM:=True))
        Assert.Equal("CMM", oCat.categorySize(5D, 8D, 0.2D, 2D, "STD", "", 1, True))
    End Sub

    <Fact>
    Public Sub Categorize_MarketingParcelsWithLMarketing()
        Assert.Equal("MACHINABLE MARKETING PARCEL", Catg(6D, 10D, 2D, 10D, "STD", "", lMarketing:=True))
        Assert.Equal("IRREGULAR MARKETING PARCEL", Catg(6D, 10D, 2D, 4D, "STD", "", lMarketing:=True))
    End Sub

    <Fact>
    Public Sub Categorize_ForcedFlatFallsBackToPeriodicalAlternative()
        Assert.Equal("PER ALTERNATIVE AUTO FLAT", Catg(9D, 12D, 1D, 8D, "PER", "F"))
        Assert.Equal("MACHINABLE PARCEL", Catg(9D, 12D, 1D, 8D, "PER", ""))
    End Sub

    <Fact>
    Public Sub Categorize_ForgivesHarmlessMistakes()
        ' A zero or negative measure counts as missing, and a missing one fails no test.
        Assert.Equal("AUTOMATED LETTER", Catg(4.125D, 9.5D, 0D, -1D, "FIRST", "L", lMachLtr:=True, lSortAuto:=True))
        ' Zero and negative values become Nothing, every lifted comparison on them yields Nothing,
        ' which If treats as not failing, and the density test gives Nothing for the missing
        ' weight.
        Assert.Equal("", Q("MACHINABLE PARCEL", 0D, 12D, -10D, 0D))
        Assert.Equal("1C PARCEL", Catg(6D, 12D, 10D, 80D, " first ", "P"))
        ' The class is trimmed and uppercased to FIRST before any comparison.
        Assert.Equal("", Q("POSTCARD", 4D, 6D, 0.01D, 0.5D, " first "))
        ' The rate trims to BPM, and with no class the FLAT weight limit becomes 240.
        Assert.Equal("Weight over 240 oz", Q("FLAT", 9D, 12D, 0.5D, 241D, "", " bpm "))
        Assert.Equal("PER ALTERNATIVE AUTO FLAT", Catg(9D, 12D, 1D, 8D, "PER", " f "))
        Assert.Equal("AUTOMATED LETTER", Catg(4.125D, 9.5D, 0.1D, 1D, "FIRST", Nothing, lMachLtr:=True, lSortAuto:=True))
    End Sub

End Class
