''' <summary>
''' Texts of the dive log (captions, separators, formats), kept in the hidden table (aaa.ado).
''' </summary>
Friend NotInheritable Class Template_Str
    ''' <summary>
    ''' Every accessor here calls aaa.ado again and keeps nothing, so a text changed at the source
    ''' shows on the next call. Indexes run from 3000 to 3108, one per member in declaration order.
    ''' That order is ordinal by name: capitals come before lower case, and an underscore comes
    ''' after capitals but before lower case. This is why Dive_Profile_Air (3079) follows every
    ''' DiveLog_ member. TS continues at 3109 in the same ordinal order.
    ''' </summary>
    Friend Shared Function AgeOver50() As String
        Return aaa.ado.Text3000()
    End Function
    ''' <summary>
    ''' Antislash and the DiveLog_Template2_ separators (ColonSpace 3022, Comma 3023, CommaSpace
    ''' 3024, NewLine 3050, Space 3066) are ordinary table entries. Nothing here checks their length
    ''' or content.
    ''' </summary>
    Friend Shared Function Antislash() As String
        Return aaa.ado.Text3001()
    End Function
    Friend Shared Function BMIOver30() As String
        Return aaa.ado.Text3002()
    End Function
    ''' <summary>
    ''' The six Company_ accessors and the two Contact_ accessors each read their own index, 3003 to
    ''' 3010. None is built from another here.
    ''' </summary>
    Friend Shared Function Company_Address() As String
        Return aaa.ado.Text3003()
    End Function
    Friend Shared Function Company_City() As String
        Return aaa.ado.Text3004()
    End Function
    Friend Shared Function Company_Country() As String
        Return aaa.ado.Text3005()
    End Function
    Friend Shared Function Company_Name() As String
        Return aaa.ado.Text3006()
    End Function
    Friend Shared Function Company_State() As String
        Return aaa.ado.Text3007()
    End Function
    Friend Shared Function Company_ZipCode() As String
        Return aaa.ado.Text3008()
    End Function
    Friend Shared Function Contact_EMail() As String
        Return aaa.ado.Text3009()
    End Function
    Friend Shared Function Contact_LastName() As String
        Return aaa.ado.Text3010()
    End Function
    ''' <summary>
    ''' The three DecoSummary_ values take 3011 to 3013 and are read one by one, with nothing
    ''' joining them.
    ''' </summary>
    Friend Shared Function DecoSummary_Value1() As String
        Return aaa.ado.Text3011()
    End Function
    Friend Shared Function DecoSummary_Value2() As String
        Return aaa.ado.Text3012()
    End Function
    Friend Shared Function DecoSummary_Value3() As String
        Return aaa.ado.Text3013()
    End Function
    ''' <summary>
    ''' This is the only DiveLog_Fields_ member. It sorts before every DiveLog_Template2_ member
    ''' because F precedes T.
    ''' </summary>
    Friend Shared Function DiveLog_Fields_DIVE_PROJECTS_TITLEDIVINGTYPE_Value1() As String
        Return aaa.ado.Text3014()
    End Function
    Friend Shared Function DiveLog_Template2_Activity_Types() As String
        Return aaa.ado.Text3015()
    End Function
    Friend Shared Function DiveLog_Template2_Bailout_Values() As String
        Return aaa.ado.Text3016()
    End Function
    Friend Shared Function DiveLog_Template2_Bottom_Reached() As String
        Return aaa.ado.Text3017()
    End Function
    Friend Shared Function DiveLog_Template2_Carousel() As String
        Return aaa.ado.Text3018()
    End Function
    Friend Shared Function DiveLog_Template2_CheckedBy() As String
        Return aaa.ado.Text3019()
    End Function
    Friend Shared Function DiveLog_Template2_Checklists() As String
        Return aaa.ado.Text3020()
    End Function
    Friend Shared Function DiveLog_Template2_Client() As String
        Return aaa.ado.Text3021()
    End Function
    Friend Shared Function DiveLog_Template2_ColonSpace() As String
        Return aaa.ado.Text3022()
    End Function
    Friend Shared Function DiveLog_Template2_Comma() As String
        Return aaa.ado.Text3023()
    End Function
    ''' <summary>
    ''' CommaSpace (3024) does not reuse Comma (3023); each is its own entry, so editing one leaves
    ''' the other unchanged.
    ''' </summary>
    Friend Shared Function DiveLog_Template2_CommaSpace() As String
        Return aaa.ado.Text3024()
    End Function
    Friend Shared Function DiveLog_Template2_Comments() As String
        Return aaa.ado.Text3025()
    End Function
    Friend Shared Function DiveLog_Template2_Company() As String
        Return aaa.ado.Text3026()
    End Function
    Friend Shared Function DiveLog_Template2_Date() As String
        Return aaa.ado.Text3027()
    End Function
    Friend Shared Function DiveLog_Template2_Decompression_Types() As String
        Return aaa.ado.Text3028()
    End Function
    Friend Shared Function DiveLog_Template2_DiveLog() As String
        Return aaa.ado.Text3029()
    End Function
    Friend Shared Function DiveLog_Template2_DiveProfile() As String
        Return aaa.ado.Text3030()
    End Function
    Friend Shared Function DiveLog_Template2_DiveSection() As String
        Return aaa.ado.Text3031()
    End Function
    Friend Shared Function DiveLog_Template2_Dive_Comments() As String
        Return aaa.ado.Text3032()
    End Function
    Friend Shared Function DiveLog_Template2_Dive_LevelRG() As String
        Return aaa.ado.Text3033()
    End Function
    Friend Shared Function DiveLog_Template2_Dive_Profile() As String
        Return aaa.ado.Text3034()
    End Function
    Friend Shared Function DiveLog_Template2_Dive_Start() As String
        Return aaa.ado.Text3035()
    End Function
    Friend Shared Function DiveLog_Template2_Dive_Started() As String
        Return aaa.ado.Text3036()
    End Function
    Friend Shared Function DiveLog_Template2_Dive_Time() As String
        Return aaa.ado.Text3037()
    End Function
    Friend Shared Function DiveLog_Template2_Diving_Environment_Types() As String
        Return aaa.ado.Text3038()
    End Function
    Friend Shared Function DiveLog_Template2_Diving_Surface() As String
        Return aaa.ado.Text3039()
    End Function
    Friend Shared Function DiveLog_Template2_EBT() As String
        Return aaa.ado.Text3040()
    End Function
    Friend Shared Function DiveLog_Template2_Elapsed() As String
        Return aaa.ado.Text3041()
    End Function
    Friend Shared Function DiveLog_Template2_Emergency_Response_Exercices() As String
        Return aaa.ado.Text3042()
    End Function
    Friend Shared Function DiveLog_Template2_Experience_Type() As String
        Return aaa.ado.Text3043()
    End Function
    Friend Shared Function DiveLog_Template2_First_Level() As String
        Return aaa.ado.Text3044()
    End Function
    Friend Shared Function DiveLog_Template2_First_name() As String
        Return aaa.ado.Text3045()
    End Function
    ''' <summary>
    ''' DiveLog_Template2_Gas reads 3046, while the column 12 header in the statistics export comes
    ''' from TS.Gas at 3120, so the two can differ.
    ''' </summary>
    Friend Shared Function DiveLog_Template2_Gas() As String
        Return aaa.ado.Text3046()
    End Function
    Friend Shared Function DiveLog_Template2_GraphData() As String
        Return aaa.ado.Text3047()
    End Function
    Friend Shared Function DiveLog_Template2_GraphPoints() As String
        Return aaa.ado.Text3048()
    End Function
    Friend Shared Function DiveLog_Template2_IOFile() As String
        Return aaa.ado.Text3049()
    End Function
    Friend Shared Function DiveLog_Template2_NewLine() As String
        Return aaa.ado.Text3050()
    End Function
    Friend Shared Function DiveLog_Template2_Nitrox() As String
        Return aaa.ado.Text3051()
    End Function
    Friend Shared Function DiveLog_Template2_No_Decompression_Schedule_Limit() As String
        Return aaa.ado.Text3052()
    End Function
    Friend Shared Function DiveLog_Template2_Non_Conformities() As String
        Return aaa.ado.Text3053()
    End Function
    ''' <summary>
    ''' DiveLog_Template2_Of (3054) and the bare [Of] (3090) read different entries.
    ''' </summary>
    Friend Shared Function DiveLog_Template2_Of() As String
        Return aaa.ado.Text3054()
    End Function
    Friend Shared Function DiveLog_Template2_Others_Risk_Factors() As String
        Return aaa.ado.Text3055()
    End Function
    Friend Shared Function DiveLog_Template2_Phone() As String
        Return aaa.ado.Text3056()
    End Function
    Friend Shared Function DiveLog_Template2_Planned() As String
        Return aaa.ado.Text3057()
    End Function
    Friend Shared Function DiveLog_Template2_ProjectSection() As String
        Return aaa.ado.Text3058()
    End Function
    Friend Shared Function DiveLog_Template2_Project_Description() As String
        Return aaa.ado.Text3059()
    End Function
    Friend Shared Function DiveLog_Template2_Revision() As String
        Return aaa.ado.Text3060()
    End Function
    Friend Shared Function DiveLog_Template2_RevisionDate() As String
        Return aaa.ado.Text3061()
    End Function
    Friend Shared Function DiveLog_Template2_Run() As String
        Return aaa.ado.Text3062()
    End Function
    Friend Shared Function DiveLog_Template2_Saturation_Decompression() As String
        Return aaa.ado.Text3063()
    End Function
    Friend Shared Function DiveLog_Template2_Schedule() As String
        Return aaa.ado.Text3064()
    End Function
    Friend Shared Function DiveLog_Template2_SeriePoints() As String
        Return aaa.ado.Text3065()
    End Function
    ''' <summary>
    ''' DiveLog_Template2_Space reads 3066, while StatsReport2 joins its cells with TS.Space at
    ''' 3135. Changing this entry does not affect the spreadsheet.
    ''' </summary>
    Friend Shared Function DiveLog_Template2_Space() As String
        Return aaa.ado.Text3066()
    End Function
    Friend Shared Function DiveLog_Template2_Stages() As String
        Return aaa.ado.Text3067()
    End Function
    Friend Shared Function DiveLog_Template2_Start_Decompression() As String
        Return aaa.ado.Text3068()
    End Function
    Friend Shared Function DiveLog_Template2_Surface_Reached() As String
        Return aaa.ado.Text3069()
    End Function
    Friend Shared Function DiveLog_Template2_SystemID() As String
        Return aaa.ado.Text3070()
    End Function
    Friend Shared Function DiveLog_Template2_Tables() As String
        Return aaa.ado.Text3071()
    End Function
    Friend Shared Function DiveLog_Template2_Tasks_Description() As String
        Return aaa.ado.Text3072()
    End Function
    Friend Shared Function DiveLog_Template2_TeamSection() As String
        Return aaa.ado.Text3073()
    End Function
    Friend Shared Function DiveLog_Template2_Title() As String
        Return aaa.ado.Text3074()
    End Function
    Friend Shared Function DiveLog_Template2_Title_Depth() As String
        Return aaa.ado.Text3075()
    End Function
    Friend Shared Function DiveLog_Template2_ToolName() As String
        Return aaa.ado.Text3076()
    End Function
    Friend Shared Function DiveLog_Template2_Total_Bottom_Time() As String
        Return aaa.ado.Text3077()
    End Function
    ''' <summary>
    ''' DiveLog_Template2_Workload (3078), Workload (3108) and TS.WorkLoad (3138) are three separate
    ''' entries. Only TS.WorkLoad heads column 15 of the statistics export.
    ''' </summary>
    Friend Shared Function DiveLog_Template2_Workload() As String
        Return aaa.ado.Text3078()
    End Function
    ''' <summary>
    ''' Dive_Profile_Air is separate from TS.Air, and only TS.Air takes part in the lower-case gas
    ''' comparison in StatsReport2.
    ''' </summary>
    Friend Shared Function Dive_Profile_Air() As String
        Return aaa.ado.Text3079()
    End Function
    Friend Shared Function Dive_Profile_PPO2() As String
        Return aaa.ado.Text3080()
    End Function
    Friend Shared Function DocumentationGraphicError_DateFormat() As String
        Return aaa.ado.Text3081()
    End Function
    Friend Shared Function DocumentationGraphicError_DorvitorDatasDebug() As String
        Return aaa.ado.Text3082()
    End Function
    Friend Shared Function DocumentationGraphicError_GraphicError() As String
        Return aaa.ado.Text3083()
    End Function
    Friend Shared Function DocumentationGraphicError_GraphicErrorStoryFile() As String
        Return aaa.ado.Text3084()
    End Function
    Friend Shared Function EquivAirDepth() As String
        Return aaa.ado.Text3085()
    End Function
    ''' <summary>
    ''' Location reads 3086, while the column 5 header in the statistics export comes from
    ''' TS.Location at 3124.
    ''' </summary>
    Friend Shared Function Location() As String
        Return aaa.ado.Text3086()
    End Function
    Friend Shared Function Location_Latitude() As String
        Return aaa.ado.Text3087()
    End Function
    Friend Shared Function Location_Longitude() As String
        Return aaa.ado.Text3088()
    End Function
    ''' <summary>
    ''' None (3089) and TemplateStrNone (3104) are separate entries, so they can return different
    ''' texts.
    ''' </summary>
    Friend Shared Function None() As String
        Return aaa.ado.Text3089()
    End Function
    ''' <summary>
    ''' The brackets let the keyword Of serve as this member's name; by ordinal name order it sits
    ''' between None and OutOfWater_CheckListText.
    ''' </summary>
    Friend Shared Function [Of]() As String
        Return aaa.ado.Text3090()
    End Function
    Friend Shared Function OutOfWater_CheckListText() As String
        Return aaa.ado.Text3091()
    End Function
    Friend Shared Function OxygenLevel() As String
        Return aaa.ado.Text3092()
    End Function
    Friend Shared Function Page() As String
        Return aaa.ado.Text3093()
    End Function
    Friend Shared Function Pressure_Unit() As String
        Return aaa.ado.Text3094()
    End Function
    Friend Shared Function Reached() As String
        Return aaa.ado.Text3095()
    End Function
    Friend Shared Function RepetitiveGroup_RowHeader() As String
        Return aaa.ado.Text3096()
    End Function
    Friend Shared Function SansSerifFontName() As String
        Return aaa.ado.Text3097()
    End Function
    Friend Shared Function Sedentary() As String
        Return aaa.ado.Text3098()
    End Function
    Friend Shared Function Team_Divers() As String
        Return aaa.ado.Text3099()
    End Function
    Friend Shared Function Team_OtherRole() As String
        Return aaa.ado.Text3100()
    End Function
    Friend Shared Function Team_Standby() As String
        Return aaa.ado.Text3101()
    End Function
    ''' <summary>
    ''' Team_Supervisor (3102) is separate from TS.Supervisor (3136), which heads column 9 of the
    ''' statistics export.
    ''' </summary>
    Friend Shared Function Team_Supervisor() As String
        Return aaa.ado.Text3102()
    End Function
    Friend Shared Function Team_Tender() As String
        Return aaa.ado.Text3103()
    End Function
    Friend Shared Function TemplateStrNone() As String
        Return aaa.ado.Text3104()
    End Function
    Friend Shared Function ThermalComfort() As String
        Return aaa.ado.Text3105()
    End Function
    ''' <summary>
    ''' Time (3106), TimeUnit (3107) and DiveLog_Template2_Dive_Time (3037) each read their own
    ''' entry.
    ''' </summary>
    Friend Shared Function Time() As String
        Return aaa.ado.Text3106()
    End Function
    Friend Shared Function TimeUnit() As String
        Return aaa.ado.Text3107()
    End Function
    ''' <summary>
    ''' Workload is the last member and takes 3108, the highest index here; TS.Air follows at 3109.
    ''' </summary>
    Friend Shared Function Workload() As String
        Return aaa.ado.Text3108()
    End Function
End Class
