' Stand-in for the grid vendor's Infragistics.Win.UltraWinMaskedEdit: input masks.
Namespace Infragistics.Win.UltraWinMaskedEdit

    ' Which characters a masked text keeps: only the entered ones (Raw), also the mask's literals,
    ' also prompt characters for empty positions, or both.
    Public Enum MaskMode
        Raw = 0
        IncludeLiterals = 1
        IncludePromptChars = 2
        IncludeBoth = 3
    End Enum

    Public Enum PropertyIds
        DisplayStyle = 0
    End Enum

    ' A parsed input mask. Placeholders: # digit, 9 digit or space, A letter or digit, a letter,
    ' digit or space, & any character, C any character or space, ? letter or space, L letter;
    ' > and < make the following letters upper or lower case; \ makes the next character literal;
    ' every other character is a literal.
    Public Class ParsedMask
        Private Structure Position
            Public IsLiteral As Boolean
            Public Ch As Char
            Public CaseShift As Integer
        End Structure

        Private ReadOnly positions As New List(Of Position)

        Public Sub New(mask As String)
            Dim caseShift As Integer = 0
            Dim i As Integer = 0
            Dim m As String = If(mask, String.Empty)
            While i < m.Length
                Dim c As Char = m(i)
                Select Case c
                    Case ">"c : caseShift = 1
                    Case "<"c : caseShift = -1
                    Case "\"c
                        If i + 1 < m.Length Then
                            i += 1
                            positions.Add(New Position With {.IsLiteral = True, .Ch = m(i)})
                        End If
                    Case "#"c, "9"c, "A"c, "a"c, "&"c, "C"c, "?"c, "L"c
                        positions.Add(New Position With {.IsLiteral = False, .Ch = c, .CaseShift = caseShift})
                    Case Else
                        positions.Add(New Position With {.IsLiteral = True, .Ch = c})
                End Select
                i += 1
            End While
        End Sub

        Private Shared Function Accepts(placeholder As Char, c As Char) As Boolean
            Select Case placeholder
                Case "#"c : Return Char.IsDigit(c)
                Case "9"c : Return Char.IsDigit(c) OrElse c = " "c
                Case "A"c : Return Char.IsLetterOrDigit(c)
                Case "a"c : Return Char.IsLetterOrDigit(c) OrElse c = " "c
                Case "?"c : Return Char.IsLetter(c) OrElse c = " "c
                Case "L"c : Return Char.IsLetter(c)
                Case Else : Return True
            End Select
        End Function

        ' Fits text into the mask and returns it as mode asks; empty positions show promptChar (modes
        ' with prompt characters) or padChar. indexOfFirstInvalidCharacter is the index in text of
        ' the first character no position accepted (-1 if none).
        Public Function ApplyMask(text As String, mode As MaskMode, promptChar As Char, padChar As Char, ByRef indexOfFirstInvalidCharacter As Integer) As String
            indexOfFirstInvalidCharacter = -1
            Dim source As String = If(text, String.Empty)
            Dim result As New System.Text.StringBuilder()
            Dim withLiterals As Boolean = mode = MaskMode.IncludeLiterals OrElse mode = MaskMode.IncludeBoth
            Dim withPrompts As Boolean = mode = MaskMode.IncludePromptChars OrElse mode = MaskMode.IncludeBoth
            Dim k As Integer = 0
            For Each p As Position In positions
                If p.IsLiteral Then
                    If k < source.Length AndAlso source(k) = p.Ch Then k += 1
                    If withLiterals Then result.Append(p.Ch)
                    Continue For
                End If
                Dim placed As Boolean = False
                While k < source.Length AndAlso Not placed
                    Dim c As Char = source(k)
                    If c = promptChar OrElse c = padChar Then
                        k += 1
                        Exit While
                    End If
                    If Accepts(p.Ch, c) Then
                        If p.CaseShift > 0 Then c = Char.ToUpper(c) Else If p.CaseShift < 0 Then c = Char.ToLower(c)
                        result.Append(c)
                        placed = True
                    ElseIf indexOfFirstInvalidCharacter < 0 Then
                        indexOfFirstInvalidCharacter = k
                    End If
                    k += 1
                End While
                If Not placed Then
                    Dim fill As Char = If(withPrompts, promptChar, padChar)
                    If fill <> ChrW(0) Then result.Append(fill)
                End If
            Next
            If indexOfFirstInvalidCharacter < 0 AndAlso k < source.Length Then indexOfFirstInvalidCharacter = k
            Return result.ToString()
        End Function
    End Class

End Namespace
