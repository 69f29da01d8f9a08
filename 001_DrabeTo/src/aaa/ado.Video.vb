Namespace Global.aaa
''' <summary>
''' Texts of the local stream server (UtilityModule.vb): its status lines, headers, routes and pages,
''' read from the same table as the accessors in ado.vb (indices 5000 to 5022).
''' </summary>
Partial Friend Class ado
    Public Shared Function Gb() As String
        Return If(CachedStrings(5000), DecodeString(5000, 500000, 24))
    End Function

    Public Shared Function GC() As String
        Return If(CachedStrings(5001), DecodeString(5001, 500024, 8))
    End Function

    Public Shared Function GD() As String
        Return If(CachedStrings(5002), DecodeString(5002, 500032, 16))
    End Function

    Public Shared Function GE() As String
        Return If(CachedStrings(5003), DecodeString(5003, 500048, 8))
    End Function

    Public Shared Function GF() As String
        Return If(CachedStrings(5004), DecodeString(5004, 500056, 12))
    End Function

    Public Shared Function GG() As String
        Return If(CachedStrings(5005), DecodeString(5005, 500068, 14))
    End Function

    Public Shared Function GH() As String
        Return If(CachedStrings(5006), DecodeString(5006, 500082, 1))
    End Function

    Public Shared Function GI() As String
        Return If(CachedStrings(5007), DecodeString(5007, 500083, 8))
    End Function

    Public Shared Function GJ() As String
        Return If(CachedStrings(5008), DecodeString(5008, 500091, 16))
    End Function

    Public Shared Function GK() As String
        Return If(CachedStrings(5009), DecodeString(5009, 500107, 5))
    End Function

    Public Shared Function GL() As String
        Return If(CachedStrings(5010), DecodeString(5010, 500112, 26))
    End Function

    Public Shared Function GM() As String
        Return If(CachedStrings(5011), DecodeString(5011, 500138, 30))
    End Function

    Public Shared Function GN() As String
        Return If(CachedStrings(5012), DecodeString(5012, 500168, 10))
    End Function

    Public Shared Function GO() As String
        Return If(CachedStrings(5013), DecodeString(5013, 500178, 1))
    End Function

    Public Shared Function GP() As String
        Return If(CachedStrings(5014), DecodeString(5014, 500179, 22))
    End Function

    Public Shared Function GQ() As String
        Return If(CachedStrings(5015), DecodeString(5015, 500201, 12))
    End Function

    Public Shared Function aM() As String
        Return If(CachedStrings(5016), DecodeString(5016, 500213, 19))
    End Function

    Public Shared Function [aS]() As String
        Return If(CachedStrings(5017), DecodeString(5017, 500232, 2))
    End Function

    Public Shared Function dV() As String
        Return If(CachedStrings(5018), DecodeString(5018, 500234, 12))
    End Function

    Public Shared Function fT() As String
        Return If(CachedStrings(5019), DecodeString(5019, 500246, 3))
    End Function

    Public Shared Function y() As String
        Return If(CachedStrings(5020), DecodeString(5020, 500249, 1))
    End Function

    Public Shared Function LocalStreamControls() As String
        Return If(CachedStrings(5021), DecodeString(5021, 500250, 512))
    End Function

    Public Shared Function LocalStreamInfo() As String
        Return If(CachedStrings(5022), DecodeString(5022, 500762, 512))
    End Function
End Class
End Namespace
