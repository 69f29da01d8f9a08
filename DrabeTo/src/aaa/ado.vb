Imports DrabeTo
Imports System.Runtime.InteropServices

Namespace Global.aaa
<StructLayout(LayoutKind.Auto, CharSet:=CharSet.Auto)>
Partial Friend Class ado
    ''' <summary>
    ''' Holds every text back to back in index order, with no separators: each accessor's offset is
    ''' the previous offset plus the previous length. This field must be assigned before the first
    ''' accessor call. It must contain at least 100819 bytes, since the last text starts at 100809
    ''' and is 10 bytes long. Changing the byte length of one text means moving the offset of every
    ''' text after it.
    ''' </summary>
    Friend Shared EncodedBytes As Byte()
    ''' <summary>
    ''' There is one slot per accessor, indices 0 to 373, so the array needs at least 374 elements.
    ''' A slot holding Nothing means that text has not been decoded yet. If this field is Nothing,
    ''' every accessor throws NullReferenceException. An array shorter than 374 throws
    ''' IndexOutOfRangeException for the higher indices. Setting a slot back to Nothing only makes
    ''' the next call decode that text again.
    ''' </summary>
    Friend Shared CachedStrings As String()

    ''' <summary>
    ''' Decodes bytes offset through offset + length - 1 of EncodedBytes and stores the result in
    ''' CachedStrings(index). Each caller passes its own number as index. If two accessors passed
    ''' the same index, they would share one slot: whichever ran first would have its text served to
    ''' both.
    ''' </summary>
    Private Shared Function DecodeString(index As Integer, offset As Integer, length As Integer) As String
        ' Length counts bytes, not characters. A character outside ASCII takes two to four bytes,
        ' so the returned string can be shorter than length. Encoding.UTF8 replaces malformed
        ' input with U+FFFD instead of throwing. An offset or length that cuts through a
        ' multi-byte character therefore shows up as replacement characters, not as an error. A
        ' range running past the end of EncodedBytes throws ArgumentOutOfRangeException, and a
        ' Nothing EncodedBytes throws ArgumentNullException.
        Dim value As String = System.Text.Encoding.UTF8.GetString(EncodedBytes, offset, length)
        ' The slot is written before returning, so every later call takes the cached branch. There
        ' is no lock. Two threads making the first call together may both decode, and each stores
        ' an equal string. A reference write is atomic, so a reader sees either Nothing, which
        ' only triggers another decode, or a complete string.
        CachedStrings(index) = value
        ' Returns the same reference it just stored, so the first caller and all later cached
        ' callers receive one shared string instance.
        Return value
    End Function

    ''' <summary>
    ''' The two-argument If returns its first operand unless that is Nothing. DecodeString is only
    ''' evaluated while CachedStrings(0) is Nothing, so each text is decoded once, apart from the
    ''' first-call race described in DecodeString. The index read on the left and the index passed
    ''' to DecodeString must be the same number, or the cache slot and the decoded text no longer
    ''' match.
    ''' </summary>
    Public Shared Function Text0() As String
        ' The table starts at byte 0. This text takes bytes 0 to 4, which is why Text1 starts at
        ' 5.
        Return If(CachedStrings(0), DecodeString(0, 0, 5))
    End Function
    ''' <summary>
    ''' All accessors share one shape: read slot n, and only if it is Nothing decode a fixed byte
    ''' range into that slot. Only the three numbers in the DecodeString call differ from one
    ''' accessor to the next. The slot number matches the number in the accessor's name throughout,
    ''' so TextN fills CachedStrings(N).
    ''' </summary>
    Public Shared Function Text1() As String
        ' Offset 5 = 0 + 5, and 5 + 9 = 14 is where Text2 begins.
        Return If(CachedStrings(1), DecodeString(1, 5, 9))
    End Function
    ''' <summary>
    ''' Bytes 14 through 20 belong to this text. CachedStrings(2) is read before any decoding, so a
    ''' CachedStrings array shorter than 3 throws IndexOutOfRangeException here before EncodedBytes
    ''' is ever touched.
    ''' </summary>
    Public Shared Function Text2() As String
        ' If DecodeString throws, its assignment never runs and slot 2 stays Nothing. The next
        ' call to Text2 then tries the whole decode again; no half-filled result is ever cached.
        Return If(CachedStrings(2), DecodeString(2, 14, 7))
    End Function
    ''' <summary>
    ''' Text3's 18 bytes are 21 through 38. The cached string is built from the bytes present at the
    ''' first call. Overwriting those bytes in EncodedBytes later does not change what Text3
    ''' returns; only clearing slot 3 makes the new bytes visible.
    ''' </summary>
    Public Shared Function Text3() As String
        ' 14 + 7 = 21, carried over from Text2. This text ends at 21 + 18 = 39, the offset of
        ' Text4.
        Return If(CachedStrings(3), DecodeString(3, 21, 18))
    End Function
    ''' <summary>
    ''' Bytes 39 through 49. 39 + 11 = 50 is the offset Text5 reads from.
    ''' </summary>
    Public Shared Function Text4() As String
        Return If(CachedStrings(4), DecodeString(4, 39, 11))
    End Function
    ''' <summary>
    ''' 50 + 22 = 72, so Text6 begins where these 22 bytes stop.
    ''' </summary>
    Public Shared Function Text5() As String
        Return If(CachedStrings(5), DecodeString(5, 50, 22))
    End Function
    ''' <summary>
    ''' 72 + 17 = 89, the first of the three 10-byte entries that follow.
    ''' </summary>
    Public Shared Function Text6() As String
        Return If(CachedStrings(6), DecodeString(6, 72, 17))
    End Function
    Public Shared Function Text7() As String
        ' Text7, Text8 and Text9 are each 10 bytes long, so their offsets step by 10: 89, 99, 109.
        ' Text10 then starts at 119.
        Return If(CachedStrings(7), DecodeString(7, 89, 10))
    End Function
    ''' <summary>
    ''' Offset 99 = 89 + 10. If EncodedBytes is replaced by another array after Text7 has been
    ''' called but before Text8 is, Text7 keeps serving text from the old array while Text8 decodes
    ''' from the new one.
    ''' </summary>
    Public Shared Function Text8() As String
        Return If(CachedStrings(8), DecodeString(8, 99, 10))
    End Function
    Public Shared Function Text9() As String
        Return If(CachedStrings(9), DecodeString(9, 109, 10))
    End Function
    ''' <summary>
    ''' 119 + 11 = 130. Text11, also 11 bytes, then ends at 141.
    ''' </summary>
    Public Shared Function Text10() As String
        Return If(CachedStrings(10), DecodeString(10, 119, 11))
    End Function
    Public Shared Function Text11() As String
        Return If(CachedStrings(11), DecodeString(11, 130, 11))
    End Function
    ''' <summary>
    ''' 141 + 15 = 156, the offset of Text13. Text13's 14 bytes then reach 170.
    ''' </summary>
    Public Shared Function Text12() As String
        Return If(CachedStrings(12), DecodeString(12, 141, 15))
    End Function
    Public Shared Function Text13() As String
        Return If(CachedStrings(13), DecodeString(13, 156, 14))
    End Function
    ''' <summary>
    ''' Bytes 170 through 193. 170 + 24 = 194 is where the 8-byte Text15 starts.
    ''' </summary>
    Public Shared Function Text14() As String
        Return If(CachedStrings(14), DecodeString(14, 170, 24))
    End Function
    Public Shared Function Text15() As String
        Return If(CachedStrings(15), DecodeString(15, 194, 8))
    End Function
    ''' <summary>
    ''' 202 = 194 + 8 from Text15, and 202 + 13 = 215 is the offset of Text17.
    ''' </summary>
    Public Shared Function Text16() As String
        Return If(CachedStrings(16), DecodeString(16, 202, 13))
    End Function
    Public Shared Function Text17() As String
        Return If(CachedStrings(17), DecodeString(17, 215, 10))
    End Function
    ''' <summary>
    ''' 225 = 215 + 10 from Text17, and 225 + 11 = 236 is passed on to Text19.
    ''' </summary>
    Public Shared Function Text18() As String
        Return If(CachedStrings(18), DecodeString(18, 225, 11))
    End Function
    ''' <summary>
    ''' 236 + 14 = 250. Text20's 12 bytes then reach 262.
    ''' </summary>
    Public Shared Function Text19() As String
        Return If(CachedStrings(19), DecodeString(19, 236, 14))
    End Function
    Public Shared Function Text20() As String
        Return If(CachedStrings(20), DecodeString(20, 250, 12))
    End Function
    ''' <summary>
    ''' 262 + 17 = 279. The 11 bytes of Text22 then reach 290.
    ''' </summary>
    Public Shared Function Text21() As String
        Return If(CachedStrings(21), DecodeString(21, 262, 17))
    End Function
    Public Shared Function Text22() As String
        Return If(CachedStrings(22), DecodeString(22, 279, 11))
    End Function
    ''' <summary>
    ''' 290 + 23 = 313, the offset Text24 uses.
    ''' </summary>
    Public Shared Function Text23() As String
        Return If(CachedStrings(23), DecodeString(23, 290, 23))
    End Function
    Public Shared Function Text24() As String
        Return If(CachedStrings(24), DecodeString(24, 313, 25))
    End Function
    Public Shared Function Text25() As String
        ' 313 + 25 = 338, carried over from Text24. This 5-byte text ends at 343, where Text26
        ' begins.
        Return If(CachedStrings(25), DecodeString(25, 338, 5))
    End Function
    ''' <summary>
    ''' 343 + 7 = 350. Text27 then takes only 3 bytes.
    ''' </summary>
    Public Shared Function Text26() As String
        Return If(CachedStrings(26), DecodeString(26, 343, 7))
    End Function
    ''' <summary>
    ''' Three valid UTF-8 bytes decode to one of three things: three ASCII characters, an ASCII
    ''' character plus one two-byte character, or a single character from U+0800 to U+FFFF. The
    ''' result therefore has Length 3, 2 or 1. 350 + 3 = 353.
    ''' </summary>
    Public Shared Function Text27() As String
        Return If(CachedStrings(27), DecodeString(27, 350, 3))
    End Function
    ''' <summary>
    ''' 353 + 14 = 367. Text29's 7 bytes then end at 374, the offset of the 49-byte Text30.
    ''' </summary>
    Public Shared Function Text28() As String
        Return If(CachedStrings(28), DecodeString(28, 353, 14))
    End Function
    Public Shared Function Text29() As String
        Return If(CachedStrings(29), DecodeString(29, 367, 7))
    End Function
    Public Shared Function Text30() As String
        ' 374 + 49 = 423, the offset of Text31.
        Return If(CachedStrings(30), DecodeString(30, 374, 49))
    End Function
    ''' <summary>
    ''' Four bytes can hold a single character above U+FFFF. A .NET string stores such a character
    ''' as a surrogate pair, so the result would then have Length 2, not 1. 423 + 4 = 427.
    ''' </summary>
    Public Shared Function Text31() As String
        Return If(CachedStrings(31), DecodeString(31, 423, 4))
    End Function
    Public Shared Function Text32() As String
        ' 84 bytes from 427 end at 511, the offset of Text33.
        Return If(CachedStrings(32), DecodeString(32, 427, 84))
    End Function
    ''' <summary>
    ''' 511 + 57 = 568, the offset of Text34.
    ''' </summary>
    Public Shared Function Text33() As String
        Return If(CachedStrings(33), DecodeString(33, 511, 57))
    End Function
    ''' <summary>
    ''' 568 + 33 = 601. Text35's 9 bytes then reach 610.
    ''' </summary>
    Public Shared Function Text34() As String
        Return If(CachedStrings(34), DecodeString(34, 568, 33))
    End Function
    Public Shared Function Text35() As String
        Return If(CachedStrings(35), DecodeString(35, 601, 9))
    End Function
    ''' <summary>
    ''' 610 + 30 = 640. Text37's 25 bytes end at 665, where the 153-byte Text38 begins.
    ''' </summary>
    Public Shared Function Text36() As String
        Return If(CachedStrings(36), DecodeString(36, 610, 30))
    End Function
    Public Shared Function Text37() As String
        Return If(CachedStrings(37), DecodeString(37, 640, 25))
    End Function
    Public Shared Function Text38() As String
        ' At 153 bytes this is the longest text below index 183. 665 + 153 = 818, where the single
        ' byte of Text39 sits.
        Return If(CachedStrings(38), DecodeString(38, 665, 153))
    End Function
    Public Shared Function Text39() As String
        ' A one-byte text can only be a single ASCII character, because every other UTF-8
        ' character needs at least two bytes. A lone byte of 0x80 or above decodes to U+FFFD.
        Return If(CachedStrings(39), DecodeString(39, 818, 1))
    End Function
    ''' <summary>
    ''' 819 = 818 + 1 from Text39, and 819 + 4 = 823. The two 8-byte entries after this one cover
    ''' 823 through 838.
    ''' </summary>
    Public Shared Function Text40() As String
        Return If(CachedStrings(40), DecodeString(40, 819, 4))
    End Function
    Public Shared Function Text41() As String
        Return If(CachedStrings(41), DecodeString(41, 823, 8))
    End Function
    Public Shared Function Text42() As String
        Return If(CachedStrings(42), DecodeString(42, 831, 8))
    End Function
    ''' <summary>
    ''' 839 + 6 = 845, the offset of Text44.
    ''' </summary>
    Public Shared Function Text43() As String
        Return If(CachedStrings(43), DecodeString(43, 839, 6))
    End Function
    Public Shared Function Text44() As String
        Return If(CachedStrings(44), DecodeString(44, 845, 10))
    End Function
    Public Shared Function Text45() As String
        Return If(CachedStrings(45), DecodeString(45, 855, 5))
    End Function
    ''' <summary>
    ''' 860 = 855 + 5 from Text45, and 860 + 7 = 867.
    ''' </summary>
    Public Shared Function Text46() As String
        Return If(CachedStrings(46), DecodeString(46, 860, 7))
    End Function
    Public Shared Function Text47() As String
        Return If(CachedStrings(47), DecodeString(47, 867, 4))
    End Function
    ''' <summary>
    ''' 871 + 20 = 891, the offset of the one-byte Text49.
    ''' </summary>
    Public Shared Function Text48() As String
        Return If(CachedStrings(48), DecodeString(48, 871, 20))
    End Function
    Public Shared Function Text49() As String
        ' Another one-byte entry: 891 + 1 = 892, where Text50 starts.
        Return If(CachedStrings(49), DecodeString(49, 891, 1))
    End Function
    Public Shared Function Text50() As String
        ' Text50 to Text54 are each 10 bytes long, so their offsets step by 10 from 892 to 932.
        ' Text55 then starts at 942.
        Return If(CachedStrings(50), DecodeString(50, 892, 10))
    End Function
    ''' <summary>
    ''' Within a run of equal lengths, each offset is the run's start plus ten times its position in
    ''' the run. Text51 is one step in, so its offset is 892 + 10 = 902.
    ''' </summary>
    Public Shared Function Text51() As String
        Return If(CachedStrings(51), DecodeString(51, 902, 10))
    End Function
    Public Shared Function Text52() As String
        Return If(CachedStrings(52), DecodeString(52, 912, 10))
    End Function
    Public Shared Function Text53() As String
        Return If(CachedStrings(53), DecodeString(53, 922, 10))
    End Function
    Public Shared Function Text54() As String
        Return If(CachedStrings(54), DecodeString(54, 932, 10))
    End Function
    ''' <summary>
    ''' 942 is where the five 10-byte entries end, 892 + 5 × 10. 942 + 12 = 954.
    ''' </summary>
    Public Shared Function Text55() As String
        Return If(CachedStrings(55), DecodeString(55, 942, 12))
    End Function
    Public Shared Function Text56() As String
        ' One byte at 954. Text57 follows at 955.
        Return If(CachedStrings(56), DecodeString(56, 954, 1))
    End Function
    Public Shared Function Text57() As String
        Return If(CachedStrings(57), DecodeString(57, 955, 4))
    End Function
    ''' <summary>
    ''' Two valid bytes decode either to two ASCII characters or to one character from U+0080 to
    ''' U+07FF, so the result has Length 2 or 1. 959 + 2 = 961.
    ''' </summary>
    Public Shared Function Text58() As String
        Return If(CachedStrings(58), DecodeString(58, 959, 2))
    End Function
    ''' <summary>
    ''' 961 + 3 = 964, the offset of Text60.
    ''' </summary>
    Public Shared Function Text59() As String
        Return If(CachedStrings(59), DecodeString(59, 961, 3))
    End Function
    Public Shared Function Text60() As String
        Return If(CachedStrings(60), DecodeString(60, 964, 9))
    End Function
    Public Shared Function Text61() As String
        Return If(CachedStrings(61), DecodeString(61, 973, 8))
    End Function
    Public Shared Function Text62() As String
        Return If(CachedStrings(62), DecodeString(62, 981, 9))
    End Function
    ''' <summary>
    ''' 990 + 8 = 998. Text64's 5 bytes follow and end at 1003.
    ''' </summary>
    Public Shared Function Text63() As String
        Return If(CachedStrings(63), DecodeString(63, 990, 8))
    End Function
    Public Shared Function Text64() As String
        Return If(CachedStrings(64), DecodeString(64, 998, 5))
    End Function
    Public Shared Function Text65() As String
        Return If(CachedStrings(65), DecodeString(65, 1003, 8))
    End Function
    ''' <summary>
    ''' 1011 + 9 = 1020, where Text67's 6 bytes start.
    ''' </summary>
    Public Shared Function Text66() As String
        Return If(CachedStrings(66), DecodeString(66, 1011, 9))
    End Function
    Public Shared Function Text67() As String
        Return If(CachedStrings(67), DecodeString(67, 1020, 6))
    End Function
    Public Shared Function Text68() As String
        Return If(CachedStrings(68), DecodeString(68, 1026, 9))
    End Function
    Public Shared Function Text69() As String
        Return If(CachedStrings(69), DecodeString(69, 1035, 10))
    End Function
    ''' <summary>
    ''' 1045 + 6 = 1051, the offset Text71 uses.
    ''' </summary>
    Public Shared Function Text70() As String
        Return If(CachedStrings(70), DecodeString(70, 1045, 6))
    End Function
    Public Shared Function Text71() As String
        Return If(CachedStrings(71), DecodeString(71, 1051, 11))
    End Function
    Public Shared Function Text72() As String
        Return If(CachedStrings(72), DecodeString(72, 1062, 8))
    End Function
    Public Shared Function Text73() As String
        Return If(CachedStrings(73), DecodeString(73, 1070, 6))
    End Function
    ''' <summary>
    ''' 1076 + 10 = 1086. Text75's 6 bytes then end at 1092.
    ''' </summary>
    Public Shared Function Text74() As String
        Return If(CachedStrings(74), DecodeString(74, 1076, 10))
    End Function
    Public Shared Function Text75() As String
        Return If(CachedStrings(75), DecodeString(75, 1086, 6))
    End Function
    Public Shared Function Text76() As String
        ' A length of 0 yields an empty string, not Nothing. After the first call the If finds a
        ' non-Nothing slot and never decodes this entry again. Offset 1092 is where Text75 ends
        ' (1086 + 6), and this entry uses up no bytes.
        Return If(CachedStrings(76), DecodeString(76, 1092, 0))
    End Function
    Public Shared Function Text77() As String
        ' This shares offset 1092 with Text76 because that entry is zero bytes long. 1092 + 15 =
        ' 1107, which is where Text78 starts. Giving Text76 any length would mean shifting this
        ' offset and every later one.
        Return If(CachedStrings(77), DecodeString(77, 1092, 15))
    End Function
    ''' <summary>
    ''' This single byte follows the 15 bytes of Text77 and ends at 1108, where Text79 starts.
    ''' </summary>
    Public Shared Function Text78() As String
        Return If(CachedStrings(78), DecodeString(78, 1107, 1))
    End Function
    Public Shared Function Text79() As String
        Return If(CachedStrings(79), DecodeString(79, 1108, 9))
    End Function
    ''' <summary>
    ''' 1117 + 18 = 1135, the offset of Text81.
    ''' </summary>
    Public Shared Function Text80() As String
        Return If(CachedStrings(80), DecodeString(80, 1117, 18))
    End Function
    Public Shared Function Text81() As String
        Return If(CachedStrings(81), DecodeString(81, 1135, 9))
    End Function
    Public Shared Function Text82() As String
        Return If(CachedStrings(82), DecodeString(82, 1144, 11))
    End Function
    Public Shared Function Text83() As String
        Return If(CachedStrings(83), DecodeString(83, 1155, 8))
    End Function
    Public Shared Function Text84() As String
        Return If(CachedStrings(84), DecodeString(84, 1163, 7))
    End Function
    ''' <summary>
    ''' Encoding.GetString never returns Nothing, so a successful first call always leaves this slot
    ''' non-Nothing, and later calls take the cached branch. 1170 + 3 = 1173.
    ''' </summary>
    Public Shared Function Text85() As String
        Return If(CachedStrings(85), DecodeString(85, 1170, 3))
    End Function
    Public Shared Function Text86() As String
        Return If(CachedStrings(86), DecodeString(86, 1173, 7))
    End Function
    Public Shared Function Text87() As String
        Return If(CachedStrings(87), DecodeString(87, 1180, 15))
    End Function
    ''' <summary>
    ''' 1195 + 2 = 1197, the start of Text89's 20 bytes.
    ''' </summary>
    Public Shared Function Text88() As String
        Return If(CachedStrings(88), DecodeString(88, 1195, 2))
    End Function
    Public Shared Function Text89() As String
        Return If(CachedStrings(89), DecodeString(89, 1197, 20))
    End Function
    ''' <summary>
    ''' 1217 + 16 = 1233.
    ''' </summary>
    Public Shared Function Text90() As String
        Return If(CachedStrings(90), DecodeString(90, 1217, 16))
    End Function
    Public Shared Function Text91() As String
        Return If(CachedStrings(91), DecodeString(91, 1233, 12))
    End Function
    Public Shared Function Text92() As String
        Return If(CachedStrings(92), DecodeString(92, 1245, 9))
    End Function
    Public Shared Function Text93() As String
        Return If(CachedStrings(93), DecodeString(93, 1254, 10))
    End Function
    Public Shared Function Text94() As String
        Return If(CachedStrings(94), DecodeString(94, 1264, 13))
    End Function
    Public Shared Function Text95() As String
        Return If(CachedStrings(95), DecodeString(95, 1277, 13))
    End Function
    Public Shared Function Text96() As String
        Return If(CachedStrings(96), DecodeString(96, 1290, 14))
    End Function
    ''' <summary>
    ''' 1304 + 29 = 1333. Text98's 33 bytes then end at 1366.
    ''' </summary>
    Public Shared Function Text97() As String
        Return If(CachedStrings(97), DecodeString(97, 1304, 29))
    End Function
    Public Shared Function Text98() As String
        Return If(CachedStrings(98), DecodeString(98, 1333, 33))
    End Function
    Public Shared Function Text99() As String
        Return If(CachedStrings(99), DecodeString(99, 1366, 13))
    End Function
    ''' <summary>
    ''' 1379 + 15 = 1394.
    ''' </summary>
    Public Shared Function Text100() As String
        Return If(CachedStrings(100), DecodeString(100, 1379, 15))
    End Function
    Public Shared Function Text101() As String
        Return If(CachedStrings(101), DecodeString(101, 1394, 7))
    End Function
    Public Shared Function Text102() As String
        Return If(CachedStrings(102), DecodeString(102, 1401, 6))
    End Function
    Public Shared Function Text103() As String
        Return If(CachedStrings(103), DecodeString(103, 1407, 13))
    End Function
    Public Shared Function Text104() As String
        Return If(CachedStrings(104), DecodeString(104, 1420, 18))
    End Function
    Public Shared Function Text105() As String
        Return If(CachedStrings(105), DecodeString(105, 1438, 9))
    End Function
    Public Shared Function Text106() As String
        Return If(CachedStrings(106), DecodeString(106, 1447, 6))
    End Function
    ''' <summary>
    ''' 1453 + 19 = 1472. Text108's 23 bytes end at 1495.
    ''' </summary>
    Public Shared Function Text107() As String
        Return If(CachedStrings(107), DecodeString(107, 1453, 19))
    End Function
    Public Shared Function Text108() As String
        Return If(CachedStrings(108), DecodeString(108, 1472, 23))
    End Function
    Public Shared Function Text109() As String
        Return If(CachedStrings(109), DecodeString(109, 1495, 11))
    End Function
    Public Shared Function Text110() As String
        Return If(CachedStrings(110), DecodeString(110, 1506, 9))
    End Function
    Public Shared Function Text111() As String
        Return If(CachedStrings(111), DecodeString(111, 1515, 4))
    End Function
    Public Shared Function Text112() As String
        Return If(CachedStrings(112), DecodeString(112, 1519, 9))
    End Function
    ''' <summary>
    ''' 1528 + 23 = 1551, the offset of Text114.
    ''' </summary>
    Public Shared Function Text113() As String
        Return If(CachedStrings(113), DecodeString(113, 1528, 23))
    End Function
    Public Shared Function Text114() As String
        Return If(CachedStrings(114), DecodeString(114, 1551, 17))
    End Function
    Public Shared Function Text115() As String
        Return If(CachedStrings(115), DecodeString(115, 1568, 5))
    End Function
    Public Shared Function Text116() As String
        Return If(CachedStrings(116), DecodeString(116, 1573, 13))
    End Function
    ''' <summary>
    ''' 1586 + 15 = 1601.
    ''' </summary>
    Public Shared Function Text117() As String
        Return If(CachedStrings(117), DecodeString(117, 1586, 15))
    End Function
    Public Shared Function Text118() As String
        Return If(CachedStrings(118), DecodeString(118, 1601, 10))
    End Function
    Public Shared Function Text119() As String
        Return If(CachedStrings(119), DecodeString(119, 1611, 12))
    End Function
    Public Shared Function Text120() As String
        Return If(CachedStrings(120), DecodeString(120, 1623, 11))
    End Function
    Public Shared Function Text121() As String
        Return If(CachedStrings(121), DecodeString(121, 1634, 10))
    End Function
    Public Shared Function Text122() As String
        Return If(CachedStrings(122), DecodeString(122, 1644, 5))
    End Function
    ''' <summary>
    ''' 1649 + 22 = 1671. The 26 bytes of Text124 then reach 1697.
    ''' </summary>
    Public Shared Function Text123() As String
        Return If(CachedStrings(123), DecodeString(123, 1649, 22))
    End Function
    Public Shared Function Text124() As String
        Return If(CachedStrings(124), DecodeString(124, 1671, 26))
    End Function
    Public Shared Function Text125() As String
        Return If(CachedStrings(125), DecodeString(125, 1697, 11))
    End Function
    ''' <summary>
    ''' 1708 + 19 = 1727, the single byte that Text127 reads.
    ''' </summary>
    Public Shared Function Text126() As String
        Return If(CachedStrings(126), DecodeString(126, 1708, 19))
    End Function
    Public Shared Function Text127() As String
        ' One byte at 1727. Text128 follows at 1728.
        Return If(CachedStrings(127), DecodeString(127, 1727, 1))
    End Function
    Public Shared Function Text128() As String
        Return If(CachedStrings(128), DecodeString(128, 1728, 19))
    End Function
    ''' <summary>
    ''' Text129 and Text130 are 20 bytes each: 1747 + 20 = 1767, and 1767 + 20 = 1787.
    ''' </summary>
    Public Shared Function Text129() As String
        Return If(CachedStrings(129), DecodeString(129, 1747, 20))
    End Function
    Public Shared Function Text130() As String
        Return If(CachedStrings(130), DecodeString(130, 1767, 20))
    End Function
    Public Shared Function Text131() As String
        Return If(CachedStrings(131), DecodeString(131, 1787, 7))
    End Function
    ''' <summary>
    ''' 1794 + 29 = 1823, the offset of Text133.
    ''' </summary>
    Public Shared Function Text132() As String
        Return If(CachedStrings(132), DecodeString(132, 1794, 29))
    End Function
    Public Shared Function Text133() As String
        Return If(CachedStrings(133), DecodeString(133, 1823, 10))
    End Function
    Public Shared Function Text134() As String
        Return If(CachedStrings(134), DecodeString(134, 1833, 8))
    End Function
    Public Shared Function Text135() As String
        Return If(CachedStrings(135), DecodeString(135, 1841, 19))
    End Function
    ''' <summary>
    ''' 1860 + 16 = 1876.
    ''' </summary>
    Public Shared Function Text136() As String
        Return If(CachedStrings(136), DecodeString(136, 1860, 16))
    End Function
    Public Shared Function Text137() As String
        Return If(CachedStrings(137), DecodeString(137, 1876, 6))
    End Function
    Public Shared Function Text138() As String
        Return If(CachedStrings(138), DecodeString(138, 1882, 3))
    End Function
    Public Shared Function Text139() As String
        Return If(CachedStrings(139), DecodeString(139, 1885, 9))
    End Function
    Public Shared Function Text140() As String
        Return If(CachedStrings(140), DecodeString(140, 1894, 7))
    End Function
    Public Shared Function Text141() As String
        Return If(CachedStrings(141), DecodeString(141, 1901, 6))
    End Function
    ''' <summary>
    ''' Text142 and Text143 are both 5 bytes: 1907 + 5 = 1912, and 1912 + 5 = 1917.
    ''' </summary>
    Public Shared Function Text142() As String
        Return If(CachedStrings(142), DecodeString(142, 1907, 5))
    End Function
    Public Shared Function Text143() As String
        Return If(CachedStrings(143), DecodeString(143, 1912, 5))
    End Function
    Public Shared Function Text144() As String
        Return If(CachedStrings(144), DecodeString(144, 1917, 4))
    End Function
    Public Shared Function Text145() As String
        Return If(CachedStrings(145), DecodeString(145, 1921, 3))
    End Function
    Public Shared Function Text146() As String
        Return If(CachedStrings(146), DecodeString(146, 1924, 6))
    End Function
    Public Shared Function Text147() As String
        Return If(CachedStrings(147), DecodeString(147, 1930, 12))
    End Function
    ''' <summary>
    ''' 1942 + 14 = 1956. Text149's 15 bytes then reach 1971.
    ''' </summary>
    Public Shared Function Text148() As String
        Return If(CachedStrings(148), DecodeString(148, 1942, 14))
    End Function
    Public Shared Function Text149() As String
        Return If(CachedStrings(149), DecodeString(149, 1956, 15))
    End Function
    Public Shared Function Text150() As String
        ' One byte at 1971. Text151 follows at 1972.
        Return If(CachedStrings(150), DecodeString(150, 1971, 1))
    End Function
    Public Shared Function Text151() As String
        Return If(CachedStrings(151), DecodeString(151, 1972, 14))
    End Function
    ''' <summary>
    ''' 1986 + 19 = 2005.
    ''' </summary>
    Public Shared Function Text152() As String
        Return If(CachedStrings(152), DecodeString(152, 1986, 19))
    End Function
    Public Shared Function Text153() As String
        Return If(CachedStrings(153), DecodeString(153, 2005, 14))
    End Function
    Public Shared Function Text154() As String
        Return If(CachedStrings(154), DecodeString(154, 2019, 10))
    End Function
    Public Shared Function Text155() As String
        Return If(CachedStrings(155), DecodeString(155, 2029, 11))
    End Function
    Public Shared Function Text156() As String
        Return If(CachedStrings(156), DecodeString(156, 2040, 4))
    End Function
    ''' <summary>
    ''' 2044 + 10 = 2054.
    ''' </summary>
    Public Shared Function Text157() As String
        Return If(CachedStrings(157), DecodeString(157, 2044, 10))
    End Function
    Public Shared Function Text158() As String
        Return If(CachedStrings(158), DecodeString(158, 2054, 9))
    End Function
    Public Shared Function Text159() As String
        Return If(CachedStrings(159), DecodeString(159, 2063, 3))
    End Function
    Public Shared Function Text160() As String
        Return If(CachedStrings(160), DecodeString(160, 2066, 11))
    End Function
    Public Shared Function Text161() As String
        Return If(CachedStrings(161), DecodeString(161, 2077, 8))
    End Function
    Public Shared Function Text162() As String
        Return If(CachedStrings(162), DecodeString(162, 2085, 9))
    End Function
    Public Shared Function Text163() As String
        Return If(CachedStrings(163), DecodeString(163, 2094, 11))
    End Function
    Public Shared Function Text164() As String
        Return If(CachedStrings(164), DecodeString(164, 2105, 10))
    End Function
    Public Shared Function Text165() As String
        Return If(CachedStrings(165), DecodeString(165, 2115, 13))
    End Function
    Public Shared Function Text166() As String
        Return If(CachedStrings(166), DecodeString(166, 2128, 8))
    End Function
    ''' <summary>
    ''' 2136 + 29 = 2165, the offset of Text168.
    ''' </summary>
    Public Shared Function Text167() As String
        Return If(CachedStrings(167), DecodeString(167, 2136, 29))
    End Function
    Public Shared Function Text168() As String
        Return If(CachedStrings(168), DecodeString(168, 2165, 15))
    End Function
    Public Shared Function Text169() As String
        Return If(CachedStrings(169), DecodeString(169, 2180, 11))
    End Function
    Public Shared Function Text170() As String
        Return If(CachedStrings(170), DecodeString(170, 2191, 11))
    End Function
    Public Shared Function Text171() As String
        Return If(CachedStrings(171), DecodeString(171, 2202, 9))
    End Function
    ''' <summary>
    ''' 2211 + 24 = 2235. Text173's 22 bytes end at 2257.
    ''' </summary>
    Public Shared Function Text172() As String
        Return If(CachedStrings(172), DecodeString(172, 2211, 24))
    End Function
    Public Shared Function Text173() As String
        Return If(CachedStrings(173), DecodeString(173, 2235, 22))
    End Function
    Public Shared Function Text174() As String
        Return If(CachedStrings(174), DecodeString(174, 2257, 11))
    End Function
    Public Shared Function Text175() As String
        Return If(CachedStrings(175), DecodeString(175, 2268, 16))
    End Function
    ''' <summary>
    ''' Text176 and Text177 are both 3 bytes: 2284 + 3 = 2287, and 2287 + 3 = 2290, where the run of
    ''' very short entries begins.
    ''' </summary>
    Public Shared Function Text176() As String
        Return If(CachedStrings(176), DecodeString(176, 2284, 3))
    End Function
    Public Shared Function Text177() As String
        Return If(CachedStrings(177), DecodeString(177, 2287, 3))
    End Function
    Public Shared Function Text178() As String
        ' Text178 to Text182 are 2, 1, 1, 2 and 3 bytes long, covering 2290 to 2298. Text183
        ' therefore starts at 2299.
        Return If(CachedStrings(178), DecodeString(178, 2290, 2))
    End Function
    Public Shared Function Text179() As String
        Return If(CachedStrings(179), DecodeString(179, 2292, 1))
    End Function
    Public Shared Function Text180() As String
        Return If(CachedStrings(180), DecodeString(180, 2293, 1))
    End Function
    Public Shared Function Text181() As String
        Return If(CachedStrings(181), DecodeString(181, 2294, 2))
    End Function
    Public Shared Function Text182() As String
        Return If(CachedStrings(182), DecodeString(182, 2296, 3))
    End Function
    Public Shared Function Text183() As String
        ' 2299 + 65 = 2364, the offset of Text184.
        Return If(CachedStrings(183), DecodeString(183, 2299, 65))
    End Function
    ''' <summary>
    ''' 2364 + 61 = 2425, the offset of Text185.
    ''' </summary>
    Public Shared Function Text184() As String
        Return If(CachedStrings(184), DecodeString(184, 2364, 61))
    End Function
    Public Shared Function Text185() As String
        Return If(CachedStrings(185), DecodeString(185, 2425, 6))
    End Function
    Public Shared Function Text186() As String
        Return If(CachedStrings(186), DecodeString(186, 2431, 15))
    End Function
    Public Shared Function Text187() As String
        Return If(CachedStrings(187), DecodeString(187, 2446, 18))
    End Function
    Public Shared Function Text188() As String
        Return If(CachedStrings(188), DecodeString(188, 2464, 7))
    End Function
    Public Shared Function Text189() As String
        Return If(CachedStrings(189), DecodeString(189, 2471, 7))
    End Function
    ''' <summary>
    ''' 2478 + 51 = 2529.
    ''' </summary>
    Public Shared Function Text190() As String
        Return If(CachedStrings(190), DecodeString(190, 2478, 51))
    End Function
    Public Shared Function Text191() As String
        Return If(CachedStrings(191), DecodeString(191, 2529, 23))
    End Function
    Public Shared Function Text192() As String
        Return If(CachedStrings(192), DecodeString(192, 2552, 30))
    End Function
    Public Shared Function Text193() As String
        Return If(CachedStrings(193), DecodeString(193, 2582, 22))
    End Function
    ''' <summary>
    ''' 2604 + 49 = 2653.
    ''' </summary>
    Public Shared Function Text194() As String
        Return If(CachedStrings(194), DecodeString(194, 2604, 49))
    End Function
    Public Shared Function Text195() As String
        Return If(CachedStrings(195), DecodeString(195, 2653, 24))
    End Function
    Public Shared Function Text196() As String
        Return If(CachedStrings(196), DecodeString(196, 2677, 15))
    End Function
    Public Shared Function Text197() As String
        Return If(CachedStrings(197), DecodeString(197, 2692, 7))
    End Function
    Public Shared Function Text198() As String
        Return If(CachedStrings(198), DecodeString(198, 2699, 10))
    End Function
    Public Shared Function Text199() As String
        Return If(CachedStrings(199), DecodeString(199, 2709, 4))
    End Function
    Public Shared Function Text200() As String
        Return If(CachedStrings(200), DecodeString(200, 2713, 5))
    End Function
    Public Shared Function Text201() As String
        Return If(CachedStrings(201), DecodeString(201, 2718, 10))
    End Function
    Public Shared Function Text202() As String
        Return If(CachedStrings(202), DecodeString(202, 2728, 11))
    End Function
    ''' <summary>
    ''' 2739 + 65 = 2804, the offset of Text204.
    ''' </summary>
    Public Shared Function Text203() As String
        Return If(CachedStrings(203), DecodeString(203, 2739, 65))
    End Function
    Public Shared Function Text204() As String
        Return If(CachedStrings(204), DecodeString(204, 2804, 10))
    End Function
    Public Shared Function Text205() As String
        Return If(CachedStrings(205), DecodeString(205, 2814, 7))
    End Function
    Public Shared Function Text206() As String
        Return If(CachedStrings(206), DecodeString(206, 2821, 13))
    End Function
    ''' <summary>
    ''' 2834 + 70 = 2904.
    ''' </summary>
    Public Shared Function Text207() As String
        Return If(CachedStrings(207), DecodeString(207, 2834, 70))
    End Function
    Public Shared Function Text208() As String
        Return If(CachedStrings(208), DecodeString(208, 2904, 13))
    End Function
    Public Shared Function Text209() As String
        Return If(CachedStrings(209), DecodeString(209, 2917, 6))
    End Function
    Public Shared Function Text210() As String
        Return If(CachedStrings(210), DecodeString(210, 2923, 7))
    End Function
    Public Shared Function Text211() As String
        Return If(CachedStrings(211), DecodeString(211, 2930, 8))
    End Function
    Public Shared Function Text212() As String
        Return If(CachedStrings(212), DecodeString(212, 2938, 5))
    End Function
    ''' <summary>
    ''' 2943 + 55 = 2998.
    ''' </summary>
    Public Shared Function Text213() As String
        Return If(CachedStrings(213), DecodeString(213, 2943, 55))
    End Function
    Public Shared Function Text214() As String
        Return If(CachedStrings(214), DecodeString(214, 2998, 8))
    End Function
    Public Shared Function Text215() As String
        Return If(CachedStrings(215), DecodeString(215, 3006, 6))
    End Function
    Public Shared Function Text216() As String
        ' 3012 + 101 = 3113, the first entry longer than 100 bytes since Text38.
        Return If(CachedStrings(216), DecodeString(216, 3012, 101))
    End Function
    ''' <summary>
    ''' 3113 + 120 = 3233. Text218's 56 bytes then end at 3289.
    ''' </summary>
    Public Shared Function Text217() As String
        Return If(CachedStrings(217), DecodeString(217, 3113, 120))
    End Function
    Public Shared Function Text218() As String
        Return If(CachedStrings(218), DecodeString(218, 3233, 56))
    End Function
    ''' <summary>
    ''' 3289 + 103 = 3392, the offset of Text220.
    ''' </summary>
    Public Shared Function Text219() As String
        Return If(CachedStrings(219), DecodeString(219, 3289, 103))
    End Function
    Public Shared Function Text220() As String
        ' 3392 + 177 = 3569, the offset of Text221.
        Return If(CachedStrings(220), DecodeString(220, 3392, 177))
    End Function
    Public Shared Function Text221() As String
        ' From here through Text289, each text runs from hundreds to thousands of bytes. Each one
        ' is decoded in full on its first call. The resulting string stays referenced by
        ' CachedStrings for as long as that array does. 3569 + 908 = 4477, the next offset.
        Return If(CachedStrings(221), DecodeString(221, 3569, 908))
    End Function
    Public Shared Function Text222() As String
        Return If(CachedStrings(222), DecodeString(222, 4477, 917))
    End Function
    ''' <summary>
    ''' 5394 = 4477 + 917 from Text222, and 5394 + 1629 = 7023.
    ''' </summary>
    Public Shared Function Text223() As String
        Return If(CachedStrings(223), DecodeString(223, 5394, 1629))
    End Function
    Public Shared Function Text224() As String
        Return If(CachedStrings(224), DecodeString(224, 7023, 1078))
    End Function
    ''' <summary>
    ''' 8101 + 247 = 8348, where the 6621-byte Text226 starts.
    ''' </summary>
    Public Shared Function Text225() As String
        Return If(CachedStrings(225), DecodeString(225, 8101, 247))
    End Function
    Public Shared Function Text226() As String
        ' 8348 + 6621 = 14969, so Text227 starts right after these 6621 bytes.
        Return If(CachedStrings(226), DecodeString(226, 8348, 6621))
    End Function
    ''' <summary>
    ''' 14969 + 1803 = 16772.
    ''' </summary>
    Public Shared Function Text227() As String
        Return If(CachedStrings(227), DecodeString(227, 14969, 1803))
    End Function
    Public Shared Function Text228() As String
        Return If(CachedStrings(228), DecodeString(228, 16772, 658))
    End Function
    Public Shared Function Text229() As String
        Return If(CachedStrings(229), DecodeString(229, 17430, 1140))
    End Function
    Public Shared Function Text230() As String
        Return If(CachedStrings(230), DecodeString(230, 18570, 966))
    End Function
    Public Shared Function Text231() As String
        Return If(CachedStrings(231), DecodeString(231, 19536, 1815))
    End Function
    ''' <summary>
    ''' 21351 + 1487 = 22838.
    ''' </summary>
    Public Shared Function Text232() As String
        Return If(CachedStrings(232), DecodeString(232, 21351, 1487))
    End Function
    Public Shared Function Text233() As String
        Return If(CachedStrings(233), DecodeString(233, 22838, 1049))
    End Function
    Public Shared Function Text234() As String
        Return If(CachedStrings(234), DecodeString(234, 23887, 760))
    End Function
    ''' <summary>
    ''' 24647 + 2257 = 26904.
    ''' </summary>
    Public Shared Function Text235() As String
        Return If(CachedStrings(235), DecodeString(235, 24647, 2257))
    End Function
    Public Shared Function Text236() As String
        Return If(CachedStrings(236), DecodeString(236, 26904, 296))
    End Function
    Public Shared Function Text237() As String
        Return If(CachedStrings(237), DecodeString(237, 27200, 893))
    End Function
    Public Shared Function Text238() As String
        Return If(CachedStrings(238), DecodeString(238, 28093, 220))
    End Function
    Public Shared Function Text239() As String
        Return If(CachedStrings(239), DecodeString(239, 28313, 1002))
    End Function
    Public Shared Function Text240() As String
        Return If(CachedStrings(240), DecodeString(240, 29315, 1429))
    End Function
    Public Shared Function Text241() As String
        ' 30744 + 6118 = 36862, the offset of Text242.
        Return If(CachedStrings(241), DecodeString(241, 30744, 6118))
    End Function
    ''' <summary>
    ''' 36862 + 3190 = 40052. Text243's 2422 bytes then end at 42474.
    ''' </summary>
    Public Shared Function Text242() As String
        Return If(CachedStrings(242), DecodeString(242, 36862, 3190))
    End Function
    Public Shared Function Text243() As String
        Return If(CachedStrings(243), DecodeString(243, 40052, 2422))
    End Function
    Public Shared Function Text244() As String
        ' At 7214 bytes this is the largest entry in the table. 42474 + 7214 = 49688, the offset
        ' of Text245.
        Return If(CachedStrings(244), DecodeString(244, 42474, 7214))
    End Function
    Public Shared Function Text245() As String
        Return If(CachedStrings(245), DecodeString(245, 49688, 736))
    End Function
    ''' <summary>
    ''' 50424 + 889 = 51313.
    ''' </summary>
    Public Shared Function Text246() As String
        Return If(CachedStrings(246), DecodeString(246, 50424, 889))
    End Function
    Public Shared Function Text247() As String
        Return If(CachedStrings(247), DecodeString(247, 51313, 590))
    End Function
    Public Shared Function Text248() As String
        Return If(CachedStrings(248), DecodeString(248, 51903, 545))
    End Function
    Public Shared Function Text249() As String
        Return If(CachedStrings(249), DecodeString(249, 52448, 739))
    End Function
    Public Shared Function Text250() As String
        Return If(CachedStrings(250), DecodeString(250, 53187, 830))
    End Function
    ''' <summary>
    ''' 54017 + 3446 = 57463, the offset of Text252.
    ''' </summary>
    Public Shared Function Text251() As String
        Return If(CachedStrings(251), DecodeString(251, 54017, 3446))
    End Function
    Public Shared Function Text252() As String
        Return If(CachedStrings(252), DecodeString(252, 57463, 1162))
    End Function
    Public Shared Function Text253() As String
        Return If(CachedStrings(253), DecodeString(253, 58625, 599))
    End Function
    Public Shared Function Text254() As String
        Return If(CachedStrings(254), DecodeString(254, 59224, 563))
    End Function
    Public Shared Function Text255() As String
        Return If(CachedStrings(255), DecodeString(255, 59787, 923))
    End Function
    ''' <summary>
    ''' 60710 + 821 = 61531.
    ''' </summary>
    Public Shared Function Text256() As String
        Return If(CachedStrings(256), DecodeString(256, 60710, 821))
    End Function
    Public Shared Function Text257() As String
        Return If(CachedStrings(257), DecodeString(257, 61531, 914))
    End Function
    Public Shared Function Text258() As String
        Return If(CachedStrings(258), DecodeString(258, 62445, 714))
    End Function
    Public Shared Function Text259() As String
        Return If(CachedStrings(259), DecodeString(259, 63159, 1012))
    End Function
    Public Shared Function Text260() As String
        ' 64171 + 4586 = 68757, the offset of Text261.
        Return If(CachedStrings(260), DecodeString(260, 64171, 4586))
    End Function
    ''' <summary>
    ''' 68757 + 2112 = 70869.
    ''' </summary>
    Public Shared Function Text261() As String
        Return If(CachedStrings(261), DecodeString(261, 68757, 2112))
    End Function
    Public Shared Function Text262() As String
        Return If(CachedStrings(262), DecodeString(262, 70869, 1013))
    End Function
    Public Shared Function Text263() As String
        Return If(CachedStrings(263), DecodeString(263, 71882, 1117))
    End Function
    ''' <summary>
    ''' 72999 + 3344 = 76343, the offset of Text265.
    ''' </summary>
    Public Shared Function Text264() As String
        Return If(CachedStrings(264), DecodeString(264, 72999, 3344))
    End Function
    Public Shared Function Text265() As String
        Return If(CachedStrings(265), DecodeString(265, 76343, 1841))
    End Function
    Public Shared Function Text266() As String
        Return If(CachedStrings(266), DecodeString(266, 78184, 1144))
    End Function
    Public Shared Function Text267() As String
        Return If(CachedStrings(267), DecodeString(267, 79328, 758))
    End Function
    Public Shared Function Text268() As String
        Return If(CachedStrings(268), DecodeString(268, 80086, 949))
    End Function
    ''' <summary>
    ''' 81035 + 463 = 81498.
    ''' </summary>
    Public Shared Function Text269() As String
        Return If(CachedStrings(269), DecodeString(269, 81035, 463))
    End Function
    Public Shared Function Text270() As String
        Return If(CachedStrings(270), DecodeString(270, 81498, 679))
    End Function
    Public Shared Function Text271() As String
        Return If(CachedStrings(271), DecodeString(271, 82177, 794))
    End Function
    Public Shared Function Text272() As String
        Return If(CachedStrings(272), DecodeString(272, 82971, 746))
    End Function
    ''' <summary>
    ''' 83717 + 1780 = 85497. The 239-byte Text274 then ends at 85736.
    ''' </summary>
    Public Shared Function Text273() As String
        Return If(CachedStrings(273), DecodeString(273, 83717, 1780))
    End Function
    Public Shared Function Text274() As String
        Return If(CachedStrings(274), DecodeString(274, 85497, 239))
    End Function
    Public Shared Function Text275() As String
        Return If(CachedStrings(275), DecodeString(275, 85736, 1482))
    End Function
    ''' <summary>
    ''' 87218 + 2579 = 89797.
    ''' </summary>
    Public Shared Function Text276() As String
        Return If(CachedStrings(276), DecodeString(276, 87218, 2579))
    End Function
    Public Shared Function Text277() As String
        Return If(CachedStrings(277), DecodeString(277, 89797, 633))
    End Function
    Public Shared Function Text278() As String
        Return If(CachedStrings(278), DecodeString(278, 90430, 1382))
    End Function
    Public Shared Function Text279() As String
        Return If(CachedStrings(279), DecodeString(279, 91812, 647))
    End Function
    Public Shared Function Text280() As String
        Return If(CachedStrings(280), DecodeString(280, 92459, 676))
    End Function
    ''' <summary>
    ''' 93135 + 600 = 93735.
    ''' </summary>
    Public Shared Function Text281() As String
        Return If(CachedStrings(281), DecodeString(281, 93135, 600))
    End Function
    Public Shared Function Text282() As String
        Return If(CachedStrings(282), DecodeString(282, 93735, 621))
    End Function
    Public Shared Function Text283() As String
        Return If(CachedStrings(283), DecodeString(283, 94356, 383))
    End Function
    ''' <summary>
    ''' 94739 + 1452 = 96191.
    ''' </summary>
    Public Shared Function Text284() As String
        Return If(CachedStrings(284), DecodeString(284, 94739, 1452))
    End Function
    Public Shared Function Text285() As String
        Return If(CachedStrings(285), DecodeString(285, 96191, 455))
    End Function
    Public Shared Function Text286() As String
        Return If(CachedStrings(286), DecodeString(286, 96646, 424))
    End Function
    Public Shared Function Text287() As String
        Return If(CachedStrings(287), DecodeString(287, 97070, 377))
    End Function
    Public Shared Function Text288() As String
        Return If(CachedStrings(288), DecodeString(288, 97447, 325))
    End Function
    ''' <summary>
    ''' Text221 through Text289 hold bytes 3569 through 98041. That is 94473 of the table's 100819
    ''' bytes, about 94 percent. Once all of them have been called, most of the table also sits in
    ''' CachedStrings as decoded strings.
    ''' </summary>
    Public Shared Function Text289() As String
        Return If(CachedStrings(289), DecodeString(289, 97772, 270))
    End Function
    Public Shared Function Text290() As String
        ' Short texts resume after the long run. 97772 + 270 = 98042, carried over from Text289.
        Return If(CachedStrings(290), DecodeString(290, 98042, 58))
    End Function
    Public Shared Function Text291() As String
        ' Text291 and Text292 are 7 bytes each, and Text293 and Text294 are 8 bytes each. Their
        ' offsets are 98100, 98107, 98114 and 98122.
        Return If(CachedStrings(291), DecodeString(291, 98100, 7))
    End Function
    Public Shared Function Text292() As String
        Return If(CachedStrings(292), DecodeString(292, 98107, 7))
    End Function
    Public Shared Function Text293() As String
        Return If(CachedStrings(293), DecodeString(293, 98114, 8))
    End Function
    Public Shared Function Text294() As String
        Return If(CachedStrings(294), DecodeString(294, 98122, 8))
    End Function
    Public Shared Function Text295() As String
        ' Text295 and Text296 are both 59 bytes long: 98130 + 59 = 98189, and 98189 + 59 = 98248.
        Return If(CachedStrings(295), DecodeString(295, 98130, 59))
    End Function
    Public Shared Function Text296() As String
        Return If(CachedStrings(296), DecodeString(296, 98189, 59))
    End Function
    Public Shared Function Text297() As String
        Return If(CachedStrings(297), DecodeString(297, 98248, 10))
    End Function
    Public Shared Function Text298() As String
        Return If(CachedStrings(298), DecodeString(298, 98258, 10))
    End Function
    Public Shared Function Text299() As String
        Return If(CachedStrings(299), DecodeString(299, 98268, 9))
    End Function
    Public Shared Function Text300() As String
        Return If(CachedStrings(300), DecodeString(300, 98277, 7))
    End Function
    ''' <summary>
    ''' 98284 + 11 = 98295, where a 64-byte text follows.
    ''' </summary>
    Public Shared Function Text301() As String
        Return If(CachedStrings(301), DecodeString(301, 98284, 11))
    End Function
    Public Shared Function Text302() As String
        Return If(CachedStrings(302), DecodeString(302, 98295, 64))
    End Function
    Public Shared Function Text303() As String
        Return If(CachedStrings(303), DecodeString(303, 98359, 5))
    End Function
    ''' <summary>
    ''' 98364 + 10 = 98374.
    ''' </summary>
    Public Shared Function Text304() As String
        Return If(CachedStrings(304), DecodeString(304, 98364, 10))
    End Function
    Public Shared Function Text305() As String
        Return If(CachedStrings(305), DecodeString(305, 98374, 59))
    End Function
    Public Shared Function Text306() As String
        Return If(CachedStrings(306), DecodeString(306, 98433, 4))
    End Function
    Public Shared Function Text307() As String
        Return If(CachedStrings(307), DecodeString(307, 98437, 8))
    End Function
    Public Shared Function Text308() As String
        Return If(CachedStrings(308), DecodeString(308, 98445, 15))
    End Function
    ''' <summary>
    ''' 98460 + 63 = 98523.
    ''' </summary>
    Public Shared Function Text309() As String
        Return If(CachedStrings(309), DecodeString(309, 98460, 63))
    End Function
    Public Shared Function Text310() As String
        Return If(CachedStrings(310), DecodeString(310, 98523, 9))
    End Function
    Public Shared Function Text311() As String
        Return If(CachedStrings(311), DecodeString(311, 98532, 11))
    End Function
    Public Shared Function Text312() As String
        Return If(CachedStrings(312), DecodeString(312, 98543, 10))
    End Function
    ''' <summary>
    ''' 98553 + 66 = 98619. Text314's 64 bytes end at 98683.
    ''' </summary>
    Public Shared Function Text313() As String
        Return If(CachedStrings(313), DecodeString(313, 98553, 66))
    End Function
    Public Shared Function Text314() As String
        Return If(CachedStrings(314), DecodeString(314, 98619, 64))
    End Function
    ''' <summary>
    ''' Once slot 315 is filled, this accessor no longer reads EncodedBytes. It keeps working even
    ''' if EncodedBytes is later set to Nothing; only accessors not yet called would then throw.
    ''' </summary>
    Public Shared Function Text315() As String
        Return If(CachedStrings(315), DecodeString(315, 98683, 58))
    End Function
    Public Shared Function Text316() As String
        Return If(CachedStrings(316), DecodeString(316, 98741, 64))
    End Function
    Public Shared Function Text317() As String
        Return If(CachedStrings(317), DecodeString(317, 98805, 10))
    End Function
    Public Shared Function Text318() As String
        Return If(CachedStrings(318), DecodeString(318, 98815, 60))
    End Function
    Public Shared Function Text319() As String
        Return If(CachedStrings(319), DecodeString(319, 98875, 9))
    End Function
    ''' <summary>
    ''' 98884 + 57 = 98941. Text321 and Text322 are then 5 bytes each and end at 98951.
    ''' </summary>
    Public Shared Function Text320() As String
        Return If(CachedStrings(320), DecodeString(320, 98884, 57))
    End Function
    Public Shared Function Text321() As String
        Return If(CachedStrings(321), DecodeString(321, 98941, 5))
    End Function
    Public Shared Function Text322() As String
        Return If(CachedStrings(322), DecodeString(322, 98946, 5))
    End Function
    Public Shared Function Text323() As String
        Return If(CachedStrings(323), DecodeString(323, 98951, 14))
    End Function
    Public Shared Function Text324() As String
        Return If(CachedStrings(324), DecodeString(324, 98965, 61))
    End Function
    Public Shared Function Text325() As String
        Return If(CachedStrings(325), DecodeString(325, 99026, 74))
    End Function
    Public Shared Function Text326() As String
        Return If(CachedStrings(326), DecodeString(326, 99100, 71))
    End Function
    ''' <summary>
    ''' 99171 + 76 = 99247.
    ''' </summary>
    Public Shared Function Text327() As String
        Return If(CachedStrings(327), DecodeString(327, 99171, 76))
    End Function
    Public Shared Function Text328() As String
        Return If(CachedStrings(328), DecodeString(328, 99247, 74))
    End Function
    Public Shared Function Text329() As String
        Return If(CachedStrings(329), DecodeString(329, 99321, 76))
    End Function
    ''' <summary>
    ''' Text330 and Text331 are both 61 bytes: 99397 + 61 = 99458, and 99458 + 61 = 99519.
    ''' </summary>
    Public Shared Function Text330() As String
        Return If(CachedStrings(330), DecodeString(330, 99397, 61))
    End Function
    Public Shared Function Text331() As String
        Return If(CachedStrings(331), DecodeString(331, 99458, 61))
    End Function
    Public Shared Function Text332() As String
        Return If(CachedStrings(332), DecodeString(332, 99519, 60))
    End Function
    ''' <summary>
    ''' 99579 + 10 = 99589.
    ''' </summary>
    Public Shared Function Text333() As String
        Return If(CachedStrings(333), DecodeString(333, 99579, 10))
    End Function
    Public Shared Function Text334() As String
        Return If(CachedStrings(334), DecodeString(334, 99589, 66))
    End Function
    Public Shared Function Text335() As String
        Return If(CachedStrings(335), DecodeString(335, 99655, 73))
    End Function
    ''' <summary>
    ''' 99728 + 76 = 99804. Text337's 70 bytes end at 99874.
    ''' </summary>
    Public Shared Function Text336() As String
        Return If(CachedStrings(336), DecodeString(336, 99728, 76))
    End Function
    Public Shared Function Text337() As String
        Return If(CachedStrings(337), DecodeString(337, 99804, 70))
    End Function
    Public Shared Function Text338() As String
        Return If(CachedStrings(338), DecodeString(338, 99874, 11))
    End Function
    Public Shared Function Text339() As String
        Return If(CachedStrings(339), DecodeString(339, 99885, 17))
    End Function
    Public Shared Function Text340() As String
        Return If(CachedStrings(340), DecodeString(340, 99902, 16))
    End Function
    Public Shared Function Text341() As String
        Return If(CachedStrings(341), DecodeString(341, 99918, 9))
    End Function
    Public Shared Function Text342() As String
        Return If(CachedStrings(342), DecodeString(342, 99927, 12))
    End Function
    Public Shared Function Text343() As String
        Return If(CachedStrings(343), DecodeString(343, 99939, 11))
    End Function
    Public Shared Function Text344() As String
        Return If(CachedStrings(344), DecodeString(344, 99950, 20))
    End Function
    ''' <summary>
    ''' Assigning a fresh array to CachedStrings drops every cached text at once, because each new
    ''' slot starts as Nothing. Each accessor, including this one, then decodes again on its next
    ''' call.
    ''' </summary>
    Public Shared Function Text345() As String
        Return If(CachedStrings(345), DecodeString(345, 99970, 13))
    End Function
    Public Shared Function Text346() As String
        Return If(CachedStrings(346), DecodeString(346, 99983, 11))
    End Function
    ''' <summary>
    ''' 99994 + 9 = 100003, the offset of Text348.
    ''' </summary>
    Public Shared Function Text347() As String
        Return If(CachedStrings(347), DecodeString(347, 99994, 9))
    End Function
    Public Shared Function Text348() As String
        ' This is the first offset above 100000. Integer holds values up to 2147483647, so the
        ' offsets have far more room than the table uses.
        Return If(CachedStrings(348), DecodeString(348, 100003, 10))
    End Function
    Public Shared Function Text349() As String
        Return If(CachedStrings(349), DecodeString(349, 100013, 9))
    End Function
    ''' <summary>
    ''' 100022 + 11 = 100033.
    ''' </summary>
    Public Shared Function Text350() As String
        Return If(CachedStrings(350), DecodeString(350, 100022, 11))
    End Function
    Public Shared Function Text351() As String
        Return If(CachedStrings(351), DecodeString(351, 100033, 8))
    End Function
    Public Shared Function Text352() As String
        Return If(CachedStrings(352), DecodeString(352, 100041, 11))
    End Function
    Public Shared Function Text353() As String
        Return If(CachedStrings(353), DecodeString(353, 100052, 8))
    End Function
    Public Shared Function Text354() As String
        Return If(CachedStrings(354), DecodeString(354, 100060, 7))
    End Function
    Public Shared Function Text355() As String
        Return If(CachedStrings(355), DecodeString(355, 100067, 7))
    End Function
    Public Shared Function Text356() As String
        ' Text356 and Text357 are both 75 bytes long: 100074 + 75 = 100149, and 100149 + 75 =
        ' 100224.
        Return If(CachedStrings(356), DecodeString(356, 100074, 75))
    End Function
    Public Shared Function Text357() As String
        Return If(CachedStrings(357), DecodeString(357, 100149, 75))
    End Function
    Public Shared Function Text358() As String
        Return If(CachedStrings(358), DecodeString(358, 100224, 66))
    End Function
    Public Shared Function Text359() As String
        Return If(CachedStrings(359), DecodeString(359, 100290, 10))
    End Function
    ''' <summary>
    ''' Text360 and Text361 are both 68 bytes: 100300 + 68 = 100368, and 100368 + 68 = 100436.
    ''' </summary>
    Public Shared Function Text360() As String
        Return If(CachedStrings(360), DecodeString(360, 100300, 68))
    End Function
    Public Shared Function Text361() As String
        Return If(CachedStrings(361), DecodeString(361, 100368, 68))
    End Function
    Public Shared Function Text362() As String
        Return If(CachedStrings(362), DecodeString(362, 100436, 64))
    End Function
    ''' <summary>
    ''' 100500 + 62 = 100562.
    ''' </summary>
    Public Shared Function Text363() As String
        Return If(CachedStrings(363), DecodeString(363, 100500, 62))
    End Function
    Public Shared Function Text364() As String
        Return If(CachedStrings(364), DecodeString(364, 100562, 57))
    End Function
    ''' <summary>
    ''' 100619 + 61 = 100680.
    ''' </summary>
    Public Shared Function Text365() As String
        Return If(CachedStrings(365), DecodeString(365, 100619, 61))
    End Function
    Public Shared Function Text366() As String
        Return If(CachedStrings(366), DecodeString(366, 100680, 66))
    End Function
    Public Shared Function Text367() As String
        Return If(CachedStrings(367), DecodeString(367, 100746, 14))
    End Function
    Public Shared Function Text368() As String
        Return If(CachedStrings(368), DecodeString(368, 100760, 7))
    End Function
    Public Shared Function Text369() As String
        Return If(CachedStrings(369), DecodeString(369, 100767, 23))
    End Function
    ''' <summary>
    ''' Text370 and Text371 are 6 bytes each: 100790 + 6 = 100796, and 100796 + 6 = 100802, where
    ''' Text372 begins.
    ''' </summary>
    Public Shared Function Text370() As String
        Return If(CachedStrings(370), DecodeString(370, 100790, 6))
    End Function
    Public Shared Function Text371() As String
        Return If(CachedStrings(371), DecodeString(371, 100796, 6))
    End Function
    ''' <summary>
    ''' 100802 + 7 = 100809, the offset of the last entry.
    ''' </summary>
    Public Shared Function Text372() As String
        Return If(CachedStrings(372), DecodeString(372, 100802, 7))
    End Function
    ''' <summary>
    ''' Each offset from 0 up to 100819 equals the previous offset plus the previous length, so no
    ''' byte is read by two accessors and none is skipped. The one shared offset is 1092, used by
    ''' Text76 and Text77, and Text76 reads nothing from it.
    ''' </summary>
    Public Shared Function Text373() As String
        ' This is the last entry: 100809 + 10 = 100819, the minimum size of EncodedBytes. A new
        ' text would take index 374, start at offset 100819, and need CachedStrings to hold 375
        ' slots.
        Return If(CachedStrings(373), DecodeString(373, 100809, 10))
    End Function
End Class
End Namespace
