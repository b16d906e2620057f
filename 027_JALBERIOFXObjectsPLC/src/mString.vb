Module mString
    Function strdell(ByVal c As Integer, ByRef s As String) As Integer
        '     FUNCTION		delete from the string all chars starting at c.
        '/		PARAMETERS		c  : first char deleted from string.(First char = 0)
        '/						s  : deleted.
        '/		RETURN CODES	The position of the first char.
        '/						-1 : invalid first char.

        If (c < 0) Then Return (-1)                '/ error return code.
        ' A start at or past the end returns -2 and leaves s unchanged.
        If (c >= Len(s)) Then Return (-2)
        '/
        If (c = 0) Then
            s = ""
            Return (0)
        Else
            s = Mid(s, 1, c)
            '/
            Return (c)
        End If

    End Function

    Function strwdx(ByVal st As Integer, ByVal k As Integer, ByVal s As String, ByRef a As String) As Integer
        '     FUNCTION		detacha word, head by blanks, from a string pointed
        '/						by s and copy it to a string pointed by a.  The word
        '/						is identified as a group of chars without(blanks and tabs)
        '/
        '/						"word1   word2   word3 and word4"
        '/
        '/						Caller decides which word is returned by indicating
        '/						the occurrence of the word to be looked for.
        '/
        '/		PARAMETERS		st : start of the word.
        '/						k  : number of words passed starting at the given occurrence.
        '/						s: string to be checked.
        '/						a: address to return the word.
        '/						the given word (a null string when the word doesn't exist)
        '/						-1 : Count of words passed is less than 0.
        '/						-4 : invalid start of the word.

        Dim seps As String              '/ One sep
        Dim sepc() As Char              '/ Array of seperators
        Dim wds As String               '/ One word
        Dim res As String = ""          '/ Result word(s) (for destination A)
        Dim Wrds() As String = Nothing  '/ Array of words
        Dim wrdcnt As Integer           '/ Counter of words 
        Dim cntword As Integer          '/ Loop if Array of words

        '/ check for invalid start
        If (st < 1) Then Return (-4)   '/ error return code.

        '/ check for number of passed words
        If (k < 0) Then Return (-1)    '/ error return code.
        ' Returns before touching a, so a keeps whatever value it had.
        If (k = 0) Then Return (0)     '/ 0 words requested: exit function with no word.

        '/ Start checking..
        seps = " " + Chr(9)            '/ blanks and tabs
        sepc = seps.ToCharArray()

        '/ Get the words in the Source string (s)
        Wrds = s.Split(sepc)
        wrdcnt = 1
        cntword = 0
        '/
        For Each wds In Wrds

            '/ skip ahead past leading blanks and tabs
            If (Len(wds) <> 0) Then
                ' Words are joined with no separator, so k = 2 on "A  B C" from st = 1 gives "AB".
                If ((wrdcnt >= st) And (cntword < k)) Then
                    res = res + wds
                    cntword = cntword + 1
                End If
                wrdcnt = wrdcnt + 1
            End If

        Next
        a = res
        ' Returns k whenever st >= 1 and k >= 1, even if fewer words exist, so a missing word
        ' shows only as an empty a.
        Return (k)

    End Function

End Module
