Namespace Global.aaa
''' <summary>
''' Texts of the staff stores and of their SQL and export forms, read from the same table as the
''' accessors in ado.vb (indices 1000 to 1144).
''' </summary>
Partial Friend Class ado
    ''' <summary>
    ''' Every accessor in this part has one shape. The two-operand If returns CachedStrings(1000)
    ''' when that element is not Nothing, and only otherwise evaluates the DecodeString call. So
    ''' DecodeString runs only for an index whose slot is still Nothing. In each accessor the index
    ''' given to CachedStrings and the first argument of DecodeString are the same number.
    ''' </summary>
    Public Shared Function BirthDate() As String
        Return If(CachedStrings(1000), DecodeString(1000, 120000, 12))
    End Function

    ''' <summary>
    ''' The second argument of each call equals the previous call's second plus third argument:
    ''' 120000 + 12 = 120012, the value passed here. So the pairs in this part form one unbroken run
    ''' with no gap or overlap.
    ''' </summary>
    Public Shared Function BirthDateColumn() As String
        Return If(CachedStrings(1001), DecodeString(1001, 120012, 18))
    End Function

    ''' <summary>
    ''' 120012 + 18 gives 120030. An entry inserted or lengthened anywhere in the run moves the
    ''' second argument of every later accessor by the same amount, while the indices still step by
    ''' one.
    ''' </summary>
    Public Shared Function BirthDate_p() As String
        Return If(CachedStrings(1002), DecodeString(1002, 120030, 14))
    End Function

    ''' <summary>
    ''' Indices rise by exactly one from accessor to accessor, from 1000 to 1144 with none skipped,
    ''' so the run follows index order: 120030 + 14 = 120044 for index 1003.
    ''' </summary>
    Public Shared Function CertificateExpiry() As String
        Return If(CachedStrings(1003), DecodeString(1003, 120044, 20))
    End Function

    ''' <summary>
    ''' 120044 + 20 = 120064 for index 1004. Third arguments in this part range from 5, at indices
    ''' 1018 and 1116, up to 70, at index 1141.
    ''' </summary>
    Public Shared Function CertificateExpiryColumn() As String
        Return If(CachedStrings(1004), DecodeString(1004, 120064, 26))
    End Function

    ''' <summary>
    ''' 120064 + 26 = 120090. A non-Nothing CachedStrings(1005) is returned without calling
    ''' DecodeString, so these two numbers are used only while that slot is Nothing.
    ''' </summary>
    Public Shared Function CertificateExpiry_p() As String
        Return If(CachedStrings(1005), DecodeString(1005, 120090, 22))
    End Function

    ''' <summary>
    ''' 120090 + 22 = 120112, and 120112 + 17 = 120129 is the second argument of the next accessor,
    ''' index 1007.
    ''' </summary>
    Public Shared Function CertificateNbr() As String
        Return If(CachedStrings(1006), DecodeString(1006, 120112, 17))
    End Function

    Public Shared Function ClosingParentheses() As String
        Return If(CachedStrings(1007), DecodeString(1007, 120129, 21))
    End Function

    ''' <summary>
    ''' 120129 + 21 = 120150, and this entry's third argument of 30 brings the run to 120180 for
    ''' index 1009.
    ''' </summary>
    Public Shared Function ClosingParenthesesWithComma() As String
        Return If(CachedStrings(1008), DecodeString(1008, 120150, 30))
    End Function

    Public Shared Function ColumnNames() As String
        Return If(CachedStrings(1009), DecodeString(1009, 120180, 14))
    End Function

    ''' <summary>
    ''' Continuing from 1009, 120180 + 14 = 120194 is passed here with 25, so index 1011 starts its
    ''' pair at 120219.
    ''' </summary>
    Public Shared Function DisplayInImperialUnits() As String
        Return If(CachedStrings(1010), DecodeString(1010, 120194, 25))
    End Function

    Public Shared Function EmergencyContactName() As String
        Return If(CachedStrings(1011), DecodeString(1011, 120219, 23))
    End Function

    Public Shared Function EmergencyContactPhone() As String
        Return If(CachedStrings(1012), DecodeString(1012, 120242, 24))
    End Function

    ''' <summary>
    ''' For index 1013, 120242 + 24 from the previous accessor gives 120266, and adding 12 gives
    ''' 120278 for GoEmployeeID.
    ''' </summary>
    Public Shared Function FirstName() As String
        Return If(CachedStrings(1013), DecodeString(1013, 120266, 12))
    End Function

    Public Shared Function GoEmployeeID() As String
        Return If(CachedStrings(1014), DecodeString(1014, 120278, 15))
    End Function

    ''' <summary>
    ''' Index 1015 carries a third argument of 9: 120293 + 9 = 120302, the second argument of
    ''' Height_cm.
    ''' </summary>
    Public Shared Function Height() As String
        Return If(CachedStrings(1015), DecodeString(1015, 120293, 9))
    End Function

    Public Shared Function Height_cm() As String
        Return If(CachedStrings(1016), DecodeString(1016, 120302, 12))
    End Function

    Public Shared Function Height_cm_p() As String
        Return If(CachedStrings(1017), DecodeString(1017, 120314, 14))
    End Function

    ''' <summary>
    ''' Index 1018 has the smallest third argument in this part, 5, which only index 1116 shares;
    ''' 120328 + 5 = 120333 starts InsertInTable.
    ''' </summary>
    Public Shared Function ID() As String
        Return If(CachedStrings(1018), DecodeString(1018, 120328, 5))
    End Function

    Public Shared Function InsertInTable() As String
        Return If(CachedStrings(1019), DecodeString(1019, 120333, 16))
    End Function

    ''' <summary>
    ''' InstructionsForCreatingTable1 through 9 each pass 32, while 1A, 2A and 10 through 21 each
    ''' pass 33. So from 120349 the second arguments step by 32 or 33 in the order the accessors
    ''' appear: 120349, 120381, 120414, 120446 and so on.
    ''' </summary>
    Public Shared Function InstructionsForCreatingTable1() As String
        Return If(CachedStrings(1020), DecodeString(1020, 120349, 32))
    End Function

    Public Shared Function InstructionsForCreatingTable1A() As String
        Return If(CachedStrings(1021), DecodeString(1021, 120381, 33))
    End Function

    Public Shared Function InstructionsForCreatingTable2() As String
        Return If(CachedStrings(1022), DecodeString(1022, 120414, 32))
    End Function

    Public Shared Function InstructionsForCreatingTable2A() As String
        Return If(CachedStrings(1023), DecodeString(1023, 120446, 33))
    End Function

    ''' <summary>
    ''' From InstructionsForCreatingTable3 to 9 the step is a steady 32: 120479, 120511, 120543 and
    ''' on to 120671 at index 1030.
    ''' </summary>
    Public Shared Function InstructionsForCreatingTable3() As String
        Return If(CachedStrings(1024), DecodeString(1024, 120479, 32))
    End Function

    Public Shared Function InstructionsForCreatingTable4() As String
        Return If(CachedStrings(1025), DecodeString(1025, 120511, 32))
    End Function

    Public Shared Function InstructionsForCreatingTable5() As String
        Return If(CachedStrings(1026), DecodeString(1026, 120543, 32))
    End Function

    Public Shared Function InstructionsForCreatingTable6() As String
        Return If(CachedStrings(1027), DecodeString(1027, 120575, 32))
    End Function

    Public Shared Function InstructionsForCreatingTable7() As String
        Return If(CachedStrings(1028), DecodeString(1028, 120607, 32))
    End Function

    Public Shared Function InstructionsForCreatingTable8() As String
        Return If(CachedStrings(1029), DecodeString(1029, 120639, 32))
    End Function

    Public Shared Function InstructionsForCreatingTable9() As String
        Return If(CachedStrings(1030), DecodeString(1030, 120671, 32))
    End Function

    ''' <summary>
    ''' From index 1031 to 1042 the step is 33, and 120703 + 12 × 33 = 121099, exactly the second
    ''' argument of LastDiveID.
    ''' </summary>
    Public Shared Function InstructionsForCreatingTable10() As String
        Return If(CachedStrings(1031), DecodeString(1031, 120703, 33))
    End Function

    Public Shared Function InstructionsForCreatingTable11() As String
        Return If(CachedStrings(1032), DecodeString(1032, 120736, 33))
    End Function

    Public Shared Function InstructionsForCreatingTable12() As String
        Return If(CachedStrings(1033), DecodeString(1033, 120769, 33))
    End Function

    Public Shared Function InstructionsForCreatingTable13() As String
        Return If(CachedStrings(1034), DecodeString(1034, 120802, 33))
    End Function

    Public Shared Function InstructionsForCreatingTable14() As String
        Return If(CachedStrings(1035), DecodeString(1035, 120835, 33))
    End Function

    Public Shared Function InstructionsForCreatingTable15() As String
        Return If(CachedStrings(1036), DecodeString(1036, 120868, 33))
    End Function

    Public Shared Function InstructionsForCreatingTable16() As String
        Return If(CachedStrings(1037), DecodeString(1037, 120901, 33))
    End Function

    Public Shared Function InstructionsForCreatingTable17() As String
        Return If(CachedStrings(1038), DecodeString(1038, 120934, 33))
    End Function

    Public Shared Function InstructionsForCreatingTable18() As String
        Return If(CachedStrings(1039), DecodeString(1039, 120967, 33))
    End Function

    Public Shared Function InstructionsForCreatingTable19() As String
        Return If(CachedStrings(1040), DecodeString(1040, 121000, 33))
    End Function

    Public Shared Function InstructionsForCreatingTable20() As String
        Return If(CachedStrings(1041), DecodeString(1041, 121033, 33))
    End Function

    Public Shared Function InstructionsForCreatingTable21() As String
        Return If(CachedStrings(1042), DecodeString(1042, 121066, 33))
    End Function

    ''' <summary>
    ''' 121099 + 13 = 121112. LastDive_BT, _DP, _RG and _SR then pass 14 each, so they begin at
    ''' 121112, 121126, 121140 and 121154, and the run reaches 121168 at LastName.
    ''' </summary>
    Public Shared Function LastDiveID() As String
        Return If(CachedStrings(1043), DecodeString(1043, 121099, 13))
    End Function

    Public Shared Function LastDive_BT() As String
        Return If(CachedStrings(1044), DecodeString(1044, 121112, 14))
    End Function

    Public Shared Function LastDive_DP() As String
        Return If(CachedStrings(1045), DecodeString(1045, 121126, 14))
    End Function

    Public Shared Function LastDive_RG() As String
        Return If(CachedStrings(1046), DecodeString(1046, 121140, 14))
    End Function

    Public Shared Function LastDive_SR() As String
        Return If(CachedStrings(1047), DecodeString(1047, 121154, 14))
    End Function

    Public Shared Function LastName() As String
        Return If(CachedStrings(1048), DecodeString(1048, 121168, 11))
    End Function

    ''' <summary>
    ''' 121179 + 11 = 121190 for MedCertificateExpiry_p, whose 25 carries the run to 121215.
    ''' </summary>
    Public Shared Function LongName() As String
        Return If(CachedStrings(1049), DecodeString(1049, 121179, 11))
    End Function

    Public Shared Function MedCertificateExpiry_p() As String
        Return If(CachedStrings(1050), DecodeString(1050, 121190, 25))
    End Function

    Public Shared Function MedicalCertificateExpiry() As String
        Return If(CachedStrings(1051), DecodeString(1051, 121215, 27))
    End Function

    ''' <summary>
    ''' Index 1052 passes 33, the largest third argument between indices 1043 and 1094; 121242 + 33
    ''' = 121275 for MedicalCertificateNbr.
    ''' </summary>
    Public Shared Function MedicalCertificateExpiryColumn() As String
        Return If(CachedStrings(1052), DecodeString(1052, 121242, 33))
    End Function

    Public Shared Function MedicalCertificateNbr() As String
        Return If(CachedStrings(1053), DecodeString(1053, 121275, 24))
    End Function

    Public Shared Function MiddleName() As String
        Return If(CachedStrings(1054), DecodeString(1054, 121299, 13))
    End Function

    Public Shared Function OldCertificateNbr() As String
        Return If(CachedStrings(1055), DecodeString(1055, 121312, 20))
    End Function

    Public Shared Function OtherRole() As String
        Return If(CachedStrings(1056), DecodeString(1056, 121332, 12))
    End Function

    Public Shared Function PicturePath() As String
        Return If(CachedStrings(1057), DecodeString(1057, 121344, 14))
    End Function

    ''' <summary>
    ''' RefName through RefTimeStamp, indices 1058 to 1061, pass 10, 11, 11 and 15. So 121358 + 10 +
    ''' 11 + 11 + 15 = 121405, the start of SaveNewInstructions1.
    ''' </summary>
    Public Shared Function RefName() As String
        Return If(CachedStrings(1058), DecodeString(1058, 121358, 10))
    End Function

    Public Shared Function RefText1() As String
        Return If(CachedStrings(1059), DecodeString(1059, 121368, 11))
    End Function

    Public Shared Function RefText2() As String
        Return If(CachedStrings(1060), DecodeString(1060, 121379, 11))
    End Function

    Public Shared Function RefTimeStamp() As String
        Return If(CachedStrings(1061), DecodeString(1061, 121390, 15))
    End Function

    ''' <summary>
    ''' SaveNewInstructions1 to 9 pass 23 each, and 10 and 11 pass 24. From 121405 the run therefore
    ''' reaches 121405 + 9 × 23 + 2 × 24 = 121660 at Sedentary.
    ''' </summary>
    Public Shared Function SaveNewInstructions1() As String
        Return If(CachedStrings(1062), DecodeString(1062, 121405, 23))
    End Function

    Public Shared Function SaveNewInstructions2() As String
        Return If(CachedStrings(1063), DecodeString(1063, 121428, 23))
    End Function

    Public Shared Function SaveNewInstructions3() As String
        Return If(CachedStrings(1064), DecodeString(1064, 121451, 23))
    End Function

    Public Shared Function SaveNewInstructions4() As String
        Return If(CachedStrings(1065), DecodeString(1065, 121474, 23))
    End Function

    Public Shared Function SaveNewInstructions5() As String
        Return If(CachedStrings(1066), DecodeString(1066, 121497, 23))
    End Function

    Public Shared Function SaveNewInstructions6() As String
        Return If(CachedStrings(1067), DecodeString(1067, 121520, 23))
    End Function

    Public Shared Function SaveNewInstructions7() As String
        Return If(CachedStrings(1068), DecodeString(1068, 121543, 23))
    End Function

    Public Shared Function SaveNewInstructions8() As String
        Return If(CachedStrings(1069), DecodeString(1069, 121566, 23))
    End Function

    Public Shared Function SaveNewInstructions9() As String
        Return If(CachedStrings(1070), DecodeString(1070, 121589, 23))
    End Function

    Public Shared Function SaveNewInstructions10() As String
        Return If(CachedStrings(1071), DecodeString(1071, 121612, 24))
    End Function

    Public Shared Function SaveNewInstructions11() As String
        Return If(CachedStrings(1072), DecodeString(1072, 121636, 24))
    End Function

    ''' <summary>
    ''' Sedentary, SedentaryColumn and Sedentary_p pass 12, 18 and 14, the same third arguments as
    ''' BirthDate, BirthDateColumn and BirthDate_p at indices 1000 to 1002; 121660 + 44 = 121704.
    ''' </summary>
    Public Shared Function Sedentary() As String
        Return If(CachedStrings(1073), DecodeString(1073, 121660, 12))
    End Function

    Public Shared Function SedentaryColumn() As String
        Return If(CachedStrings(1074), DecodeString(1074, 121672, 18))
    End Function

    Public Shared Function Sedentary_p() As String
        Return If(CachedStrings(1075), DecodeString(1075, 121690, 14))
    End Function

    ''' <summary>
    ''' SensorToChestDistance and its _cm and _cm_p forms pass 24, 27 and 29, so 121704 + 80 =
    ''' 121784, the second argument of SqlValue.
    ''' </summary>
    Public Shared Function SensorToChestDistance() As String
        Return If(CachedStrings(1076), DecodeString(1076, 121704, 24))
    End Function

    Public Shared Function SensorToChestDistance_cm() As String
        Return If(CachedStrings(1077), DecodeString(1077, 121728, 27))
    End Function

    Public Shared Function SensorToChestDistance_cm_p() As String
        Return If(CachedStrings(1078), DecodeString(1078, 121755, 29))
    End Function

    Public Shared Function SqlValue() As String
        Return If(CachedStrings(1079), DecodeString(1079, 121784, 11))
    End Function

    ''' <summary>
    ''' Standby, StandbyColumn and Standby_p pass 10, 16 and 12, so 121795 + 38 = 121833, the start
    ''' of UpdateCertificateNbr.
    ''' </summary>
    Public Shared Function Standby() As String
        Return If(CachedStrings(1080), DecodeString(1080, 121795, 10))
    End Function

    Public Shared Function StandbyColumn() As String
        Return If(CachedStrings(1081), DecodeString(1081, 121805, 16))
    End Function

    Public Shared Function Standby_p() As String
        Return If(CachedStrings(1082), DecodeString(1082, 121821, 12))
    End Function

    ''' <summary>
    ''' The eight Update accessors from index 1083 to 1090 pass 23, 29, 30, 18, 17, 30, 19 and 18, a
    ''' total of 184, so 121833 + 184 = 122017 starts Weight.
    ''' </summary>
    Public Shared Function UpdateCertificateNbr() As String
        Return If(CachedStrings(1083), DecodeString(1083, 121833, 23))
    End Function

    Public Shared Function UpdateEmergencyContactName() As String
        Return If(CachedStrings(1084), DecodeString(1084, 121856, 29))
    End Function

    Public Shared Function UpdateEmergencyContactPhone() As String
        Return If(CachedStrings(1085), DecodeString(1085, 121885, 30))
    End Function

    Public Shared Function UpdateFirstName() As String
        Return If(CachedStrings(1086), DecodeString(1086, 121915, 18))
    End Function

    Public Shared Function UpdateLastName() As String
        Return If(CachedStrings(1087), DecodeString(1087, 121933, 17))
    End Function

    Public Shared Function UpdateMedicalCertificateNbr() As String
        Return If(CachedStrings(1088), DecodeString(1088, 121950, 30))
    End Function

    Public Shared Function UpdateMiddleName() As String
        Return If(CachedStrings(1089), DecodeString(1089, 121980, 19))
    End Function

    Public Shared Function UpdateOtherRole() As String
        Return If(CachedStrings(1090), DecodeString(1090, 121999, 18))
    End Function

    ''' <summary>
    ''' Weight, Weight_kg and Weight_kg_p pass 9, 12 and 14, the same as Height, Height_cm and
    ''' Height_cm_p at indices 1015 to 1017; 122017 + 35 = 122052.
    ''' </summary>
    Public Shared Function Weight() As String
        Return If(CachedStrings(1091), DecodeString(1091, 122017, 9))
    End Function

    Public Shared Function Weight_kg() As String
        Return If(CachedStrings(1092), DecodeString(1092, 122026, 12))
    End Function

    Public Shared Function Weight_kg_p() As String
        Return If(CachedStrings(1093), DecodeString(1093, 122038, 14))
    End Function

    ''' <summary>
    ''' WhereEmployeeID is the last accessor here with a descriptive name. From index 1095 on, the
    ''' functions are named Text1095 to Text1144 but keep the same lookup and the same unbroken run:
    ''' 122052 + 18 = 122070.
    ''' </summary>
    Public Shared Function WhereEmployeeID() As String
        Return If(CachedStrings(1094), DecodeString(1094, 122052, 18))
    End Function

    ''' <summary>
    ''' Text1095 to Text1099 each pass 7, so they begin at 122070, 122077, 122084, 122091 and
    ''' 122098, and 122098 + 7 = 122105 starts Text1100.
    ''' </summary>
    Public Shared Function Text1095() As String
        Return If(CachedStrings(1095), DecodeString(1095, 122070, 7))
    End Function

    Public Shared Function Text1096() As String
        Return If(CachedStrings(1096), DecodeString(1096, 122077, 7))
    End Function

    Public Shared Function Text1097() As String
        Return If(CachedStrings(1097), DecodeString(1097, 122084, 7))
    End Function

    Public Shared Function Text1098() As String
        Return If(CachedStrings(1098), DecodeString(1098, 122091, 7))
    End Function

    Public Shared Function Text1099() As String
        Return If(CachedStrings(1099), DecodeString(1099, 122098, 7))
    End Function

    Public Shared Function Text1100() As String
        Return If(CachedStrings(1100), DecodeString(1100, 122105, 16))
    End Function

    Public Shared Function Text1101() As String
        Return If(CachedStrings(1101), DecodeString(1101, 122121, 21))
    End Function

    Public Shared Function Text1102() As String
        Return If(CachedStrings(1102), DecodeString(1102, 122142, 27))
    End Function

    Public Shared Function Text1103() As String
        Return If(CachedStrings(1103), DecodeString(1103, 122169, 24))
    End Function

    Public Shared Function Text1104() As String
        Return If(CachedStrings(1104), DecodeString(1104, 122193, 26))
    End Function

    Public Shared Function Text1105() As String
        Return If(CachedStrings(1105), DecodeString(1105, 122219, 24))
    End Function

    Public Shared Function Text1106() As String
        Return If(CachedStrings(1106), DecodeString(1106, 122243, 25))
    End Function

    ''' <summary>
    ''' Text1107 passes 37, the largest third argument from index 1095 to 1128; 122268 + 37 =
    ''' 122305.
    ''' </summary>
    Public Shared Function Text1107() As String
        Return If(CachedStrings(1107), DecodeString(1107, 122268, 37))
    End Function

    Public Shared Function Text1108() As String
        Return If(CachedStrings(1108), DecodeString(1108, 122305, 19))
    End Function

    Public Shared Function Text1109() As String
        Return If(CachedStrings(1109), DecodeString(1109, 122324, 16))
    End Function

    Public Shared Function Text1110() As String
        Return If(CachedStrings(1110), DecodeString(1110, 122340, 26))
    End Function

    Public Shared Function Text1111() As String
        Return If(CachedStrings(1111), DecodeString(1111, 122366, 22))
    End Function

    Public Shared Function Text1112() As String
        Return If(CachedStrings(1112), DecodeString(1112, 122388, 23))
    End Function

    Public Shared Function Text1113() As String
        Return If(CachedStrings(1113), DecodeString(1113, 122411, 21))
    End Function

    Public Shared Function Text1114() As String
        Return If(CachedStrings(1114), DecodeString(1114, 122432, 25))
    End Function

    Public Shared Function Text1115() As String
        Return If(CachedStrings(1115), DecodeString(1115, 122457, 22))
    End Function

    ''' <summary>
    ''' Index 1116 passes 5, the other smallest third argument in this part; 122479 + 5 = 122484 for
    ''' Text1117.
    ''' </summary>
    Public Shared Function Text1116() As String
        Return If(CachedStrings(1116), DecodeString(1116, 122479, 5))
    End Function

    Public Shared Function Text1117() As String
        Return If(CachedStrings(1117), DecodeString(1117, 122484, 10))
    End Function

    Public Shared Function Text1118() As String
        Return If(CachedStrings(1118), DecodeString(1118, 122494, 11))
    End Function

    Public Shared Function Text1119() As String
        Return If(CachedStrings(1119), DecodeString(1119, 122505, 11))
    End Function

    Public Shared Function Text1120() As String
        Return If(CachedStrings(1120), DecodeString(1120, 122516, 15))
    End Function

    Public Shared Function Text1121() As String
        Return If(CachedStrings(1121), DecodeString(1121, 122531, 9))
    End Function

    Public Shared Function Text1122() As String
        Return If(CachedStrings(1122), DecodeString(1122, 122540, 20))
    End Function

    ''' <summary>
    ''' Text1123 to Text1125 pass 15 each, so 122560, 122575 and 122590 are their second arguments,
    ''' and 122590 + 15 = 122605 for Text1126.
    ''' </summary>
    Public Shared Function Text1123() As String
        Return If(CachedStrings(1123), DecodeString(1123, 122560, 15))
    End Function

    Public Shared Function Text1124() As String
        Return If(CachedStrings(1124), DecodeString(1124, 122575, 15))
    End Function

    Public Shared Function Text1125() As String
        Return If(CachedStrings(1125), DecodeString(1125, 122590, 15))
    End Function

    Public Shared Function Text1126() As String
        Return If(CachedStrings(1126), DecodeString(1126, 122605, 20))
    End Function

    Public Shared Function Text1127() As String
        Return If(CachedStrings(1127), DecodeString(1127, 122625, 28))
    End Function

    Public Shared Function Text1128() As String
        Return If(CachedStrings(1128), DecodeString(1128, 122653, 20))
    End Function

    ''' <summary>
    ''' From Text1129 the third arguments grow larger. Text1129 and Text1130 pass 50 each, so 122673
    ''' + 100 = 122773 starts Text1131.
    ''' </summary>
    Public Shared Function Text1129() As String
        Return If(CachedStrings(1129), DecodeString(1129, 122673, 50))
    End Function

    Public Shared Function Text1130() As String
        Return If(CachedStrings(1130), DecodeString(1130, 122723, 50))
    End Function

    Public Shared Function Text1131() As String
        Return If(CachedStrings(1131), DecodeString(1131, 122773, 28))
    End Function

    Public Shared Function Text1132() As String
        Return If(CachedStrings(1132), DecodeString(1132, 122801, 34))
    End Function

    Public Shared Function Text1133() As String
        Return If(CachedStrings(1133), DecodeString(1133, 122835, 28))
    End Function

    Public Shared Function Text1134() As String
        Return If(CachedStrings(1134), DecodeString(1134, 122863, 46))
    End Function

    ''' <summary>
    ''' Text1135 to Text1141 pass 56, 62, 62, 58, 68, 68 and 70, totalling 444, and 122909 + 444 =
    ''' 123353, the second argument of Text1142.
    ''' </summary>
    Public Shared Function Text1135() As String
        Return If(CachedStrings(1135), DecodeString(1135, 122909, 56))
    End Function

    Public Shared Function Text1136() As String
        Return If(CachedStrings(1136), DecodeString(1136, 122965, 62))
    End Function

    Public Shared Function Text1137() As String
        Return If(CachedStrings(1137), DecodeString(1137, 123027, 62))
    End Function

    Public Shared Function Text1138() As String
        Return If(CachedStrings(1138), DecodeString(1138, 123089, 58))
    End Function

    Public Shared Function Text1139() As String
        Return If(CachedStrings(1139), DecodeString(1139, 123147, 68))
    End Function

    Public Shared Function Text1140() As String
        Return If(CachedStrings(1140), DecodeString(1140, 123215, 68))
    End Function

    ''' <summary>
    ''' Index 1141 passes 70, the largest third argument in this part; 123283 + 70 = 123353.
    ''' </summary>
    Public Shared Function Text1141() As String
        Return If(CachedStrings(1141), DecodeString(1141, 123283, 70))
    End Function

    Public Shared Function Text1142() As String
        Return If(CachedStrings(1142), DecodeString(1142, 123353, 48))
    End Function

    Public Shared Function Text1143() As String
        Return If(CachedStrings(1143), DecodeString(1143, 123401, 44))
    End Function

    ''' <summary>
    ''' Text1144 closes this part: 123445 + 24 = 123469. The run spans 3469 from 120000, which
    ''' equals the sum of all 145 third arguments here.
    ''' </summary>
    Public Shared Function Text1144() As String
        Return If(CachedStrings(1144), DecodeString(1144, 123445, 24))
    End Function
End Class
End Namespace
