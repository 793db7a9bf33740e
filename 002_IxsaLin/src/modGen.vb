''' <summary>
''' Shared string helpers. UnmaskText shifts each character in the range 32 to 122 down by its index
''' plus the string length, wrapping back into the printable range in steps of 91; other characters
''' pass through unchanged. HexToByte and HexToInteger parse hex digits through the &amp;H
''' conversion. StripSpaces drops spaces, and IsHex accepts any string whose non-space characters
''' are all hex digits, so an empty, all-space or Nothing input counts as hex.
''' </summary>
Module modGen

    Friend g_szCancel As String = "Cancel"

    Friend Function UnmaskText(ByVal szOut As String) As String
        Dim lngL, lngChar, lngMod As Integer
        Dim szTemp As String = ""
        If szOut.Length = 0 Then
            Return ""
        End If
        lngMod = szOut.Length
        For lngL = 0 To lngMod - 1
            lngChar = Asc(szOut.Substring(lngL, 1))
            If lngChar > 31 And lngChar < 123 Then
                ' For a 3-character string, the character at index 1 moves down by 4; a code of 34
                ' becomes 30, which one wrap turns into 121.
                lngChar -= lngL + lngMod
                Do Until lngChar > 31
                    lngChar += 91
                Loop
            End If
            szTemp = szTemp & Chr(lngChar)
        Next
        Return szTemp
    End Function

    Friend Function HexToByte(ByVal szHex As String) As Byte
        Return CByte(CInt("&H" & szHex))
    End Function

    Friend Function HexToInteger(ByVal szHex As String) As Integer
        Return CInt("&H" & szHex)
    End Function
    Friend Function StripSpaces(ByVal szIn As String) As String
        Dim lngL As Integer
        Dim szOut As String = ""
        If szIn Is Nothing Then
            Return ""
        End If
        If szIn.Length = 0 Then
            Return ""
        End If
        For lngL = 0 To szIn.Length - 1
            If szIn.Substring(lngL, 1) <> " " Then
                szOut = szOut & szIn.Substring(lngL, 1)
            End If
        Next
        Return szOut
    End Function

    Friend Function IsHex(ByVal szIn As String) As Boolean
        Dim lngL As Integer
        Dim szT As String

        szT = StripSpaces(szIn)
        For lngL = 0 To szT.Length - 1
            If Asc(szT.Substring(lngL, 1)) > 47 And Asc(szT.Substring(lngL, 1)) < 58 Then
                'OK
            ElseIf Asc(szT.Substring(lngL, 1)) > 64 And Asc(szT.Substring(lngL, 1)) < 71 Then
                'OK
            ElseIf Asc(szT.Substring(lngL, 1)) > 96 And Asc(szT.Substring(lngL, 1)) < 103 Then
                'OK
            Else
                Return False
            End If
        Next lngL
        Return True
    End Function

End Module
