Namespace Global.aaa
''' <summary>
''' Texts of the local stream server (UtilityModule.vb): its status lines, headers, routes and pages,
''' read from the same table as the accessors in ado.vb (indices 6000 to 6037).
''' </summary>
Partial Friend Class ado
    ''' <summary>
    ''' The pattern is the same as in the 5100 block, cache first and then DecodeString, but the
    ''' entries here differ in size. Each start is the previous start plus the previous third
    ''' argument, counting from 600000 for index 6000.
    ''' </summary>
    Public Shared Function Text6000() As String
        Return If(CachedStrings(6000), DecodeString(6000, 600000, 24))
    End Function

    ''' <summary>
    ''' 600000 + 24 = 600024, so 6001 begins exactly where the 24 of entry 6000 end. Its own 8 bring
    ''' the next start to 600032.
    ''' </summary>
    Public Shared Function Text6001() As String
        Return If(CachedStrings(6001), DecodeString(6001, 600024, 8))
    End Function

    Public Shared Function Text6002() As String
        Return If(CachedStrings(6002), DecodeString(6002, 600032, 9))
    End Function

    ''' <summary>
    ''' Because each start depends on all the sizes before it, changing one third argument shifts
    ''' every later start. All following accessors must then be updated together.
    ''' </summary>
    Public Shared Function Text6003() As String
        Return If(CachedStrings(6003), DecodeString(6003, 600041, 16))
    End Function

    ''' <summary>
    ''' 6003 starts at 600041 and takes 16, so 6004 starts at 600057. Its 2 put 6005 at 600059.
    ''' </summary>
    Public Shared Function Text6004() As String
        Return If(CachedStrings(6004), DecodeString(6004, 600057, 2))
    End Function

    Public Shared Function Text6005() As String
        Return If(CachedStrings(6005), DecodeString(6005, 600059, 28))
    End Function

    Public Shared Function Text6006() As String
        Return If(CachedStrings(6006), DecodeString(6006, 600087, 16))
    End Function

    Public Shared Function Text6007() As String
        Return If(CachedStrings(6007), DecodeString(6007, 600103, 16))
    End Function

    Public Shared Function Text6008() As String
        Return If(CachedStrings(6008), DecodeString(6008, 600119, 26))
    End Function

    Public Shared Function Text6009() As String
        Return If(CachedStrings(6009), DecodeString(6009, 600145, 19))
    End Function

    Public Shared Function Text6010() As String
        Return If(CachedStrings(6010), DecodeString(6010, 600164, 3))
    End Function

    Public Shared Function Text6011() As String
        Return If(CachedStrings(6011), DecodeString(6011, 600167, 15))
    End Function

    Public Shared Function Text6012() As String
        Return If(CachedStrings(6012), DecodeString(6012, 600182, 24))
    End Function

    ''' <summary>
    ''' 6012 starts at 600182 and takes 24, which lands on 600206 for this entry. 6013 takes only 1,
    ''' as 6028 does, so 6014 starts at 600207.
    ''' </summary>
    Public Shared Function Text6013() As String
        Return If(CachedStrings(6013), DecodeString(6013, 600206, 1))
    End Function

    Public Shared Function Text6014() As String
        Return If(CachedStrings(6014), DecodeString(6014, 600207, 6))
    End Function

    Public Shared Function Text6015() As String
        Return If(CachedStrings(6015), DecodeString(6015, 600213, 7))
    End Function

    Public Shared Function Text6016() As String
        Return If(CachedStrings(6016), DecodeString(6016, 600220, 3))
    End Function

    Public Shared Function Text6017() As String
        Return If(CachedStrings(6017), DecodeString(6017, 600223, 6))
    End Function

    Public Shared Function Text6018() As String
        Return If(CachedStrings(6018), DecodeString(6018, 600229, 9))
    End Function

    Public Shared Function Text6019() As String
        Return If(CachedStrings(6019), DecodeString(6019, 600238, 13))
    End Function

    Public Shared Function Text6020() As String
        Return If(CachedStrings(6020), DecodeString(6020, 600251, 5))
    End Function

    ''' <summary>
    ''' 6020 at 600251 plus 5 gives this start, 600256. Its 40 carry the next start to 600296 for
    ''' 6022.
    ''' </summary>
    Public Shared Function Text6021() As String
        Return If(CachedStrings(6021), DecodeString(6021, 600256, 40))
    End Function

    Public Shared Function Text6022() As String
        Return If(CachedStrings(6022), DecodeString(6022, 600296, 14))
    End Function

    Public Shared Function Text6023() As String
        Return If(CachedStrings(6023), DecodeString(6023, 600310, 12))
    End Function

    Public Shared Function Text6024() As String
        Return If(CachedStrings(6024), DecodeString(6024, 600322, 29))
    End Function

    ''' <summary>
    ''' 6024 ends at 600322 + 29 = 600351, which is where 6025 starts. Its 5 then put 6026 at
    ''' 600356.
    ''' </summary>
    Public Shared Function Text6025() As String
        Return If(CachedStrings(6025), DecodeString(6025, 600351, 5))
    End Function

    Public Shared Function Text6026() As String
        Return If(CachedStrings(6026), DecodeString(6026, 600356, 9))
    End Function

    Public Shared Function Text6027() As String
        Return If(CachedStrings(6027), DecodeString(6027, 600365, 22))
    End Function

    Public Shared Function Text6028() As String
        Return If(CachedStrings(6028), DecodeString(6028, 600387, 1))
    End Function

    Public Shared Function Text6029() As String
        Return If(CachedStrings(6029), DecodeString(6029, 600388, 11))
    End Function

    ''' <summary>
    ''' 6029 at 600388 plus 11 gives 600399 here. Its 64 make it the largest entry before the last
    ''' two, and 600399 + 64 = 600463 starts 6031.
    ''' </summary>
    Public Shared Function Text6030() As String
        Return If(CachedStrings(6030), DecodeString(6030, 600399, 64))
    End Function

    Public Shared Function Text6031() As String
        Return If(CachedStrings(6031), DecodeString(6031, 600463, 16))
    End Function

    Public Shared Function Text6032() As String
        Return If(CachedStrings(6032), DecodeString(6032, 600479, 2))
    End Function

    Public Shared Function Text6033() As String
        Return If(CachedStrings(6033), DecodeString(6033, 600481, 24))
    End Function

    ''' <summary>
    ''' 6033 at 600481 plus 24 gives 600505 for 6034. Its 10 then lead to 600515 for 6035.
    ''' </summary>
    Public Shared Function Text6034() As String
        Return If(CachedStrings(6034), DecodeString(6034, 600505, 10))
    End Function

    Public Shared Function Text6035() As String
        Return If(CachedStrings(6035), DecodeString(6035, 600515, 18))
    End Function

    ''' <summary>
    ''' 6035 at 600515 plus 18 gives 600533. Entry 6036 takes 512, and 600533 + 512 = 601045, which
    ''' is the start passed by the next accessor.
    ''' </summary>
    Public Shared Function Text6036() As String
        Return If(CachedStrings(6036), DecodeString(6036, 600533, 512))
    End Function

    ''' <summary>
    ''' The last entry also takes 512. The block therefore spans from 600000 to 601045 + 512 =
    ''' 601557, covering 38 entries from 6000 to 6037.
    ''' </summary>
    Public Shared Function Text6037() As String
        Return If(CachedStrings(6037), DecodeString(6037, 601045, 512))
    End Function
End Class
End Namespace
