' Stand-in for the program's hidden strings (j.bz) and icons (a.ap, a.aq). It decodes nothing:
' bz returns the key's own text, and ap and aq return a blank 16x16 icon.
Friend Module j
    Friend Function bz(ByVal key As Integer) As String
        Return key.ToString(Globalization.CultureInfo.InvariantCulture)
    End Function
End Module

Friend Module a
    Friend Function ap() As Drawing.Icon
        Return BlankIcon()
    End Function
    Friend Function aq() As Drawing.Icon
        Return BlankIcon()
    End Function
    Private Function BlankIcon() As Drawing.Icon
        Using blank As New Drawing.Bitmap(16, 16)
            Return Drawing.Icon.FromHandle(blank.GetHicon())
        End Using
    End Function
End Module
