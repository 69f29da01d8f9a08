Namespace Global.aaa
''' <summary>
''' Texts of the dive pages and of the live measurements, read from the same table as the
''' accessors in ado.vb (indices 3000 to 3017).
''' </summary>
Partial Friend Class ado
    Public Shared Function Text3000() As String
        Return If(CachedStrings(3000), DecodeString(3000, 300000, 4))
    End Function

    Public Shared Function Text3001() As String
        Return If(CachedStrings(3001), DecodeString(3001, 300004, 5))
    End Function

    Public Shared Function Text3002() As String
        Return If(CachedStrings(3002), DecodeString(3002, 300009, 11))
    End Function

    Public Shared Function Text3003() As String
        Return If(CachedStrings(3003), DecodeString(3003, 300020, 8))
    End Function

    Public Shared Function Text3004() As String
        Return If(CachedStrings(3004), DecodeString(3004, 300028, 3))
    End Function

    Public Shared Function Text3005() As String
        Return If(CachedStrings(3005), DecodeString(3005, 300031, 12))
    End Function

    Public Shared Function Text3006() As String
        Return If(CachedStrings(3006), DecodeString(3006, 300043, 1))
    End Function

    Public Shared Function Text3007() As String
        Return If(CachedStrings(3007), DecodeString(3007, 300044, 1))
    End Function

    Public Shared Function Text3008() As String
        Return If(CachedStrings(3008), DecodeString(3008, 300045, 1))
    End Function

    Public Shared Function Text3009() As String
        Return If(CachedStrings(3009), DecodeString(3009, 300046, 1))
    End Function

    Public Shared Function Text3010() As String
        Return If(CachedStrings(3010), DecodeString(3010, 300047, 20))
    End Function

    Public Shared Function Text3011() As String
        Return If(CachedStrings(3011), DecodeString(3011, 300067, 5))
    End Function

    Public Shared Function Text3012() As String
        Return If(CachedStrings(3012), DecodeString(3012, 300072, 5))
    End Function

    Public Shared Function Text3013() As String
        Return If(CachedStrings(3013), DecodeString(3013, 300077, 11))
    End Function

    Public Shared Function Text3014() As String
        Return If(CachedStrings(3014), DecodeString(3014, 300088, 10))
    End Function

    Public Shared Function Text3015() As String
        Return If(CachedStrings(3015), DecodeString(3015, 300098, 11))
    End Function

    Public Shared Function Text3016() As String
        Return If(CachedStrings(3016), DecodeString(3016, 300109, 5))
    End Function

    Public Shared Function Text3017() As String
        Return If(CachedStrings(3017), DecodeString(3017, 300114, 3))
    End Function
End Class
End Namespace
