''' <summary>
''' Base class for the encoders. Subclasses return an unstarted process for a WAV-to-output job.
''' Uvozovky wraps a value in quotes for a command line: it escapes inner quotes and doubles any
''' backslashes that come before a quote or before the closing quote. For example, a"b\ becomes
''' "a\"b\\".
''' </summary>
Public MustInherit Class cVystup
    Public MustOverride Function Encodovat(ByVal nastavitTag As Boolean, ByVal vystup As String, ByVal wav As String) As System.Diagnostics.Process

    Protected Shared Function Uvozovky(ByVal hodnota As String) As String
        Dim sb As New System.Text.StringBuilder()
        sb.Append(Chr(34))
        Dim lomitka As Integer = 0
        If hodnota IsNot Nothing Then
            For Each znak As Char In hodnota
                If znak = "\"c Then
                    lomitka += 1
                    Continue For
                End If
                If znak = Chr(34) Then
                    sb.Append("\"c, lomitka * 2 + 1)
                Else
                    sb.Append("\"c, lomitka)
                End If
                lomitka = 0
                sb.Append(znak)
            Next
        End If
        sb.Append("\"c, lomitka * 2)
        sb.Append(Chr(34))
        Return sb.ToString()
    End Function
End Class
