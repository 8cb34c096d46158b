Public Class clsTitleCase

    ''' <summary>
    ''' Matching ignores case. These words stay lowercase unless they start or end the title, or
    ''' start or end a hyphenated word at either end of the title.
    ''' </summary>
    Private Shared ReadOnly SmallWords As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {"a", "an", "the", "and", "but", "or", "nor", "for", "so", "yet", "at", "by", "in", "of", "on", "to", "up", "off", "as"}
    ''' <summary>
    ''' Where it's easier to check if something IS a roman numeral.
    ''' </summary>
    Private Shared ReadOnly RomanNumerals As New HashSet(Of String) From {
        "I", "II", "III", "IV", "V", "VI", "VII", "VIII", "IX", "X",
        "XI", "XII", "XIII", "XIV", "XV", "XVI", "XVII", "XVIII", "XIX", "XX",
        "XXI", "XXII", "XXIII", "XXIV", "XXV", "XXVI", "XXVII", "XXVIII", "XXIX", "XXX"
    }

#Region "Methods"

    ''' <summary>
    ''' Converts the given string into titlecase
    ''' </summary>
    ''' <param name="input">The input string</param>
    ''' <returns>Converted string</returns>
    ''' <remarks>
    ''' This is to attempt and fix implementation weirdness in built-in 
    ''' VB.net StrConv function. It should properly convert the first letter 
    ''' of every word in a string into titlecase, except if specific 
    ''' combinations of Roman Numerals occur
    ''' </remarks>
    Public Shared Function ToTitleCase(input As String) As String
        ' Null, empty or whitespace input is returned unchanged. If anything throws, the original
        ' input is returned.
        Dim ret As String = input
        Try
            If Not String.IsNullOrWhiteSpace(input) Then
                ' Split the string into words
                Dim words As String() = input.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
                ' Words are split on spaces only, so a run of spaces joins back as a single space,
                ' and tabs stay inside words.
                Dim results As New List(Of String)
                ' Remember where the last element is
                Dim l As Integer = words.Length - 1
                For li As Integer = 0 To l
                    Dim thisword As String = words(li)
                    ' It's the first or last entry that will determine whether 'small words' are capitalised or not
                    Dim isFirst As Boolean = li = 0
                    Dim isLast As Boolean = li = words.Length - 1
                    Dim preString As String = ""
                    Dim postString As String = ""
                    ' Remove beginning punctuation to preString
                    While thisword.Length > 0 AndAlso Not Char.IsLetterOrDigit(thisword.Chars(0))
                        ' Leading punctuation is kept aside so the first letter can be
                        ' capitalised, e.g. "(the" gives "(" and "the". A word made only of
                        ' punctuation ends up empty here and is rebuilt unchanged.
                        preString &= thisword.Chars(0)
                        thisword = thisword.Substring(1)
                    End While
                    ' Remove ending punctuation to postString
                    While thisword.Length > 0 AndAlso Not Char.IsLetterOrDigit(thisword.Chars(thisword.Length - 1))
                        postString = thisword.Chars(thisword.Length - 1) & postString
                        thisword = thisword.Substring(0, thisword.Length - 1)
                    End While
                    ' Do the main conversion
                    Dim converted As String
                    ' This test runs after the punctuation is stripped, so a trailing "-" sits in
                    ' postString and does not count as a hyphenated word.
                    If thisword.Contains("-") Then
                        converted = ProcessHyphenatedWord(thisword, isFirst, isLast)
                    Else
                        converted = ProcessWord(thisword, isFirst, isLast)
                    End If
                    ' Push the whole thing back together and add it to the list
                    results.Add(preString & converted & postString)
                Next
                ' Join our results back together
                ret = String.Join(" ", results)
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
        Return ret
    End Function

    ''' <summary>
    ''' Processes a hyphenated word and returns the string in the correct format
    ''' e.g. arrow-in-the-head ==> Arrow-in-the-Head
    ''' </summary>
    ''' <param name="word">The word to be processed</param>
    ''' <param name="isFirst">True if this is the first word of a sentence</param>
    ''' <param name="isLast">True if this is the last word of a sentence</param>
    ''' <returns>The word in the correct format</returns>
    ''' <remarks>If any word is in the smallwords list, this will override</remarks>
    Private Shared Function ProcessHyphenatedWord(word As String, isFirst As Boolean, isLast As Boolean) As String
        Dim ret As String = word
        Try
            ' Remember where the last element is
            Dim words As String() = word.Split(New Char() {"-"c})
            Dim l As Integer = words.Length - 1
            For li As Integer = 0 To l
                Dim wrd As String = words(li)
                ' It's the first or last entry that will determine whether 'small words' are capitalised or not
                Dim isFirstWord As Boolean = li = 0
                Dim isLastWord As Boolean = li = words.Length - 1
                ' Matching ignores case, but the word is returned exactly as given.
                If IsRomanNumeral(wrd) OrElse IsAllCaps(wrd) Then
                    words(li) = wrd
                Else
                    ' A small word is capitalised only as the first part of the title's first word
                    ' or the last part of its last word. A middle word such as "arrow-in-the-head"
                    ' becomes "Arrow-in-the-Head".
                    If (isFirst AndAlso isFirstWord) OrElse (isLast AndAlso isLastWord) OrElse Not SmallWords.Contains(wrd.ToLower) Then
                        ' Capitalise the word
                        words(li) = CapitalizeWord(wrd)
                    Else
                        words(li) = wrd.ToLower
                    End If
                End If
            Next
            ret = String.Join("-", words)
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
        Return ret
    End Function

    ''' <summary>
    ''' Processes a single word and returns it in the correct format
    ''' e.g. abc ==> Abc
    ''' </summary>
    ''' <param name="word">The word to be processed</param>
    ''' <param name="isFirst">True if this is the first word of a sentence</param>
    ''' <param name="isLast">True if this is the last word of a sentence</param>
    ''' <returns>The word in the correct format</returns>
    Private Shared Function ProcessWord(word As String, isFirst As Boolean, isLast As Boolean) As String
        Dim ret As String = word
        Try
            If IsRomanNumeral(word) OrElse IsAllCaps(word) Then
                ret = word
            Else
                If isFirst OrElse isLast OrElse Not SmallWords.Contains(word.ToLower) Then
                    ' Capitalise the word
                    ret = CapitalizeWord(word)
                Else
                    ret = word.ToLower
                End If
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
        Return ret
    End Function

    ''' <summary>
    ''' Return a capitalised word, taking care of single letters too
    ''' e.g. "a" ==> "A" or "foo" ==> "Foo"
    ''' </summary>
    Private Shared Function CapitalizeWord(word As String) As String
        Dim ret As String = word
        Try
            If Not String.IsNullOrEmpty(word) Then
                If word.Length = 1 Then
                    ret = Char.ToUpper(word.Chars(0))
                Else
                    ' The rest of the word is lowercased, so "McQueen" becomes "Mcqueen" unless
                    ' the whole word is in capitals.
                    ret = Char.ToUpper(word.Chars(0)) & word.Substring(1).ToLower
                End If
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
        Return ret
    End Function

    ''' <summary>
    ''' Checks if a given word is all capitals. "IT" would return true, "It" would return false
    ''' </summary>
    Private Shared Function IsAllCaps(word As String) As Boolean
        Dim ret As Boolean
        Try
            ' Single letters are excluded, so a lone "A" is not kept as typed and falls through to
            ' the small word rules, e.g. it becomes "a" mid-title.
            ret = word.All(Function(c) Char.IsUpper(c)) AndAlso word.Length > 1
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
        Return ret
    End Function

    ''' <summary>
    ''' Checks if a given word element is a roman numeral
    ''' </summary>
    ''' <remarks>
    ''' If we're being smart - rather than doing a regex check, just maintain
    ''' a list of roman numerals. Easier - we're only likely to be using them
    ''' in movie sequels
    ''' </remarks>
    Private Shared Function IsRomanNumeral(word As String) As Boolean
        Dim ret As Boolean
        Try
            ret = RomanNumerals.Contains(word.ToUpper)
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
        Return ret
    End Function

#End Region

End Class
