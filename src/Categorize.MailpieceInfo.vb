' Reports how a mailpiece's dimensions, weight, class and rate classify against postal mail
' categories, as an XML fragment. mailpiece_Info gets an overall category from categorize and a
' size group from categorySize, then calls qualifies once per named type and wraps each answer
' with mailpiece_Info_Row. A qualifies result is read as an empty string when the piece meets a
' type and as non-empty text otherwise, which is how categorySize walks its checks from CMM down
' to parcel sizes. escapeXMLchars escapes every value placed into the markup.
Partial Public Class Categorize

    ''' <summary>
    ''' Returns one categorize element whose attributes hold the category, its friendly form and the
    ''' size group, and whose children are piece_info rows in a fixed order. nIrregular is forwarded
    ''' to every check, while lMarketing, lMachLtr, lSortAuto, lAutoFlat and cForceCatg reach only
    ''' categorize, and nPostCard reaches only categorize and the two letter rows.
    ''' </summary>
    Public Function mailpiece_Info(ByVal nHeight As Decimal?, ByVal nLength As Decimal?, ByVal nThickness As Decimal?, ByVal nWeight As Decimal?, ByVal cMailClass As String, ByVal cMailRate As String, ByVal nIrregular As Integer?, ByVal nPostCard As Integer?, ByVal lCMM As Boolean, ByVal lMarketing As Boolean, ByVal lMachLtr As Boolean, ByVal lSortAuto As Boolean, ByVal lAutoFlat As Boolean, ByVal cForceCatg As String) As String

        Dim sRet As String = ""
        Dim sCategory As String = Me.categorize(nHeight, nLength, nThickness, nWeight, cMailClass, cMailRate, nIrregular, nPostCard, lCMM, lMarketing, lMachLtr, lSortAuto, lAutoFlat, cForceCatg)
        Dim sSize As String = Me.categorySize(nHeight, nLength, nThickness, nWeight, cMailClass, cMailRate, nIrregular, lCMM)

        ' Each attribute value goes through escapeXMLchars so that a quote or ampersand in a
        ' category name cannot break the opening tag's quoting.
        sRet &= "<categorize category=""" & escapeXMLchars(sCategory) & """ categoryFriendly=""" & escapeXMLchars(Me.categorizeFriendly(sCategory)) & """ categorysize=""" & escapeXMLchars(sSize) & """>" & vbCrLf

        ' Most rows pass Nothing as the ninth argument and False as the tenth, and the row label
        ' is also the type name given to qualifies.
        sRet &= mailpiece_Info_Row("MAILABLE", qualifies("MAILABLE", nHeight, nLength, nThickness, nWeight, cMailClass, cMailRate, nIrregular, Nothing, False))
        sRet &= mailpiece_Info_Row("FIRST", qualifies("FIRST", nHeight, nLength, nThickness, nWeight, cMailClass, cMailRate, nIrregular, Nothing, False))
        sRet &= mailpiece_Info_Row("PER", qualifies("PER", nHeight, nLength, nThickness, nWeight, cMailClass, cMailRate, nIrregular, Nothing, False))
        sRet &= mailpiece_Info_Row("STD", qualifies("STD", nHeight, nLength, nThickness, nWeight, cMailClass, cMailRate, nIrregular, Nothing, False))
        sRet &= mailpiece_Info_Row("PSVC", qualifies("PSVC", nHeight, nLength, nThickness, nWeight, cMailClass, cMailRate, nIrregular, Nothing, False))
        sRet &= mailpiece_Info_Row("REG", qualifies("REG", nHeight, nLength, nThickness, nWeight, cMailClass, cMailRate, nIrregular, Nothing, False))
        sRet &= mailpiece_Info_Row("NONPROF", qualifies("NONPROF", nHeight, nLength, nThickness, nWeight, cMailClass, cMailRate, nIrregular, Nothing, False))
        sRet &= mailpiece_Info_Row("CLASS", qualifies("CLASS", nHeight, nLength, nThickness, nWeight, cMailClass, cMailRate, nIrregular, Nothing, False))
        sRet &= mailpiece_Info_Row("AG", qualifies("AG", nHeight, nLength, nThickness, nWeight, cMailClass, cMailRate, nIrregular, Nothing, False))
        sRet &= mailpiece_Info_Row("BPM", qualifies("BPM", nHeight, nLength, nThickness, nWeight, cMailClass, cMailRate, nIrregular, Nothing, False))
        sRet &= mailpiece_Info_Row("MEDIA", qualifies("MEDIA", nHeight, nLength, nThickness, nWeight, cMailClass, cMailRate, nIrregular, Nothing, False))
        sRet &= mailpiece_Info_Row("LIBRARY", qualifies("LIBRARY", nHeight, nLength, nThickness, nWeight, cMailClass, cMailRate, nIrregular, Nothing, False))
        sRet &= mailpiece_Info_Row("PARPOST", qualifies("PARPOST", nHeight, nLength, nThickness, nWeight, cMailClass, cMailRate, nIrregular, Nothing, False))
        sRet &= mailpiece_Info_Row("PSLW", qualifies("PSLW", nHeight, nLength, nThickness, nWeight, cMailClass, cMailRate, nIrregular, Nothing, False))
        sRet &= mailpiece_Info_Row("POSTCARD", qualifies("POSTCARD", nHeight, nLength, nThickness, nWeight, cMailClass, cMailRate, nIrregular, Nothing, False))
        sRet &= mailpiece_Info_Row("DOUBLE POSTCARD", qualifies("DOUBLE POSTCARD", nHeight, nLength, nThickness, nWeight, cMailClass, cMailRate, nIrregular, Nothing, False))
        sRet &= mailpiece_Info_Row("AUTOMATED POSTCARD", qualifies("AUTOMATED POSTCARD", nHeight, nLength, nThickness, nWeight, cMailClass, cMailRate, nIrregular, Nothing, False))
        sRet &= mailpiece_Info_Row("AUTOMATED DOUBLE POSTCARD", qualifies("AUTOMATED DOUBLE POSTCARD", nHeight, nLength, nThickness, nWeight, cMailClass, cMailRate, nIrregular, Nothing, False))
        ' This row and the MACHINABLE LETTER row are the only ones that pass the caller's
        ' nPostCard into qualifies.
        sRet &= mailpiece_Info_Row("AUTOMATED LETTER", qualifies("AUTOMATED LETTER", nHeight, nLength, nThickness, nWeight, cMailClass, cMailRate, nIrregular, nPostCard, False))
        sRet &= mailpiece_Info_Row("AUTOMATED FLAT", qualifies("AUTOMATED FLAT", nHeight, nLength, nThickness, nWeight, cMailClass, cMailRate, nIrregular, Nothing, False))
        sRet &= mailpiece_Info_Row("AFSM 100 FLAT", qualifies("AFSM 100 FLAT", nHeight, nLength, nThickness, nWeight, cMailClass, cMailRate, nIrregular, Nothing, False))
        sRet &= mailpiece_Info_Row("PER ALTERNATIVE AUTO FLAT", qualifies("PER ALTERNATIVE AUTO FLAT", nHeight, nLength, nThickness, nWeight, cMailClass, cMailRate, nIrregular, Nothing, False))
        sRet &= mailpiece_Info_Row("LETTER", qualifies("LETTER", nHeight, nLength, nThickness, nWeight, cMailClass, cMailRate, nIrregular, Nothing, False))
        sRet &= mailpiece_Info_Row("FLAT", qualifies("FLAT", nHeight, nLength, nThickness, nWeight, cMailClass, cMailRate, nIrregular, Nothing, False))
        sRet &= mailpiece_Info_Row("MACHINABLE PARCEL", qualifies("MACHINABLE PARCEL", nHeight, nLength, nThickness, nWeight, cMailClass, cMailRate, nIrregular, Nothing, False))
        sRet &= mailpiece_Info_Row("MARKETING PARCEL", qualifies("MARKETING PARCEL", nHeight, nLength, nThickness, nWeight, cMailClass, cMailRate, nIrregular, Nothing, False))
        sRet &= mailpiece_Info_Row("MACHINABLE MARKETING PARCEL", qualifies("MACHINABLE MARKETING PARCEL", nHeight, nLength, nThickness, nWeight, cMailClass, cMailRate, nIrregular, Nothing, False))
        sRet &= mailpiece_Info_Row("IRREGULAR MARKETING PARCEL", qualifies("IRREGULAR MARKETING PARCEL", nHeight, nLength, nThickness, nWeight, cMailClass, cMailRate, nIrregular, Nothing, False))
        sRet &= mailpiece_Info_Row("IRREGULAR PARCEL", qualifies("IRREGULAR PARCEL", nHeight, nLength, nThickness, nWeight, cMailClass, cMailRate, nIrregular, Nothing, False))
        sRet &= mailpiece_Info_Row("OUTSIDE PARCEL", qualifies("OUTSIDE PARCEL", nHeight, nLength, nThickness, nWeight, cMailClass, cMailRate, nIrregular, Nothing, False))
        sRet &= mailpiece_Info_Row("BARCODED MACHINABLE PARCEL", qualifies("BARCODED MACHINABLE PARCEL", nHeight, nLength, nThickness, nWeight, cMailClass, cMailRate, nIrregular, Nothing, False))
        sRet &= mailpiece_Info_Row("MACHINABLE LETTER", qualifies("MACHINABLE LETTER", nHeight, nLength, nThickness, nWeight, cMailClass, cMailRate, nIrregular, nPostCard, False))
        sRet &= mailpiece_Info_Row("CMM", qualifies("CMM", nHeight, nLength, nThickness, nWeight, cMailClass, cMailRate, nIrregular, Nothing, False))
        ' Carrier route rows pass 0 instead of Nothing, and set the last argument True when the
        ' computed category contains "MARKETING" in any letter case, so a category such as
        ' "marketing parcel" also matches.
        sRet &= mailpiece_Info_Row("CARRIER ROUTE", qualifies("CARRIER ROUTE", nHeight, nLength, nThickness, nWeight, cMailClass, cMailRate, nIrregular, 0, (sCategory.ToUpper.Contains("MARKETING"))))
        ' The CRRT row calls the "CARRIER ROUTE" check with arguments identical to the row above,
        ' so it reports that result under a second label.
        sRet &= mailpiece_Info_Row("CRRT", qualifies("CARRIER ROUTE", nHeight, nLength, nThickness, nWeight, cMailClass, cMailRate, nIrregular, 0, (sCategory.ToUpper.Contains("MARKETING"))))
        sRet &= mailpiece_Info_Row("ENHANCED CARRIER ROUTE", qualifies("ENHANCED CARRIER ROUTE", nHeight, nLength, nThickness, nWeight, cMailClass, cMailRate, nIrregular, 0, (sCategory.ToUpper.Contains("MARKETING"))))
        sRet &= mailpiece_Info_Row("PALLETIZATION", qualifies("PALLETIZATION", nHeight, nLength, nThickness, nWeight, cMailClass, cMailRate, nIrregular, Nothing, False))

        sRet &= "</categorize>" & vbCrLf

        Return sRet

    End Function

    ''' <summary>
    ''' Formats one tab-indented piece_info element; an empty strQualifies gives an empty qualifies
    ''' element, which marks a type the piece meets.
    ''' </summary>
    Public Function mailpiece_Info_Row(ByVal strType As String, ByVal strQualifies As String) As String

        Dim sRet As String = ""

        sRet &= vbTab & "<piece_info>" & vbCrLf
        sRet &= vbTab & vbTab & "<type>" & escapeXMLchars(strType) & "</type>" & vbCrLf
        sRet &= vbTab & vbTab & "<qualifies>" & escapeXMLchars(strQualifies) & "</qualifies>" & vbCrLf
        sRet &= vbTab & "</piece_info>" & vbCrLf

        Return sRet

    End Function

    ''' <summary>
    ''' Escapes the five XML special characters for use in element text or quoted attributes. Null
    ''' or empty input is returned as it is, so Nothing stays Nothing and concatenates as an empty
    ''' value.
    ''' </summary>
    Public Function escapeXMLchars(ByVal cString As String) As String
        Dim cRet As String

        If String.IsNullOrEmpty(cString) Then
            cRet = cString
        Else
            ' Existing entities are decoded first so input that is already escaped comes out
            ' escaped once, not twice. "a &amp; b" and "a & b" both give "a &amp; b".
            cRet = cString.Replace("&quot;", """").Replace("&apos;", "'").Replace("&lt;", "<").Replace("&gt;", ">").Replace("&amp;", "&")

            ' The ampersand is replaced first; if this ran after the quote step, the "&quot;" just
            ' produced would become "&amp;quot;". Example: "<a & b>" becomes "&lt;a &amp; b&gt;".
            cRet = cRet.Replace("&", "&amp;")
            cRet = cRet.Replace("""", "&quot;")
            cRet = cRet.Replace("'", "&apos;")
            cRet = cRet.Replace("<", "&lt;")
            cRet = cRet.Replace(">", "&gt;")

        End If

        Return cRet

    End Function

    ''' <summary>
    ''' Picks one size group by testing in a fixed priority order and returning at the first match:
    ''' CMM when requested, then not mailable, letter, flat, the three parcel groups, and finally
    ''' plain parcel. A check passes when qualifies returns an empty string, so the order settles
    ''' overlaps; a piece that meets both LETTER and FLAT is reported as LETTER.
    ''' </summary>
    Public Function categorySize(ByVal nHeight As Decimal?, ByVal nLength As Decimal?, ByVal nThickness As Decimal?, ByVal nWeight As Decimal?, ByVal cMailClass As String, ByVal cMailRate As String, ByVal nIrregular As Integer?, ByVal lCMM As Boolean) As String

        ' CMM is tested only when the caller sets lCMM; otherwise a piece meeting CMM limits falls
        ' through to the general groups.
        If lCMM Then
            If String.IsNullOrEmpty(qualifies("CMM", nHeight, nLength, nThickness, nWeight, cMailClass, cMailRate, nIrregular, Nothing, False)) Then
                Return "CMM"
            End If
        End If

        ' The test is inverted here: any text from the MAILABLE check means the piece failed it,
        ' and no later group is tried.
        If Not String.IsNullOrEmpty(qualifies("MAILABLE", nHeight, nLength, nThickness, nWeight, cMailClass, cMailRate, nIrregular, Nothing, False)) Then
            Return ("NONMAILABLE")
        End If

        If String.IsNullOrEmpty(qualifies("LETTER", nHeight, nLength, nThickness, nWeight, cMailClass, cMailRate, nIrregular, Nothing, False)) Then
            Return ("LETTER")
        End If

        If String.IsNullOrEmpty(qualifies("FLAT", nHeight, nLength, nThickness, nWeight, cMailClass, cMailRate, nIrregular, Nothing, False)) Then
            Return ("FLAT")
        End If

        ' The parcel checks always pass class "PSVC" and rate "PARPOST" rather than the
        ' caller's, so the parcel size group depends only on dimensions, weight and nIrregular,
        ' not on the requested class or rate.
        If String.IsNullOrEmpty(qualifies("MACHINABLE PARCEL", nHeight, nLength, nThickness, nWeight, "PSVC", "PARPOST", nIrregular, Nothing, False)) Then
            Return ("MACHINABLE PARCEL")
        End If

        If String.IsNullOrEmpty(qualifies("IRREGULAR PARCEL", nHeight, nLength, nThickness, nWeight, "PSVC", "PARPOST", nIrregular, Nothing, False)) Then
            Return ("IRREGULAR PARCEL")
        End If

        If String.IsNullOrEmpty(qualifies("OUTSIDE PARCEL", nHeight, nLength, nThickness, nWeight, "PSVC", "PARPOST", nIrregular, Nothing, False)) Then
            Return ("OUTSIDE PARCEL")
        End If

        ' A piece that passes MAILABLE but matches none of the specific groups is grouped as
        ' generic PARCEL.
        If String.IsNullOrEmpty(qualifies("MAILABLE", nHeight, nLength, nThickness, nWeight, cMailClass, cMailRate, nIrregular, Nothing, False)) Then
            Return ("PARCEL")
        End If

        ' Any path that reaches here is labelled not mailable, the same label used for the early
        ' MAILABLE failure.
        Return ("NONMAILABLE")

    End Function

End Class
