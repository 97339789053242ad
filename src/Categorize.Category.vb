' Assigns a mailpiece one category string in three stages: it normalises the inputs, rules out
' pieces that cannot be mailed, then walks an ordered list of candidate categories where the first
' one the piece satisfies wins. Each candidate is tested by passing a rule name and the piece's
' measurements to qualifies, and a null or empty result from it counts as a pass; isMailable
' decides mailability beforehand. A force hint, reduced to L, F or P, limits the early candidates
' to one shape family before an unrestricted fallback list is tried. Last, the mail class can
' rewrite the result into class-specific names.
Partial Public Class Categorize

    ''' <summary>
    ''' Categorize a mailpiece
    ''' </summary>
    ''' <param name="nHeight">Height</param>
    ''' <param name="nLength">Length</param>
    ''' <param name="nThickness">Thickness</param>
    ''' <param name="nWeight">Weight</param>
    ''' <param name="cMailClass">Mail Class</param>
    ''' <param name="cMailRate">Mail Rate</param>
    ''' <param name="nIrregular">Irregularity factor</param>
    ''' <param name="nPostCard">Postcard status</param>
    ''' <param name="lCMM">CMM</param>
    ''' <param name="lMarketing">Marketing mail</param>
    ''' <param name="lMachLtr">Machinable letters</param>
    ''' <param name="lSortAuto">Automation equipment</param>
    ''' <param name="lAutoFlat">Automatable flats</param>
    ''' <param name="cForceCatg">Force Category</param>
    ''' <returns>String containing piece category</returns>
    ''' <remarks>
    ''' All inputs to this method should be validated before use
    ''' 
    ''' Values for nPostCard:
    '''     0 - Not a postcard
    '''     1 - For Postcard
    '''     2 - Double Postcard    
    ''' 
    ''' Values for cForceCatg:
    '''     P - forces a piece category that ends with "PARCEL"
    '''     F - forces a piece category that ends with "FLAT"
    '''     L - forces a piece category that ends with "LETTER" unless it
    '''             is a postcard, in which case it forces "POSTCARD" (or "DOUBLE POSTCARD" if so specified with nPostCard)    
    ''' </remarks>
    Public Function categorize(ByVal nHeight As Nullable(Of Decimal),
                               ByVal nLength As Nullable(Of Decimal),
                               ByVal nThickness As Nullable(Of Decimal),
                               ByVal nWeight As Nullable(Of Decimal),
                               ByVal cMailClass As String,
                               ByVal cMailRate As String,
                               ByVal nIrregular As Nullable(Of Integer),
                               ByVal nPostCard As Nullable(Of Integer),
                               ByVal lCMM As Boolean,
                               ByVal lMarketing As Boolean,
                               ByVal lMachLtr As Boolean,
                               ByVal lSortAuto As Boolean,
                               ByVal lAutoFlat As Boolean,
                               ByVal cForceCatg As String) As String

        ' A null hint becomes an empty string because the Trim call below would fail on Nothing.
        If cForceCatg Is Nothing Then cForceCatg = ""

        ' With no hint given, a postcard flag of 1 or 2 supplies one. GetValueOrDefault turns a
        ' null nPostCard into 0, so a null flag adds no hint.
        If String.IsNullOrWhiteSpace(cForceCatg) Then
            With nPostCard
                If .GetValueOrDefault = 1 OrElse .GetValueOrDefault = 2 Then
                    cForceCatg = "POSTCARD"
                End If
            End With
        End If

        ' The hint is compared only in upper case from here on, so "flat", " Flat " and "FLAT"
        ' behave alike.
        cForceCatg = cForceCatg.Trim.ToUpperInvariant

        ' Single-character hints such as "L", "F" or "P" pass through unchanged, and longer text
        ' is mapped by keyword in the order shown. FLAT is tested first, so "FLAT LETTER" becomes
        ' F. A LETTER hint becomes F when both automation flags are set, which is the only place
        ' lAutoFlat is used. For example, "Double Postcard" becomes "DOUBLE POSTCARD", contains
        ' POSTCARD, and ends as L. Text matching no keyword, such as "IRREGULAR PARCEL", stays as
        ' it is, equals none of L, F or P, and so leaves only the unforced candidates below.
        If cForceCatg.Length > 1 Then
            If cForceCatg.Contains("FLAT") Then
                cForceCatg = "F"
            ElseIf cForceCatg.Contains("LETTER") AndAlso lSortAuto AndAlso lAutoFlat Then
                cForceCatg = "F"
            ElseIf cForceCatg.Contains("LETTER") OrElse cForceCatg.Contains("POSTCARD") Then
                cForceCatg = "L"
            ElseIf cForceCatg.Contains("PARCEL") AndAlso Not cForceCatg.Contains("IRREGULAR") Then
                cForceCatg = "P"
            End If
        End If

        ' Zero or negative measurements are cleared to Nothing, so qualifies and isMailable see
        ' them as unknown rather than as real sizes. A zero irregularity factor is kept, and only
        ' negative factors are cleared.
        If nHeight IsNot Nothing AndAlso nHeight <= 0 Then nHeight = Nothing
        If nLength IsNot Nothing AndAlso nLength <= 0 Then nLength = Nothing
        If nThickness IsNot Nothing AndAlso nThickness <= 0 Then nThickness = Nothing
        If nWeight IsNot Nothing AndAlso nWeight <= 0 Then nWeight = Nothing
        If nIrregular IsNot Nothing AndAlso nIrregular < 0 Then nIrregular = Nothing

        ' Class and rate are trimmed and upper-cased so the class tests at the end can match
        ' "FIRST" and "PER" exactly. Null or empty values are left as they are.
        If Not String.IsNullOrEmpty(cMailClass) Then cMailClass = cMailClass.Trim.ToUpper
        If Not String.IsNullOrEmpty(cMailRate) Then cMailRate = cMailRate.Trim.ToUpper

        ' Every path below assigns cCatg, so the suffix checks after the decision chain always
        ' have a string to inspect.
        Dim cCatg As String = Nothing


        ' A CMM piece is tested against the CMM rule alone. It never enters the shape candidates
        ' and ends as either CMM or NONMAILABLE.
        If lCMM Then

            'only tests for Cmm here. if not qualified, leave as null so nonmailable is recognized
            If String.IsNullOrEmpty(qualifies("CMM", nHeight, nLength, nThickness, nWeight, cMailClass, cMailRate, nIrregular, Nothing, False)) Then
                cCatg = "CMM"
            Else
                cCatg = "NONMAILABLE"
            End If

        Else

            'First determine if the piece is mailable, then qualify
            Dim lIsMailable As Boolean? = isMailable(nHeight, nLength, nThickness, nWeight, nIrregular, cMailClass, cMailRate)
            ' Inverts the result so True now means not mailable. The If operator here is typed
            ' Boolean, so an undetermined answer from isMailable becomes False.
            lIsMailable = If(lIsMailable Is Nothing, Nothing, Not lIsMailable.Value)

            ' Only a definite False from isMailable yields NONMAILABLE, and unknown mailability
            ' goes on to categorisation.
            If lIsMailable = True Then
                ' NONMAILABLE ends with neither PARCEL nor LETTER, so the class rewrites at the
                ' end leave it unchanged.
                cCatg = "NONMAILABLE"
            Else
                'Irregular Parcel
                If nIrregular > 0 AndAlso
                   String.IsNullOrEmpty(qualifies("IRREGULAR PARCEL", nHeight, nLength, nThickness, nWeight, cMailClass, cMailRate,
                                                 nIrregular, Nothing, False)) Then
                    ' Irregular parcels are tried before every other candidate, so a piece with a
                    ' positive factor that passes this rule is never considered as a letter or
                    ' flat. A null factor makes the comparison undetermined, and the If statement
                    ' treats that as not taken.
                    cCatg = "IRREGULAR PARCEL"

                ElseIf lMarketing AndAlso
                       String.IsNullOrEmpty(qualifies("MACHINABLE MARKETING PARCEL", nHeight, nLength, nThickness, nWeight, cMailClass, cMailRate,
                                                      nIrregular, Nothing, False)) Then
                    ' Marketing parcels are tried in a fixed order: machinable, then irregular,
                    ' then plain. The first rule passed decides the category.
                    cCatg = "MACHINABLE MARKETING PARCEL"

                ElseIf lMarketing AndAlso
                    String.IsNullOrEmpty(qualifies("IRREGULAR MARKETING PARCEL", nHeight, nLength, nThickness, nWeight, cMailClass, cMailRate,
                                                  nIrregular, Nothing, False)) Then
                    cCatg = "IRREGULAR MARKETING PARCEL"

                ElseIf lMarketing AndAlso
                       String.IsNullOrEmpty(qualifies("MARKETING PARCEL", nHeight, nLength, nThickness, nWeight, cMailClass, cMailRate,
                                                              nIrregular, Nothing, False)) Then
                    cCatg = "MARKETING PARCEL"

                ElseIf nPostCard = 2 AndAlso
                       String.IsNullOrEmpty(qualifies("DOUBLE POSTCARD", nHeight, nLength, nThickness, nWeight, cMailClass, cMailRate,
                                                      nIrregular, Nothing, False)) Then
                    ' A flag of 2 is tested before 1. A null flag makes both comparisons
                    ' undetermined, so neither postcard branch is taken.
                    cCatg = "DOUBLE POSTCARD"

                ElseIf nPostCard = 1 AndAlso
                       String.IsNullOrEmpty(qualifies("POSTCARD", nHeight, nLength, nThickness, nWeight, cMailClass, cMailRate,
                                                      nIrregular, Nothing, False)) Then
                    cCatg = "POSTCARD"


                ElseIf lSortAuto AndAlso cForceCatg = "L" AndAlso lMachLtr AndAlso
                        String.IsNullOrEmpty(qualifies("AUTOMATED LETTER", nHeight, nLength, nThickness, nWeight, cMailClass, cMailRate,
                                                       nIrregular, nPostCard, False)) Then
                    ' This branch and the machinable-letter branches are the only ones that pass
                    ' nPostCard to qualifies; every other call passes Nothing in that place.
                    cCatg = "AUTOMATED LETTER"

                ElseIf lSortAuto AndAlso cForceCatg = "F" AndAlso
                        String.IsNullOrEmpty(qualifies("AFSM 100 FLAT", nHeight, nLength, nThickness, nWeight, cMailClass, cMailRate,
                                                       nIrregular, Nothing, False)) Then
                    ' The rule tested is named "AFSM 100 FLAT", but the category returned is
                    ' "AUTOMATED FLAT", so the returned labels cannot be assumed to equal rule
                    ' names.
                    cCatg = "AUTOMATED FLAT"

                ElseIf lSortAuto AndAlso cForceCatg = "F" AndAlso
                        String.IsNullOrEmpty(qualifies("PER ALTERNATIVE AUTO FLAT", nHeight, nLength, nThickness, nWeight, cMailClass, cMailRate,
                                                       nIrregular, Nothing, False)) Then
                    cCatg = "PER ALTERNATIVE AUTO FLAT"

                ElseIf lSortAuto AndAlso cForceCatg = "P" AndAlso
                           String.IsNullOrEmpty(qualifies("BARCODED MACHINABLE PARCEL", nHeight, nLength, nThickness, nWeight, cMailClass, cMailRate,
                                                          nIrregular, Nothing, False)) Then
                    cCatg = "BARCODED MACHINABLE PARCEL"

                ElseIf cForceCatg = "L" AndAlso lMachLtr AndAlso
                        String.IsNullOrEmpty(qualifies("MACHINABLE LETTER", nHeight, nLength, nThickness, nWeight, cMailClass, cMailRate,
                                                       nIrregular, nPostCard, False)) Then
                    ' A forced-letter piece falls from the automated to the machinable to the
                    ' general LETTER rule. Passing the general rule gives NONMACHINABLE LETTER
                    ' whether lMachLtr is set or not, as the branch below covers the False case.
                    cCatg = "MACHINABLE LETTER"

                ElseIf cForceCatg = "L" AndAlso lMachLtr AndAlso
                        String.IsNullOrEmpty(qualifies("LETTER", nHeight, nLength, nThickness, nWeight, cMailClass, cMailRate,
                                                       nIrregular, Nothing, False)) Then
                    cCatg = "NONMACHINABLE LETTER"

                ElseIf cForceCatg = "L" AndAlso lMachLtr = False AndAlso
                        String.IsNullOrEmpty(qualifies("LETTER", nHeight, nLength, nThickness, nWeight, cMailClass, cMailRate,
                                                       nIrregular, Nothing, False)) Then
                    cCatg = "NONMACHINABLE LETTER"

                ElseIf cForceCatg = "F" AndAlso
                        String.IsNullOrEmpty(qualifies("FLAT", nHeight, nLength, nThickness, nWeight, cMailClass, cMailRate,
                                                       nIrregular, Nothing, False)) Then
                    ' Under a forced F, the general FLAT rule is tried before the Periodicals
                    ' alternative flat rule, so a piece passing both becomes FLAT.
                    cCatg = "FLAT"

                ElseIf cForceCatg = "F" AndAlso
                        String.IsNullOrEmpty(qualifies("PER ALTERNATIVE AUTO FLAT", nHeight, nLength, nThickness, nWeight, cMailClass, cMailRate,
                                                       nIrregular, Nothing, False)) Then
                    cCatg = "PER ALTERNATIVE AUTO FLAT"

                ElseIf cForceCatg = "P" AndAlso
                        String.IsNullOrEmpty(qualifies("MACHINABLE PARCEL", nHeight, nLength, nThickness, nWeight, cMailClass, cMailRate,
                                                       nIrregular, Nothing, False)) Then
                    ' Forced parcels are tried from machinable through marketing and irregular to
                    ' outside parcels. The first rule passed wins.
                    cCatg = "MACHINABLE PARCEL"

                ElseIf cForceCatg = "P" AndAlso
                        String.IsNullOrEmpty(qualifies("MACHINABLE MARKETING PARCEL", nHeight, nLength, nThickness, nWeight, cMailClass, cMailRate,
                                                       nIrregular, Nothing, False)) Then
                    cCatg = "MACHINABLE MARKETING PARCEL"

                ElseIf cForceCatg = "P" AndAlso
                        String.IsNullOrEmpty(qualifies("IRREGULAR MARKETING PARCEL", nHeight, nLength, nThickness, nWeight, cMailClass, cMailRate,
                                                       nIrregular, Nothing, False)) Then
                    cCatg = "IRREGULAR MARKETING PARCEL"

                ElseIf cForceCatg = "P" AndAlso
                        String.IsNullOrEmpty(qualifies("MARKETING PARCEL", nHeight, nLength, nThickness, nWeight, cMailClass, cMailRate,
                                                       nIrregular, Nothing, False)) Then
                    cCatg = "MARKETING PARCEL"

                ElseIf cForceCatg = "P" AndAlso
                        String.IsNullOrEmpty(qualifies("IRREGULAR PARCEL", nHeight, nLength, nThickness, nWeight, cMailClass, cMailRate,
                                                       nIrregular, Nothing, False)) Then
                    cCatg = "IRREGULAR PARCEL"

                ElseIf cForceCatg = "P" AndAlso
                        String.IsNullOrEmpty(qualifies("OUTSIDE PARCEL", nHeight, nLength, nThickness, nWeight, cMailClass, cMailRate,
                                                       nIrregular, Nothing, False)) Then
                    cCatg = "OUTSIDE PARCEL"

                    'Time to start guessing to an extent

                ElseIf lSortAuto AndAlso lMachLtr AndAlso
                        String.IsNullOrEmpty(qualifies("AUTOMATED LETTER", nHeight, nLength, nThickness, nWeight, cMailClass, cMailRate,
                                                       nIrregular, nPostCard, False)) Then
                    ' This second list repeats the checks above without the force hint. It applies
                    ' when no hint was resolved to L, F or P, or when the forced family found no
                    ' match, so a forced piece can still land in another family here.
                    cCatg = "AUTOMATED LETTER"

                ElseIf lSortAuto AndAlso
                        String.IsNullOrEmpty(qualifies("AFSM 100 FLAT", nHeight, nLength, nThickness, nWeight, cMailClass, cMailRate,
                                                       nIrregular, Nothing, False)) Then
                    ' The same AFSM 100 rule again yields the label AUTOMATED FLAT.
                    cCatg = "AUTOMATED FLAT"

                ElseIf lSortAuto AndAlso
                        String.IsNullOrEmpty(qualifies("PER ALTERNATIVE AUTO FLAT", nHeight, nLength, nThickness, nWeight, cMailClass, cMailRate,
                                                       nIrregular, Nothing, False)) Then
                    cCatg = "PER ALTERNATIVE AUTO FLAT"

                ElseIf lSortAuto AndAlso
                           String.IsNullOrEmpty(qualifies("BARCODED MACHINABLE PARCEL", nHeight, nLength, nThickness, nWeight, cMailClass, cMailRate,
                                                          nIrregular, Nothing, False)) Then
                    cCatg = "BARCODED MACHINABLE PARCEL"

                ElseIf lMachLtr AndAlso
                        String.IsNullOrEmpty(qualifies("MACHINABLE LETTER", nHeight, nLength, nThickness, nWeight, cMailClass, cMailRate,
                                                       nIrregular, nPostCard, False)) Then
                    ' As in the forced list, a piece that fails the machinable-letter rule can
                    ' still pass the general LETTER rule and is then named NONMACHINABLE LETTER.
                    cCatg = "MACHINABLE LETTER"

                ElseIf lMachLtr AndAlso
                        String.IsNullOrEmpty(qualifies("LETTER", nHeight, nLength, nThickness, nWeight, cMailClass, cMailRate,
                                                       nIrregular, Nothing, False)) Then
                    cCatg = "NONMACHINABLE LETTER"

                ElseIf lMachLtr = False AndAlso
                        String.IsNullOrEmpty(qualifies("LETTER", nHeight, nLength, nThickness, nWeight, cMailClass, cMailRate,
                                                       nIrregular, Nothing, False)) Then
                    cCatg = "NONMACHINABLE LETTER"

                ElseIf String.IsNullOrEmpty(qualifies("FLAT", nHeight, nLength, nThickness, nWeight, cMailClass, cMailRate,
                                                       nIrregular, Nothing, False)) Then
                    ' Flats are tried before any parcel candidate, so a piece passing both the
                    ' FLAT rule and a parcel rule is named FLAT.
                    cCatg = "FLAT"

                ElseIf String.IsNullOrEmpty(qualifies("MACHINABLE PARCEL", nHeight, nLength, nThickness, nWeight, cMailClass, cMailRate,
                                                       nIrregular, Nothing, False)) Then
                    cCatg = "MACHINABLE PARCEL"

                ElseIf String.IsNullOrEmpty(qualifies("MACHINABLE MARKETING PARCEL", nHeight, nLength, nThickness, nWeight, cMailClass, cMailRate,
                                                       nIrregular, Nothing, False)) Then
                    cCatg = "MACHINABLE MARKETING PARCEL"

                ElseIf String.IsNullOrEmpty(qualifies("IRREGULAR MARKETING PARCEL", nHeight, nLength, nThickness, nWeight, cMailClass, cMailRate,
                                                       nIrregular, Nothing, False)) Then
                    cCatg = "IRREGULAR MARKETING PARCEL"

                ElseIf String.IsNullOrEmpty(qualifies("MARKETING PARCEL", nHeight, nLength, nThickness, nWeight, cMailClass, cMailRate,
                                                       nIrregular, Nothing, False)) Then
                    cCatg = "MARKETING PARCEL"

                ElseIf String.IsNullOrEmpty(qualifies("IRREGULAR PARCEL", nHeight, nLength, nThickness, nWeight, cMailClass, cMailRate,
                                                       nIrregular, Nothing, False)) Then
                    cCatg = "IRREGULAR PARCEL"

                ElseIf String.IsNullOrEmpty(qualifies("OUTSIDE PARCEL", nHeight, nLength, nThickness, nWeight, cMailClass, cMailRate,
                                                       nIrregular, Nothing, False)) Then
                    cCatg = "OUTSIDE PARCEL"
                Else
                    ' This fallback text ends with neither PARCEL nor LETTER, so neither class
                    ' rewrite below alters it.
                    cCatg = "Unable to determine piece category"
                End If

            End If

        End If


        ' For First-Class mail, every category ending in PARCEL, marketing and barcoded kinds
        ' included, collapses to one of two names, chosen only by a positive irregularity factor.
        ' For example, class " first" is normalised to "FIRST", and a MACHINABLE PARCEL with
        ' factor 0 becomes "1C PARCEL". A null factor also gives 1C PARCEL because the comparison
        ' is undetermined.
        If cMailClass = "FIRST" AndAlso cCatg.EndsWith("PARCEL") Then
            If nIrregular > 0 Then
                cCatg = "1C IRREGULAR PARCEL"
            Else
                cCatg = "1C PARCEL"
            End If
        End If

        ' For Periodicals, MACHINABLE LETTER and NONMACHINABLE LETTER both become PER
        ' NONAUTOMATION LETTER, while AUTOMATED LETTER is kept by the AUTO prefix test. POSTCARD
        ' and DOUBLE POSTCARD do not end with LETTER and are unchanged.
        If cMailClass = "PER" AndAlso cCatg.EndsWith("LETTER") AndAlso Not cCatg.StartsWith("AUTO") Then
            cCatg = "PER NONAUTOMATION LETTER"
        End If


        ' The result is a category name, NONMAILABLE, CMM, or the fallback text, and is never
        ' Nothing.
        Return cCatg

    End Function


End Class
