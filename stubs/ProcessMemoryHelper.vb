' Stand-in for the obfuscator's runtime that the program's files call. The real one decodes hidden
' strings and checks signatures from data that is not in this repository; this one decodes nothing.
' ReadEncodedString(n) answers "s" followed by the digits of n (never the hidden text), and
' MatchesSignature answers False for every n: this build carries no signature of the maker's.
Namespace App.Resources2
    Public NotInheritable Class ProcessMemoryHelper
        Private Sub New()
        End Sub

        Public Shared Function ReadEncodedString(ByVal offset As Integer) As String
            Return "s" & offset.ToString(Globalization.CultureInfo.InvariantCulture)
        End Function

        Public Shared Function MatchesSignature(ByVal n As Integer) As Boolean
            Return False
        End Function
    End Class
End Namespace
