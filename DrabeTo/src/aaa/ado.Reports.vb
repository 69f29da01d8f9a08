Namespace Global.aaa
''' <summary>
''' Texts of the dive log and of the statistics export, read from the same table as the
''' accessors in ado.vb (indices 3000 to 3140).
''' </summary>
Partial Friend Class ado
    ''' <summary>
    ''' Every accessor in this part has the same lookup shape as in the other parts, and each passes
    ''' 32 as the third argument. So the second argument is always 300000 + 32 × (index − 3000); for
    ''' Text3000 that gives 300000.
    ''' </summary>
    Public Shared Function Text3000() As String
        Return If(CachedStrings(3000), DecodeString(3000, 300000, 32))
    End Function

    ''' <summary>
    ''' For Text3001, 300000 + 32 × 1 = 300032, which also equals the previous second argument plus
    ''' its 32, so neighbours have no gap or overlap.
    ''' </summary>
    Public Shared Function Text3001() As String
        Return If(CachedStrings(3001), DecodeString(3001, 300032, 32))
    End Function

    ''' <summary>
    ''' 300032 + 32 = 300064. Because the third argument never changes in this part, lengthening one
    ''' entry would shift the formula's result for every accessor after it.
    ''' </summary>
    Public Shared Function Text3002() As String
        Return If(CachedStrings(3002), DecodeString(3002, 300064, 32))
    End Function

    Public Shared Function Text3003() As String
        Return If(CachedStrings(3003), DecodeString(3003, 300096, 32))
    End Function

    ''' <summary>
    ''' A non-Nothing CachedStrings(3004) is returned as it is; DecodeString(3004, 300128, 32) is
    ''' evaluated only while that slot is Nothing.
    ''' </summary>
    Public Shared Function Text3004() As String
        Return If(CachedStrings(3004), DecodeString(3004, 300128, 32))
    End Function

    Public Shared Function Text3005() As String
        Return If(CachedStrings(3005), DecodeString(3005, 300160, 32))
    End Function

    ''' <summary>
    ''' For index 3006, 6 × 32 = 192, so the second argument is 300192.
    ''' </summary>
    Public Shared Function Text3006() As String
        Return If(CachedStrings(3006), DecodeString(3006, 300192, 32))
    End Function

    Public Shared Function Text3007() As String
        Return If(CachedStrings(3007), DecodeString(3007, 300224, 32))
    End Function

    Public Shared Function Text3008() As String
        Return If(CachedStrings(3008), DecodeString(3008, 300256, 32))
    End Function

    ''' <summary>
    ''' For index 3009 the offset from 300000 is 9 × 32 = 288, giving 300288, and the next accessor
    ''' starts 32 later at 300320.
    ''' </summary>
    Public Shared Function Text3009() As String
        Return If(CachedStrings(3009), DecodeString(3009, 300288, 32))
    End Function

    Public Shared Function Text3010() As String
        Return If(CachedStrings(3010), DecodeString(3010, 300320, 32))
    End Function

    Public Shared Function Text3011() As String
        Return If(CachedStrings(3011), DecodeString(3011, 300352, 32))
    End Function

    ''' <summary>
    ''' For index 3012, 12 × 32 = 384, giving 300384; the first argument, 3012, matches the
    ''' CachedStrings index as everywhere else.
    ''' </summary>
    Public Shared Function Text3012() As String
        Return If(CachedStrings(3012), DecodeString(3012, 300384, 32))
    End Function

    Public Shared Function Text3013() As String
        Return If(CachedStrings(3013), DecodeString(3013, 300416, 32))
    End Function

    Public Shared Function Text3014() As String
        Return If(CachedStrings(3014), DecodeString(3014, 300448, 32))
    End Function

    ''' <summary>
    ''' For index 3015, 15 × 32 = 480, giving 300480.
    ''' </summary>
    Public Shared Function Text3015() As String
        Return If(CachedStrings(3015), DecodeString(3015, 300480, 32))
    End Function

    Public Shared Function Text3016() As String
        Return If(CachedStrings(3016), DecodeString(3016, 300512, 32))
    End Function

    Public Shared Function Text3017() As String
        Return If(CachedStrings(3017), DecodeString(3017, 300544, 32))
    End Function

    ''' <summary>
    ''' For index 3018, 18 × 32 = 576, giving 300576; each accessor adds exactly 32 to the one above
    ''' it.
    ''' </summary>
    Public Shared Function Text3018() As String
        Return If(CachedStrings(3018), DecodeString(3018, 300576, 32))
    End Function

    Public Shared Function Text3019() As String
        Return If(CachedStrings(3019), DecodeString(3019, 300608, 32))
    End Function

    Public Shared Function Text3020() As String
        Return If(CachedStrings(3020), DecodeString(3020, 300640, 32))
    End Function

    ''' <summary>
    ''' For index 3021, 21 × 32 = 672, giving 300672.
    ''' </summary>
    Public Shared Function Text3021() As String
        Return If(CachedStrings(3021), DecodeString(3021, 300672, 32))
    End Function

    Public Shared Function Text3022() As String
        Return If(CachedStrings(3022), DecodeString(3022, 300704, 32))
    End Function

    Public Shared Function Text3023() As String
        Return If(CachedStrings(3023), DecodeString(3023, 300736, 32))
    End Function

    ''' <summary>
    ''' For index 3024, 24 × 32 = 768, giving 300768, and Text3025 follows at 300800.
    ''' </summary>
    Public Shared Function Text3024() As String
        Return If(CachedStrings(3024), DecodeString(3024, 300768, 32))
    End Function

    Public Shared Function Text3025() As String
        Return If(CachedStrings(3025), DecodeString(3025, 300800, 32))
    End Function

    Public Shared Function Text3026() As String
        Return If(CachedStrings(3026), DecodeString(3026, 300832, 32))
    End Function

    ''' <summary>
    ''' For index 3027, 27 × 32 = 864, giving 300864.
    ''' </summary>
    Public Shared Function Text3027() As String
        Return If(CachedStrings(3027), DecodeString(3027, 300864, 32))
    End Function

    Public Shared Function Text3028() As String
        Return If(CachedStrings(3028), DecodeString(3028, 300896, 32))
    End Function

    Public Shared Function Text3029() As String
        Return If(CachedStrings(3029), DecodeString(3029, 300928, 32))
    End Function

    ''' <summary>
    ''' For index 3030, 30 × 32 = 960, giving 300960; thirty entries of 32 lie between Text3000 and
    ''' here.
    ''' </summary>
    Public Shared Function Text3030() As String
        Return If(CachedStrings(3030), DecodeString(3030, 300960, 32))
    End Function

    Public Shared Function Text3031() As String
        Return If(CachedStrings(3031), DecodeString(3031, 300992, 32))
    End Function

    ''' <summary>
    ''' For index 3032, 32 × 32 = 1024, giving 301024, the first second argument in this part above
    ''' 301000.
    ''' </summary>
    Public Shared Function Text3032() As String
        Return If(CachedStrings(3032), DecodeString(3032, 301024, 32))
    End Function

    Public Shared Function Text3033() As String
        Return If(CachedStrings(3033), DecodeString(3033, 301056, 32))
    End Function

    Public Shared Function Text3034() As String
        Return If(CachedStrings(3034), DecodeString(3034, 301088, 32))
    End Function

    ''' <summary>
    ''' For index 3035, 35 × 32 = 1120, giving 301120.
    ''' </summary>
    Public Shared Function Text3035() As String
        Return If(CachedStrings(3035), DecodeString(3035, 301120, 32))
    End Function

    Public Shared Function Text3036() As String
        Return If(CachedStrings(3036), DecodeString(3036, 301152, 32))
    End Function

    Public Shared Function Text3037() As String
        Return If(CachedStrings(3037), DecodeString(3037, 301184, 32))
    End Function

    ''' <summary>
    ''' For index 3038, 38 × 32 = 1216, giving 301216.
    ''' </summary>
    Public Shared Function Text3038() As String
        Return If(CachedStrings(3038), DecodeString(3038, 301216, 32))
    End Function

    Public Shared Function Text3039() As String
        Return If(CachedStrings(3039), DecodeString(3039, 301248, 32))
    End Function

    ''' <summary>
    ''' For index 3040, 40 × 32 = 1280, giving 301280, and Text3041 follows at 301312.
    ''' </summary>
    Public Shared Function Text3040() As String
        Return If(CachedStrings(3040), DecodeString(3040, 301280, 32))
    End Function

    Public Shared Function Text3041() As String
        Return If(CachedStrings(3041), DecodeString(3041, 301312, 32))
    End Function

    Public Shared Function Text3042() As String
        Return If(CachedStrings(3042), DecodeString(3042, 301344, 32))
    End Function

    ''' <summary>
    ''' For index 3043, 43 × 32 = 1376, giving 301376.
    ''' </summary>
    Public Shared Function Text3043() As String
        Return If(CachedStrings(3043), DecodeString(3043, 301376, 32))
    End Function

    Public Shared Function Text3044() As String
        Return If(CachedStrings(3044), DecodeString(3044, 301408, 32))
    End Function

    Public Shared Function Text3045() As String
        Return If(CachedStrings(3045), DecodeString(3045, 301440, 32))
    End Function

    ''' <summary>
    ''' For index 3046, 46 × 32 = 1472, giving 301472.
    ''' </summary>
    Public Shared Function Text3046() As String
        Return If(CachedStrings(3046), DecodeString(3046, 301472, 32))
    End Function

    Public Shared Function Text3047() As String
        Return If(CachedStrings(3047), DecodeString(3047, 301504, 32))
    End Function

    Public Shared Function Text3048() As String
        Return If(CachedStrings(3048), DecodeString(3048, 301536, 32))
    End Function

    Public Shared Function Text3049() As String
        Return If(CachedStrings(3049), DecodeString(3049, 301568, 32))
    End Function

    ''' <summary>
    ''' For index 3050, 50 × 32 = 1600, giving 301600; the first fifty entries together span 1600.
    ''' </summary>
    Public Shared Function Text3050() As String
        Return If(CachedStrings(3050), DecodeString(3050, 301600, 32))
    End Function

    Public Shared Function Text3051() As String
        Return If(CachedStrings(3051), DecodeString(3051, 301632, 32))
    End Function

    Public Shared Function Text3052() As String
        Return If(CachedStrings(3052), DecodeString(3052, 301664, 32))
    End Function

    ''' <summary>
    ''' For index 3053, 53 × 32 = 1696, giving 301696.
    ''' </summary>
    Public Shared Function Text3053() As String
        Return If(CachedStrings(3053), DecodeString(3053, 301696, 32))
    End Function

    Public Shared Function Text3054() As String
        Return If(CachedStrings(3054), DecodeString(3054, 301728, 32))
    End Function

    Public Shared Function Text3055() As String
        Return If(CachedStrings(3055), DecodeString(3055, 301760, 32))
    End Function

    ''' <summary>
    ''' For index 3056, 56 × 32 = 1792, giving 301792.
    ''' </summary>
    Public Shared Function Text3056() As String
        Return If(CachedStrings(3056), DecodeString(3056, 301792, 32))
    End Function

    Public Shared Function Text3057() As String
        Return If(CachedStrings(3057), DecodeString(3057, 301824, 32))
    End Function

    Public Shared Function Text3058() As String
        Return If(CachedStrings(3058), DecodeString(3058, 301856, 32))
    End Function

    Public Shared Function Text3059() As String
        Return If(CachedStrings(3059), DecodeString(3059, 301888, 32))
    End Function

    ''' <summary>
    ''' For index 3060, 60 × 32 = 1920, giving 301920, and Text3061 follows at 301952.
    ''' </summary>
    Public Shared Function Text3060() As String
        Return If(CachedStrings(3060), DecodeString(3060, 301920, 32))
    End Function

    Public Shared Function Text3061() As String
        Return If(CachedStrings(3061), DecodeString(3061, 301952, 32))
    End Function

    Public Shared Function Text3062() As String
        Return If(CachedStrings(3062), DecodeString(3062, 301984, 32))
    End Function

    ''' <summary>
    ''' For index 3063, 63 × 32 = 2016, giving 302016.
    ''' </summary>
    Public Shared Function Text3063() As String
        Return If(CachedStrings(3063), DecodeString(3063, 302016, 32))
    End Function

    Public Shared Function Text3064() As String
        Return If(CachedStrings(3064), DecodeString(3064, 302048, 32))
    End Function

    Public Shared Function Text3065() As String
        Return If(CachedStrings(3065), DecodeString(3065, 302080, 32))
    End Function

    Public Shared Function Text3066() As String
        Return If(CachedStrings(3066), DecodeString(3066, 302112, 32))
    End Function

    ''' <summary>
    ''' For index 3067, 67 × 32 = 2144, giving 302144.
    ''' </summary>
    Public Shared Function Text3067() As String
        Return If(CachedStrings(3067), DecodeString(3067, 302144, 32))
    End Function

    Public Shared Function Text3068() As String
        Return If(CachedStrings(3068), DecodeString(3068, 302176, 32))
    End Function

    Public Shared Function Text3069() As String
        Return If(CachedStrings(3069), DecodeString(3069, 302208, 32))
    End Function

    ''' <summary>
    ''' For index 3070, 70 × 32 = 2240, giving 302240.
    ''' </summary>
    Public Shared Function Text3070() As String
        Return If(CachedStrings(3070), DecodeString(3070, 302240, 32))
    End Function

    Public Shared Function Text3071() As String
        Return If(CachedStrings(3071), DecodeString(3071, 302272, 32))
    End Function

    Public Shared Function Text3072() As String
        Return If(CachedStrings(3072), DecodeString(3072, 302304, 32))
    End Function

    Public Shared Function Text3073() As String
        Return If(CachedStrings(3073), DecodeString(3073, 302336, 32))
    End Function

    ''' <summary>
    ''' For index 3074, 74 × 32 = 2368, giving 302368.
    ''' </summary>
    Public Shared Function Text3074() As String
        Return If(CachedStrings(3074), DecodeString(3074, 302368, 32))
    End Function

    Public Shared Function Text3075() As String
        Return If(CachedStrings(3075), DecodeString(3075, 302400, 32))
    End Function

    Public Shared Function Text3076() As String
        Return If(CachedStrings(3076), DecodeString(3076, 302432, 32))
    End Function

    Public Shared Function Text3077() As String
        Return If(CachedStrings(3077), DecodeString(3077, 302464, 32))
    End Function

    Public Shared Function Text3078() As String
        Return If(CachedStrings(3078), DecodeString(3078, 302496, 32))
    End Function

    Public Shared Function Text3079() As String
        Return If(CachedStrings(3079), DecodeString(3079, 302528, 32))
    End Function

    ''' <summary>
    ''' For index 3080, 80 × 32 = 2560, giving 302560, and Text3081 follows at 302592.
    ''' </summary>
    Public Shared Function Text3080() As String
        Return If(CachedStrings(3080), DecodeString(3080, 302560, 32))
    End Function

    Public Shared Function Text3081() As String
        Return If(CachedStrings(3081), DecodeString(3081, 302592, 32))
    End Function

    Public Shared Function Text3082() As String
        Return If(CachedStrings(3082), DecodeString(3082, 302624, 32))
    End Function

    Public Shared Function Text3083() As String
        Return If(CachedStrings(3083), DecodeString(3083, 302656, 32))
    End Function

    ''' <summary>
    ''' For index 3084, 84 × 32 = 2688, giving 302688.
    ''' </summary>
    Public Shared Function Text3084() As String
        Return If(CachedStrings(3084), DecodeString(3084, 302688, 32))
    End Function

    Public Shared Function Text3085() As String
        Return If(CachedStrings(3085), DecodeString(3085, 302720, 32))
    End Function

    Public Shared Function Text3086() As String
        Return If(CachedStrings(3086), DecodeString(3086, 302752, 32))
    End Function

    Public Shared Function Text3087() As String
        Return If(CachedStrings(3087), DecodeString(3087, 302784, 32))
    End Function

    Public Shared Function Text3088() As String
        Return If(CachedStrings(3088), DecodeString(3088, 302816, 32))
    End Function

    Public Shared Function Text3089() As String
        Return If(CachedStrings(3089), DecodeString(3089, 302848, 32))
    End Function

    ''' <summary>
    ''' For index 3090, 90 × 32 = 2880, giving 302880.
    ''' </summary>
    Public Shared Function Text3090() As String
        Return If(CachedStrings(3090), DecodeString(3090, 302880, 32))
    End Function

    Public Shared Function Text3091() As String
        Return If(CachedStrings(3091), DecodeString(3091, 302912, 32))
    End Function

    Public Shared Function Text3092() As String
        Return If(CachedStrings(3092), DecodeString(3092, 302944, 32))
    End Function

    Public Shared Function Text3093() As String
        Return If(CachedStrings(3093), DecodeString(3093, 302976, 32))
    End Function

    ''' <summary>
    ''' For index 3094, 94 × 32 = 3008, giving 303008, the first second argument in this part above
    ''' 303000.
    ''' </summary>
    Public Shared Function Text3094() As String
        Return If(CachedStrings(3094), DecodeString(3094, 303008, 32))
    End Function

    Public Shared Function Text3095() As String
        Return If(CachedStrings(3095), DecodeString(3095, 303040, 32))
    End Function

    Public Shared Function Text3096() As String
        Return If(CachedStrings(3096), DecodeString(3096, 303072, 32))
    End Function

    Public Shared Function Text3097() As String
        Return If(CachedStrings(3097), DecodeString(3097, 303104, 32))
    End Function

    Public Shared Function Text3098() As String
        Return If(CachedStrings(3098), DecodeString(3098, 303136, 32))
    End Function

    Public Shared Function Text3099() As String
        Return If(CachedStrings(3099), DecodeString(3099, 303168, 32))
    End Function

    ''' <summary>
    ''' For index 3100, 100 × 32 = 3200, giving 303200; the hundred entries before it span 3200.
    ''' </summary>
    Public Shared Function Text3100() As String
        Return If(CachedStrings(3100), DecodeString(3100, 303200, 32))
    End Function

    Public Shared Function Text3101() As String
        Return If(CachedStrings(3101), DecodeString(3101, 303232, 32))
    End Function

    Public Shared Function Text3102() As String
        Return If(CachedStrings(3102), DecodeString(3102, 303264, 32))
    End Function

    Public Shared Function Text3103() As String
        Return If(CachedStrings(3103), DecodeString(3103, 303296, 32))
    End Function

    ''' <summary>
    ''' For index 3104, 104 × 32 = 3328, giving 303328.
    ''' </summary>
    Public Shared Function Text3104() As String
        Return If(CachedStrings(3104), DecodeString(3104, 303328, 32))
    End Function

    Public Shared Function Text3105() As String
        Return If(CachedStrings(3105), DecodeString(3105, 303360, 32))
    End Function

    Public Shared Function Text3106() As String
        Return If(CachedStrings(3106), DecodeString(3106, 303392, 32))
    End Function

    Public Shared Function Text3107() As String
        Return If(CachedStrings(3107), DecodeString(3107, 303424, 32))
    End Function

    Public Shared Function Text3108() As String
        Return If(CachedStrings(3108), DecodeString(3108, 303456, 32))
    End Function

    Public Shared Function Text3109() As String
        Return If(CachedStrings(3109), DecodeString(3109, 303488, 32))
    End Function

    ''' <summary>
    ''' For index 3110, 110 × 32 = 3520, giving 303520, and Text3111 follows at 303552.
    ''' </summary>
    Public Shared Function Text3110() As String
        Return If(CachedStrings(3110), DecodeString(3110, 303520, 32))
    End Function

    Public Shared Function Text3111() As String
        Return If(CachedStrings(3111), DecodeString(3111, 303552, 32))
    End Function

    Public Shared Function Text3112() As String
        Return If(CachedStrings(3112), DecodeString(3112, 303584, 32))
    End Function

    Public Shared Function Text3113() As String
        Return If(CachedStrings(3113), DecodeString(3113, 303616, 32))
    End Function

    Public Shared Function Text3114() As String
        Return If(CachedStrings(3114), DecodeString(3114, 303648, 32))
    End Function

    ''' <summary>
    ''' For index 3115, 115 × 32 = 3680, giving 303680.
    ''' </summary>
    Public Shared Function Text3115() As String
        Return If(CachedStrings(3115), DecodeString(3115, 303680, 32))
    End Function

    Public Shared Function Text3116() As String
        Return If(CachedStrings(3116), DecodeString(3116, 303712, 32))
    End Function

    Public Shared Function Text3117() As String
        Return If(CachedStrings(3117), DecodeString(3117, 303744, 32))
    End Function

    Public Shared Function Text3118() As String
        Return If(CachedStrings(3118), DecodeString(3118, 303776, 32))
    End Function

    Public Shared Function Text3119() As String
        Return If(CachedStrings(3119), DecodeString(3119, 303808, 32))
    End Function

    ''' <summary>
    ''' For index 3120, 120 × 32 = 3840, giving 303840.
    ''' </summary>
    Public Shared Function Text3120() As String
        Return If(CachedStrings(3120), DecodeString(3120, 303840, 32))
    End Function

    Public Shared Function Text3121() As String
        Return If(CachedStrings(3121), DecodeString(3121, 303872, 32))
    End Function

    Public Shared Function Text3122() As String
        Return If(CachedStrings(3122), DecodeString(3122, 303904, 32))
    End Function

    Public Shared Function Text3123() As String
        Return If(CachedStrings(3123), DecodeString(3123, 303936, 32))
    End Function

    Public Shared Function Text3124() As String
        Return If(CachedStrings(3124), DecodeString(3124, 303968, 32))
    End Function

    ''' <summary>
    ''' For index 3125, 125 × 32 = 4000, giving 304000.
    ''' </summary>
    Public Shared Function Text3125() As String
        Return If(CachedStrings(3125), DecodeString(3125, 304000, 32))
    End Function

    Public Shared Function Text3126() As String
        Return If(CachedStrings(3126), DecodeString(3126, 304032, 32))
    End Function

    Public Shared Function Text3127() As String
        Return If(CachedStrings(3127), DecodeString(3127, 304064, 32))
    End Function

    Public Shared Function Text3128() As String
        Return If(CachedStrings(3128), DecodeString(3128, 304096, 32))
    End Function

    Public Shared Function Text3129() As String
        Return If(CachedStrings(3129), DecodeString(3129, 304128, 32))
    End Function

    ''' <summary>
    ''' For index 3130, 130 × 32 = 4160, giving 304160.
    ''' </summary>
    Public Shared Function Text3130() As String
        Return If(CachedStrings(3130), DecodeString(3130, 304160, 32))
    End Function

    Public Shared Function Text3131() As String
        Return If(CachedStrings(3131), DecodeString(3131, 304192, 32))
    End Function

    Public Shared Function Text3132() As String
        Return If(CachedStrings(3132), DecodeString(3132, 304224, 32))
    End Function

    Public Shared Function Text3133() As String
        Return If(CachedStrings(3133), DecodeString(3133, 304256, 32))
    End Function

    Public Shared Function Text3134() As String
        Return If(CachedStrings(3134), DecodeString(3134, 304288, 32))
    End Function

    ''' <summary>
    ''' For index 3135, 135 × 32 = 4320, giving 304320.
    ''' </summary>
    Public Shared Function Text3135() As String
        Return If(CachedStrings(3135), DecodeString(3135, 304320, 32))
    End Function

    Public Shared Function Text3136() As String
        Return If(CachedStrings(3136), DecodeString(3136, 304352, 32))
    End Function

    Public Shared Function Text3137() As String
        Return If(CachedStrings(3137), DecodeString(3137, 304384, 32))
    End Function

    Public Shared Function Text3138() As String
        Return If(CachedStrings(3138), DecodeString(3138, 304416, 32))
    End Function

    Public Shared Function Text3139() As String
        Return If(CachedStrings(3139), DecodeString(3139, 304448, 32))
    End Function

    ''' <summary>
    ''' Text3140 closes this part: 140 × 32 = 4480 gives 304480, and adding its 32 ends the run at
    ''' 304512. That is a span of 4512 = 141 × 32 over the 141 accessors from 3000 to 3140.
    ''' </summary>
    Public Shared Function Text3140() As String
        Return If(CachedStrings(3140), DecodeString(3140, 304480, 32))
    End Function
End Class
End Namespace
