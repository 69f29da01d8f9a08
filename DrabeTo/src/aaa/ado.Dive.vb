Namespace Global.aaa
''' <summary>
''' Texts of the dive pages and of the live measurements, read from the same table as the
''' accessors in ado.vb (indices 4000 to 4017).
''' </summary>
Partial Friend Class ado
    ''' <summary>
    ''' Each accessor in this part uses the same lookup as the rest of the class, with indices 4000
    ''' to 4017 and second arguments starting at 400000. Each second argument is the previous one
    ''' plus the previous third argument, as in 400000 + 4 = 400004 for Text4001.
    ''' </summary>
    Public Shared Function Text4000() As String
        Return If(CachedStrings(4000), DecodeString(4000, 400000, 4))
    End Function

    Public Shared Function Text4001() As String
        Return If(CachedStrings(4001), DecodeString(4001, 400004, 5))
    End Function

    Public Shared Function Text4002() As String
        Return If(CachedStrings(4002), DecodeString(4002, 400009, 11))
    End Function

    Public Shared Function Text4003() As String
        Return If(CachedStrings(4003), DecodeString(4003, 400020, 8))
    End Function

    Public Shared Function Text4004() As String
        Return If(CachedStrings(4004), DecodeString(4004, 400028, 3))
    End Function

    Public Shared Function Text4005() As String
        Return If(CachedStrings(4005), DecodeString(4005, 400031, 12))
    End Function

    ''' <summary>
    ''' Text4006 to Text4009 pass a third argument of 1, so their second arguments step by one from
    ''' 400043 to 400046, and Text4010 starts at 400047.
    ''' </summary>
    Public Shared Function Text4006() As String
        Return If(CachedStrings(4006), DecodeString(4006, 400043, 1))
    End Function

    Public Shared Function Text4007() As String
        Return If(CachedStrings(4007), DecodeString(4007, 400044, 1))
    End Function

    Public Shared Function Text4008() As String
        Return If(CachedStrings(4008), DecodeString(4008, 400045, 1))
    End Function

    Public Shared Function Text4009() As String
        Return If(CachedStrings(4009), DecodeString(4009, 400046, 1))
    End Function

    ''' <summary>
    ''' Text4010 passes 20, the largest third argument in this part; 400047 + 20 = 400067 for
    ''' Text4011.
    ''' </summary>
    Public Shared Function Text4010() As String
        Return If(CachedStrings(4010), DecodeString(4010, 400047, 20))
    End Function

    Public Shared Function Text4011() As String
        Return If(CachedStrings(4011), DecodeString(4011, 400067, 5))
    End Function

    Public Shared Function Text4012() As String
        Return If(CachedStrings(4012), DecodeString(4012, 400072, 5))
    End Function

    Public Shared Function Text4013() As String
        Return If(CachedStrings(4013), DecodeString(4013, 400077, 11))
    End Function

    Public Shared Function Text4014() As String
        Return If(CachedStrings(4014), DecodeString(4014, 400088, 10))
    End Function

    Public Shared Function Text4015() As String
        Return If(CachedStrings(4015), DecodeString(4015, 400098, 11))
    End Function

    Public Shared Function Text4016() As String
        Return If(CachedStrings(4016), DecodeString(4016, 400109, 5))
    End Function

    ''' <summary>
    ''' Text4017 closes this part: 400114 + 3 = 400117, a span of 117 over 18 accessors.
    ''' </summary>
    Public Shared Function Text4017() As String
        Return If(CachedStrings(4017), DecodeString(4017, 400114, 3))
    End Function
End Class
End Namespace
