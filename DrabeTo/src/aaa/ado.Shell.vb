Namespace Global.aaa
''' <summary>
''' Texts of the shell's short holders (TextResources.StringTable, aRes, C_ML), read from the same
''' table as the accessors in ado.vb (indices 5000 to 5005).
''' </summary>
Partial Friend Class ado
    Public Shared Function Text5000() As String
        Return If(CachedStrings(5000), DecodeString(5000, 500000, 10))
    End Function

    Public Shared Function Text5001() As String
        Return If(CachedStrings(5001), DecodeString(5001, 500010, 7))
    End Function

    Public Shared Function Text5002() As String
        Return If(CachedStrings(5002), DecodeString(5002, 500017, 7))
    End Function

    Public Shared Function Text5003() As String
        Return If(CachedStrings(5003), DecodeString(5003, 500024, 17))
    End Function

    Public Shared Function Text5004() As String
        Return If(CachedStrings(5004), DecodeString(5004, 500041, 12))
    End Function

    Public Shared Function Text5005() As String
        Return If(CachedStrings(5005), DecodeString(5005, 500053, 9))
    End Function
End Class
End Namespace
