' Checks strings against character-class patterns, most of them with inclusive length bounds
' supplied by the caller. Every check returns False for Nothing.
Imports System.Text.RegularExpressions

Public Class Validation

    Public Shared Function IsAlphaNumeric(ByVal data As String, _
                                          ByVal min As Integer, _
                                          ByVal max As Integer) As Boolean

        If data Is Nothing Then Return False
        ' The bounds become a {min,max} repeat on a single character class, so they count
        ' characters. With min 1 and max 3, A-1 passes, while an empty string and ABCD fail. If
        ' min exceeds max, building the regex throws ArgumentException.
        Dim expr As String = "^([a-zA-Z0-9\s\-\.\,\#\&\(\)/\!\'éèêëòóôõöàáâãäåìíîïùúûüýÿ]){" & _
            min & "," & max & "}$"
        Return Regex.IsMatch(data, expr)

    End Function

    Public Shared Function IsNumeric(ByVal data As String, _
                                     ByVal min As Integer, _
                                     ByVal max As Integer) As Boolean

        If data Is Nothing Then Return False
        ' Checks the characters only, not the form of the number, so 1-2,3 passes, and a min of 0
        ' accepts an empty string.
        Dim expr As String = "^([0-9\,\.\-]){" & _
            min & "," & max & "}$"
        Return Regex.IsMatch(data, expr)

    End Function

    Public Shared Function IsPhone(ByVal data As String, _
                                        ByVal min As Integer, _
                                        ByVal max As Integer) As Boolean

        If data Is Nothing Then Return False
        ' Example: (12) 345-678 x9 is 15 characters, so it passes when min is at most 15 and max
        ' is at least 15.
        Dim expr As String = "^([0-9\.\-\(\)\sxX]){" & _
            min & "," & max & "}$"
        Return Regex.IsMatch(data, expr)

    End Function

    Public Shared Function IsSslUrl(ByVal data As String, _
                                    ByVal min As Integer, _
                                    ByVal max As Integer) As Boolean

        If data Is Nothing Then Return False
        ' After the scheme, only letters, digits and the characters . / ? & - : = are allowed.
        ' The scheme is matched case-insensitively.
        Dim expr As String = "^[Hh][Tt][Tt][Pp][Ss]://[a-zA-Z0-9\.\/\?\&\-\:\=]+$"
        If Not Regex.IsMatch(data, expr) Then Return False
        ' Length is checked only after the pattern matches, and it is measured against the whole
        ' string, including the scheme.
        If data.Length < min Or data.Length > max Then Return False
        Return True

    End Function

    Public Shared Function IsDate(ByVal data As String) As Boolean

        If data Is Nothing Then Return False
        ' Requires fixed two-digit groups with no range check, so 99/99/99 passes and 123/45/67
        ' fails.
        Dim expr As String = "^[0-9][0-9]/[0-9][0-9]/[0-9][0-9]$"
        Return Regex.IsMatch(data, expr)

    End Function

    Public Shared Function IsEmailAddr(ByVal data As String, _
                                    ByVal min As Integer, _
                                    ByVal max As Integer) As Boolean

        If data Is Nothing Then Return False
        ' The last label must be 2 to 4 letters, so a final label of info passes and one of museum
        ' fails. The length bounds are checked only after the pattern matches.
        Dim expr As String = "^[a-zA-Z0-9._%+-]+@[a-zA-Z0-9.-]+\.[a-zA-Z]{2,4}$"
        If Not Regex.IsMatch(data, expr) Then Return False
        If data.Length < min Or data.Length > max Then Return False
        Return True

    End Function

End Class
