''' <summary>
''' Recovers a string from a padded, shifted form. Strip_The_Pad keeps Len-9 characters: the first
''' nine come from even positions 2 to 18, each code lowered by one, and the rest from position 19
''' on. It reverses the result for New_Decode_Str, which takes the first character's code minus 70
''' as an offset. That helper lowers each later character at position i by the remaining length plus
''' (i Mod 10) plus 1 plus the offset. Input of nine characters or fewer yields "".
''' </summary>
Public Class clsPower_Encode
    Public Shared Function Strip_The_Pad(ByVal pcPassString As String) As String
        Dim lcStripedString As String = ""
        Dim lnLenstring As Integer

        Dim lnCount As Integer = 1

        lnLenstring = Len(pcPassString) - 9
        For lnCount = 1 To lnLenstring
            If lnCount <= 9 Then
                lcStripedString = lcStripedString & Chr(Asc(Mid(pcPassString, lnCount * 2, 1)) - 1)
            Else
                lcStripedString = lcStripedString & Chr(Asc(Mid(pcPassString, lnCount + 9, 1)))
            End If
        Next

        Return New_Decode_Str(StrReverse(lcStripedString))

    End Function
    Private Shared Function New_Decode_Str(ByVal pcPassString As String) As String
        Dim NewDecodePasswordString As String = ""
        Dim ASCamount As Integer

        If pcPassString = "" Then
            Return NewDecodePasswordString
        End If

        'Gets the first letters ASC -70.
        'This is the values that all other characters are shifted by using the loopand adding i+5
        ASCamount = Asc(Left(pcPassString, 1)) - 70
        pcPassString = Mid(pcPassString, 2)
        Dim stringLength As Integer = Len(pcPassString)
        For i = 1 To stringLength
            NewDecodePasswordString = NewDecodePasswordString & Chr(Asc(Mid(pcPassString, i, 1)) - (stringLength + i Mod 10 + 1 + ASCamount))
        Next
        Return NewDecodePasswordString
    End Function


End Class
