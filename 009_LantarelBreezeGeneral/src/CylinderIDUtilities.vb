' Normalizes cylinder IDs by upper-casing them and keeping only ASCII letters and digits.
Imports System.Text

Public Module CylinderIDUtilities

    Public Function FixCylinderID(ByVal cylinderID As String) As String
        If String.IsNullOrEmpty(cylinderID) Then
            Return cylinderID
        End If
        ' Null or empty input is returned unchanged. Upper-casing runs before filtering, so "
        ' ab-12 " becomes "AB12", and letters outside A–Z are dropped.
        cylinderID = cylinderID.ToUpper()
        Dim sb As StringBuilder = New StringBuilder(cylinderID.Length)
        For Each c As Char In cylinderID
            If (c >= "0"c AndAlso c <= "9"c) OrElse (c >= "A"c AndAlso c <= "Z"c) Then
                sb.Append(c)
            End If
        Next
        Return sb.ToString()
    End Function

End Module
