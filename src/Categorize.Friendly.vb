' Turns a category name into a display name: the input is upper-cased and matched against a fixed
' list, so case does not matter. A match returns a set mixed-case name, and anything not on the
' list comes back exactly as given.
Partial Public Class Categorize

#Region "Categorize_Categorize_Friendly"

    ''' <summary>
    ''' sCategory must not be Nothing, because ToUpper is called on it with no check.
    ''' </summary>
    Public Function categorizeFriendly(ByVal sCategory As String) As String

        '*************************************************************************************
        '* Description : This function translates the category coming in from the REST in the  *
        '*             : object version of categorize into the same category that is used by  *
        '*             : the stand-alone version.                                             *
        '*************************************************************************************

        Dim sReturnCategory As String = sCategory

        Select Case sCategory.ToUpper
            ' Two inputs give the same output, so the original name cannot be recovered from the
            ' result.
            Case "1C PARCEL", "1C IRREGULAR PARCEL"

                sReturnCategory = "Ground Advantage Parcel"

            Case "AUTOMATED FLAT"
                sReturnCategory = "Automation Flat"
            Case "AUTOMATED LETTER"
                sReturnCategory = "Automation Letter"
            Case "BARCODED MACHINABLE PARCEL"
                sReturnCategory = "Barcoded Machinable Parcel"
            ' This maps to itself so that casing is made uniform, for example "cmm" becomes "CMM".
            Case "CMM"
                sReturnCategory = "CMM"
            ' Both input forms end up as the same wording.
            Case "DON'T KNOW", "UNABLE TO DETERMINE PIECE CATEGORY"
                sReturnCategory = "Unable to determine piece category"
            Case "DOUBLE POSTCARD"
                sReturnCategory = "Double Postcard"
            Case "FLAT"
                sReturnCategory = "Flat"
            Case "IRREGULAR MARKETING PARCEL"
                sReturnCategory = "Irregular Marketing Parcel"
            Case "IRREGULAR PARCEL"
                sReturnCategory = "Irregular Parcel"
            Case "LETTER"
                sReturnCategory = "Letter"
            ' Letter kinds move after a dash, for example "nonmachinable letter" becomes "Letter -
            ' Non-machinable".
            Case "MACHINABLE LETTER"
                sReturnCategory = "Letter - Machinable"
            Case "MACHINABLE MARKETING PARCEL"
                sReturnCategory = "Machinable Marketing Parcel"
            Case "MACHINABLE PARCEL"
                sReturnCategory = "Machinable Parcel"
            Case "MARKETING PARCEL"
                sReturnCategory = "Marketing Parcel"
            Case "NONMACHINABLE LETTER"
                sReturnCategory = "Letter - Non-machinable"
            Case "NONMAILABLE"
                sReturnCategory = "Non-mailable"
            Case "OUTSIDE PARCEL"
                sReturnCategory = "Outside Parcel"
            Case "PER ALTERNATIVE AUTO FLAT"
                sReturnCategory = "Periodical Alternative Automation Flat"
            Case "PER NONAUTOMATION LETTER"
                sReturnCategory = "Periodical Non-automation Letter"
            Case "POSTCARD"
                sReturnCategory = "Postcard"
        End Select

        ' Either the mapped name or the untouched input is returned.
        Return sReturnCategory
    End Function

#End Region 'Categorize_Categorize_Friendly

End Class
