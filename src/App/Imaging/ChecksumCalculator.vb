' Computes a 16-bit checksum of a key string, by default read from a value under the current
' user's registry hive. It runs a caller-supplied postfix expression once per key character,
' feeding each result into the next round. ComputeChecksum fills three placeholders per round;
' EvaluateExpression splits the text into a stack that EvaluateTokens consumes from the end. The
' hex overloads turn any failure into an empty string, while the integer overloads let exceptions
' reach the caller. Option Compare Text makes the operator matches in Select Case
' case-insensitive.
Option Compare Text

Imports App.Resources2

Namespace App.Imaging

    Partial Public Class ChecksumCalculator
        ''' <summary>
        ''' Returns Nothing when either the subkey or the named value is absent, so the one-argument
        ''' overloads then pass a null key.
        ''' </summary>
        Public Shared Function ReadRegistryValue() As String
            Dim registryKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(ProcessMemoryHelper.ReadEncodedString(5348))
            If registryKey Is Nothing Then
                Return Nothing
            End If
            Dim value As Object = registryKey.GetValue(ProcessMemoryHelper.ReadEncodedString(5388))
            If value Is Nothing Then
                Return Nothing
            End If
            Return CType(value, String)
        End Function

        Public Shared Function ComputeHexChecksum(ByVal expression As String) As String
            ' A missing registry value reaches ComputeChecksum as a null key, and the overload
            ' below turns the resulting exception into an empty string.
            Return ComputeHexChecksum(expression, ReadRegistryValue())
        End Function

        Public Shared Function ComputeHexChecksum(ByVal expression As String, ByVal key As String) As String
            Dim result As String
            Try
                ' Any exception from validation, evaluation or arithmetic such as division by zero
                ' is swallowed and reported as String.Empty.
                result = ComputeChecksum(expression, key).ToString(ProcessMemoryHelper.ReadEncodedString(5400))
            Catch ex As Exception
                result = String.Empty
            End Try
            Return result
        End Function

        Public Shared Function ComputeChecksum(ByVal expression As String) As Integer
            ' Unlike ComputeHexChecksum, exceptions from a missing key or a bad expression reach
            ' the caller.
            Return ComputeChecksum(expression, ReadRegistryValue())
        End Function

        Public Shared Function ComputeChecksum(ByVal expression As String, ByVal key As String) As Integer
            Dim result As Integer
            Dim keyChars() As Char = Nothing
            If ProcessMemoryHelper.MatchesSignature(88) Then
            Else
                If String.IsNullOrEmpty(expression) Then Throw New InvalidExpressionException
                expression = expression.ToLower
                If String.IsNullOrEmpty(key) Then Throw New NullReferenceException
                ' Keys longer than ten characters keep only their first and last five, so
                ' ABCDEFGHIJKL becomes ABCDEHIJKL and the loop runs ten times.
                If key.Length > 10 Then key = key.Substring(0, 5) & key.Substring(key.Length - 5)
                keyChars = key.ToCharArray
                ' Seeds the value that the third placeholder carries into the first round.
                result = 0
            End If
            Dim index As Integer, substituted As String
            For index = 0 To keyChars.Length - 1
                ' Each round substitutes the round index, the key character's code and the
                ' previous result; String.Replace is ordinal, so Option Compare Text does not
                ' affect these matches.
                substituted = expression.Replace(ProcessMemoryHelper.ReadEncodedString(5414), index.ToString).Replace(ProcessMemoryHelper.ReadEncodedString(5420), Asc(keyChars(index)).ToString).Replace(ProcessMemoryHelper.ReadEncodedString(5426), result.ToString)
                result = EvaluateExpression(substituted)
            Next
            ' Keeps the low 16 bits: 70000 becomes 4464 and -1 becomes 65535.
            Return result And &HFFFF
        End Function

        Private Shared Function EvaluateExpression(ByVal expression As String) As Integer
            If String.IsNullOrEmpty(expression) Then Return 0
            Dim result As Integer
            Dim separators() As Char = {" "c, ControlChars.Tab}
            ' The Stack constructor pushes tokens in order, so Peek sees the last token; repeated
            ' separators leave empty tokens that both evaluators skip.
            Dim tokens As New Stack(Of String)(expression.Split(separators))
            If tokens.Count = 0 Then Return 0
            result = EvaluateTokens(tokens)
            While tokens.Count > 0 AndAlso String.IsNullOrEmpty(tokens.Peek)
                tokens.Pop()
            End While
            ' Leftover non-empty tokens mean the operators did not consume every operand.
            If tokens.Count <> 0 Then Throw New InvalidExpressionException
            Return result
        End Function

        Private Shared Function EvaluateTokens(ByVal tokens As Stack(Of String)) As Integer
            While tokens.Count > 0 AndAlso String.IsNullOrEmpty(tokens.Peek)
                tokens.Pop()
            End While
            If tokens.Count = 0 Then Throw New InvalidExpressionException
            Dim result As Integer
            ' For 3 4 X with X a binary operator, X is popped first, then 4 becomes right and 3
            ' becomes left.
            Dim token As String = tokens.Pop
            Dim number As Integer
            ' Text that IsNumeric accepts but Integer.TryParse rejects is matched as an operator,
            ' and fails there unless it names one.
            If IsNumeric(token) AndAlso Integer.TryParse(token, number) Then Return number
            ' Comparison and logical cases set 1 only when true, so this zero is their false
            ' result.
            result = 0
            Dim right As Integer = EvaluateTokens(tokens)
            Dim left As Integer
            Select Case token
                ' The first two cases take one operand: a bitwise complement, and a logical not
                ' giving 1 for zero.
                Case ProcessMemoryHelper.ReadEncodedString(5436)
                    result = Not right
                Case ProcessMemoryHelper.ReadEncodedString(5442)
                    If right = 0 Then result = 1
                Case Else
                    left = EvaluateTokens(tokens)
                    Select Case token
                        Case ProcessMemoryHelper.ReadEncodedString(5448)
                            result = left + right
                        Case ProcessMemoryHelper.ReadEncodedString(5454)
                            result = left - right
                        Case ProcessMemoryHelper.ReadEncodedString(5460)
                            result = left * right
                        Case ProcessMemoryHelper.ReadEncodedString(5466)
                            ' A zero right operand throws here and in the Mod case.
                            result = left \ right
                        Case ProcessMemoryHelper.ReadEncodedString(5472)
                            result = left Mod right
                        Case ProcessMemoryHelper.ReadEncodedString(5478)
                            result = left << right
                        Case ProcessMemoryHelper.ReadEncodedString(5486)
                            result = left >> right
                        Case ProcessMemoryHelper.ReadEncodedString(5494)
                            result = (left And right)
                        Case ProcessMemoryHelper.ReadEncodedString(5500)
                            result = (left Or right)
                        Case ProcessMemoryHelper.ReadEncodedString(5506)
                            If left <> 0 And right <> 0 Then result = 1
                        Case ProcessMemoryHelper.ReadEncodedString(5514)
                            If left <> 0 Or right <> 0 Then result = 1
                        Case ProcessMemoryHelper.ReadEncodedString(5522)
                            If left = right Then result = 1
                        Case ProcessMemoryHelper.ReadEncodedString(5530)
                            If left <> right Then result = 1
                        Case ProcessMemoryHelper.ReadEncodedString(5538)
                            If left >= right Then result = 1
                        Case ProcessMemoryHelper.ReadEncodedString(5546)
                            If left <= right Then result = 1
                        Case ProcessMemoryHelper.ReadEncodedString(5554)
                            If left > right Then result = 1
                        Case ProcessMemoryHelper.ReadEncodedString(5560)
                            If left < right Then result = 1
                        Case Else
                            ' Unknown tokens land here, including numeric text too large for
                            ' Integer.
                            Throw New InvalidExpressionException
                    End Select
            End Select
            Return result
        End Function
    End Class

End Namespace
