Namespace Global.aaa
''' <summary>
''' Texts of the converters and file utilities of UtilityModule (number formats, path separators, file
''' extensions, size units, the image filter), read from the same table as the accessors in ado.vb
''' (indices 5100 to 5131).
''' </summary>
Partial Friend Class ado
    ''' <summary>
    ''' If with two operands returns CachedStrings(5100) when it is not Nothing, and only then calls
    ''' DecodeString. DecodeString gets the same index, a start of 410000 and 8, so the index and
    ''' the start must stay paired.
    ''' </summary>
    Public Shared Function Text5100() As String
        Return If(CachedStrings(5100), DecodeString(5100, 410000, 8))
    End Function

    ''' <summary>
    ''' In this block the start grows by 8 for each index: start = 410000 + 8 × (index − 5100). So
    ''' 5101 begins at 410008, right where the 8 of entry 5100 end.
    ''' </summary>
    Public Shared Function Text5101() As String
        Return If(CachedStrings(5101), DecodeString(5101, 410008, 8))
    End Function

    Public Shared Function Text5102() As String
        Return If(CachedStrings(5102), DecodeString(5102, 410016, 8))
    End Function

    Public Shared Function Text5103() As String
        Return If(CachedStrings(5103), DecodeString(5103, 410024, 8))
    End Function

    ''' <summary>
    ''' Worked example: 5104 − 5100 = 4, and 4 × 8 = 32, which gives the start 410032 passed here.
    ''' </summary>
    Public Shared Function Text5104() As String
        Return If(CachedStrings(5104), DecodeString(5104, 410032, 8))
    End Function

    Public Shared Function Text5105() As String
        Return If(CachedStrings(5105), DecodeString(5105, 410040, 8))
    End Function

    Public Shared Function Text5106() As String
        Return If(CachedStrings(5106), DecodeString(5106, 410048, 8))
    End Function

    Public Shared Function Text5107() As String
        Return If(CachedStrings(5107), DecodeString(5107, 410056, 8))
    End Function

    Public Shared Function Text5108() As String
        Return If(CachedStrings(5108), DecodeString(5108, 410064, 8))
    End Function

    Public Shared Function Text5109() As String
        Return If(CachedStrings(5109), DecodeString(5109, 410072, 8))
    End Function

    ''' <summary>
    ''' 5110 gives 410000 + 8 × 10 = 410080. An index whose start breaks this rule would read part
    ''' of a neighbouring entry's span.
    ''' </summary>
    Public Shared Function Text5110() As String
        Return If(CachedStrings(5110), DecodeString(5110, 410080, 8))
    End Function

    Public Shared Function Text5111() As String
        Return If(CachedStrings(5111), DecodeString(5111, 410088, 8))
    End Function

    Public Shared Function Text5112() As String
        Return If(CachedStrings(5112), DecodeString(5112, 410096, 8))
    End Function

    ''' <summary>
    ''' Each start is written out per accessor rather than computed from the index. Renumbering or
    ''' inserting an accessor therefore means rewriting its start, and every start after it, by
    ''' hand.
    ''' </summary>
    Public Shared Function Text5113() As String
        Return If(CachedStrings(5113), DecodeString(5113, 410104, 8))
    End Function

    Public Shared Function Text5114() As String
        Return If(CachedStrings(5114), DecodeString(5114, 410112, 8))
    End Function

    Public Shared Function Text5115() As String
        Return If(CachedStrings(5115), DecodeString(5115, 410120, 8))
    End Function

    Public Shared Function Text5116() As String
        Return If(CachedStrings(5116), DecodeString(5116, 410128, 8))
    End Function

    Public Shared Function Text5117() As String
        Return If(CachedStrings(5117), DecodeString(5117, 410136, 8))
    End Function

    Public Shared Function Text5118() As String
        Return If(CachedStrings(5118), DecodeString(5118, 410144, 8))
    End Function

    Public Shared Function Text5119() As String
        Return If(CachedStrings(5119), DecodeString(5119, 410152, 8))
    End Function

    ''' <summary>
    ''' Check: 5120 − 5100 = 20, and 20 × 8 = 160, so the start is 410160. Every accessor in this
    ''' block passes the same third argument, 8.
    ''' </summary>
    Public Shared Function Text5120() As String
        Return If(CachedStrings(5120), DecodeString(5120, 410160, 8))
    End Function

    Public Shared Function Text5121() As String
        Return If(CachedStrings(5121), DecodeString(5121, 410168, 8))
    End Function

    Public Shared Function Text5122() As String
        Return If(CachedStrings(5122), DecodeString(5122, 410176, 8))
    End Function

    Public Shared Function Text5123() As String
        Return If(CachedStrings(5123), DecodeString(5123, 410184, 8))
    End Function

    Public Shared Function Text5124() As String
        Return If(CachedStrings(5124), DecodeString(5124, 410192, 8))
    End Function

    Public Shared Function Text5125() As String
        Return If(CachedStrings(5125), DecodeString(5125, 410200, 8))
    End Function

    ''' <summary>
    ''' 5126 gives 410000 + 8 × 26 = 410208. Its index 5126 is passed twice, once to CachedStrings
    ''' and once to DecodeString, and both must agree.
    ''' </summary>
    Public Shared Function Text5126() As String
        Return If(CachedStrings(5126), DecodeString(5126, 410208, 8))
    End Function

    Public Shared Function Text5127() As String
        Return If(CachedStrings(5127), DecodeString(5127, 410216, 8))
    End Function

    Public Shared Function Text5128() As String
        Return If(CachedStrings(5128), DecodeString(5128, 410224, 8))
    End Function

    Public Shared Function Text5129() As String
        Return If(CachedStrings(5129), DecodeString(5129, 410232, 8))
    End Function

    Public Shared Function Text5130() As String
        Return If(CachedStrings(5130), DecodeString(5130, 410240, 8))
    End Function

    ''' <summary>
    ''' 5131 is the last of 32 entries, counting 5100 through 5131. Its start is 410248, and 410248
    ''' + 8 = 410256, where this block's span ends.
    ''' </summary>
    Public Shared Function Text5131() As String
        Return If(CachedStrings(5131), DecodeString(5131, 410248, 8))
    End Function

End Class
End Namespace
