'------------------------------------------------------------------------------
' Strongly typed access to My Project/Resources.resx (written by hand in the form the designer uses).
'------------------------------------------------------------------------------

Namespace My.Resources

    <Global.Microsoft.VisualBasic.HideModuleName()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("DrabeTo.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property

        Friend ReadOnly Property ArchivedDives_Menu_Title() As String
            Get
                Return ResourceManager.GetString("ArchivedDives_Menu_Title", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property AuDepth() As String
            Get
                Return ResourceManager.GetString("AuDepth", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property AuDepth2() As String
            Get
                Return ResourceManager.GetString("AuDepth2", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property AupH2_pp4() As String
            Get
                Return ResourceManager.GetString("AupH2_pp4", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property AupO2_pp12() As String
            Get
                Return ResourceManager.GetString("AupO2_pp12", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property AupO2_pp13() As String
            Get
                Return ResourceManager.GetString("AupO2_pp13", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property AupO2_pp7() As String
            Get
                Return ResourceManager.GetString("AupO2_pp7", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property AuTIDV_pp14() As String
            Get
                Return ResourceManager.GetString("AuTIDV_pp14", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property AuUnit12() As String
            Get
                Return ResourceManager.GetString("AuUnit12", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property AuUnit13() As String
            Get
                Return ResourceManager.GetString("AuUnit13", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property AuUnit14() As String
            Get
                Return ResourceManager.GetString("AuUnit14", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property AuUnit15() As String
            Get
                Return ResourceManager.GetString("AuUnit15", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property AuUnit8() As String
            Get
                Return ResourceManager.GetString("AuUnit8", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property AuUnit9() As String
            Get
                Return ResourceManager.GetString("AuUnit9", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Business_Company_Pagename() As String
            Get
                Return ResourceManager.GetString("Business_Company_Pagename", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Business_Contacts_Pagename() As String
            Get
                Return ResourceManager.GetString("Business_Contacts_Pagename", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Business_Employees_Pagename() As String
            Get
                Return ResourceManager.GetString("Business_Employees_Pagename", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Business_EmployeesSubmenu_Title() As String
            Get
                Return ResourceManager.GetString("Business_EmployeesSubmenu_Title", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Business_Locations_Pagename() As String
            Get
                Return ResourceManager.GetString("Business_Locations_Pagename", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Business_Menu_Title() As String
            Get
                Return ResourceManager.GetString("Business_Menu_Title", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Button_Delete() As String
            Get
                Return ResourceManager.GetString("Button_Delete", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Button_Keep() As String
            Get
                Return ResourceManager.GetString("Button_Keep", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CArgen() As String
            Get
                Return ResourceManager.GetString("CArgen", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Charts_Number() As String
            Get
                Return ResourceManager.GetString("Charts_Number", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property cmnDive() As String
            Get
                Return ResourceManager.GetString("cmnDive", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property cmnDiver() As String
            Get
                Return ResourceManager.GetString("cmnDiver", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property cmnInformationButtonContent() As String
            Get
                Return ResourceManager.GetString("cmnInformationButtonContent", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property cmnInformationButtonContentNext() As String
            Get
                Return ResourceManager.GetString("cmnInformationButtonContentNext", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property cmnLocked() As String
            Get
                Return ResourceManager.GetString("cmnLocked", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property cmnNewDiveCommand() As String
            Get
                Return ResourceManager.GetString("cmnNewDiveCommand", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property cmnText() As String
            Get
                Return ResourceManager.GetString("cmnText", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property cmnVideo() As String
            Get
                Return ResourceManager.GetString("cmnVideo", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CygdegC_1() As String
            Get
                Return ResourceManager.GetString("CygdegC_1", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CygSetPoint() As String
            Get
                Return ResourceManager.GetString("CygSetPoint", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CygStatusWord() As String
            Get
                Return ResourceManager.GetString("CygStatusWord", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DDM_Str_ChangeNamePlanning() As String
            Get
                Return ResourceManager.GetString("DDM_Str_ChangeNamePlanning", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DDM_Str_ChangeNameProject() As String
            Get
                Return ResourceManager.GetString("DDM_Str_ChangeNameProject", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DDM_Taltavio_String_Version() As String
            Get
                Return ResourceManager.GetString("DDM_Taltavio_String_Version", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dialog_AddCommentAllDivers() As String
            Get
                Return ResourceManager.GetString("Dialog_AddCommentAllDivers", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dialog_BusinessModule_CompanyNameEmpty() As String
            Get
                Return ResourceManager.GetString("Dialog_BusinessModule_CompanyNameEmpty", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dialog_BusinessModule_FirstLastNamesEmpty() As String
            Get
                Return ResourceManager.GetString("Dialog_BusinessModule_FirstLastNamesEmpty", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dialog_BusinessModule_Name() As String
            Get
                Return ResourceManager.GetString("Dialog_BusinessModule_Name", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dialog_BusinessModule_NameEmpty() As String
            Get
                Return ResourceManager.GetString("Dialog_BusinessModule_NameEmpty", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dialog_ChooseFolderForCopy() As String
            Get
                Return ResourceManager.GetString("Dialog_ChooseFolderForCopy", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dialog_CloseApplication() As String
            Get
                Return ResourceManager.GetString("Dialog_CloseApplication", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dialog_ContinueAnyway() As String
            Get
                Return ResourceManager.GetString("Dialog_ContinueAnyway", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dialog_DeleteFilesAlso() As String
            Get
                Return ResourceManager.GetString("Dialog_DeleteFilesAlso", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dialog_DeleteItem() As String
            Get
                Return ResourceManager.GetString("Dialog_DeleteItem", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dialog_DeleteItemPermanently() As String
            Get
                Return ResourceManager.GetString("Dialog_DeleteItemPermanently", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dialog_DirectoryNotFound() As String
            Get
                Return ResourceManager.GetString("Dialog_DirectoryNotFound", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dialog_ExplorerWarning() As String
            Get
                Return ResourceManager.GetString("Dialog_ExplorerWarning", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dialog_ExportItems() As String
            Get
                Return ResourceManager.GetString("Dialog_ExportItems", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dialog_FileAlreadyExists() As String
            Get
                Return ResourceManager.GetString("Dialog_FileAlreadyExists", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dialog_FileDeleteWarning() As String
            Get
                Return ResourceManager.GetString("Dialog_FileDeleteWarning", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dialog_FixedDriveAlert() As String
            Get
                Return ResourceManager.GetString("Dialog_FixedDriveAlert", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dialog_ImageChooseFiles_Desc() As String
            Get
                Return ResourceManager.GetString("Dialog_ImageChooseFiles_Desc", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dialog_KeepFiles() As String
            Get
                Return ResourceManager.GetString("Dialog_KeepFiles", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dialog_LicenseChooseFile_Desc() As String
            Get
                Return ResourceManager.GetString("Dialog_LicenseChooseFile_Desc", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dialog_LicenseChooseFile_Title() As String
            Get
                Return ResourceManager.GetString("Dialog_LicenseChooseFile_Title", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dialog_LicenseModule_AboutToExpire() As String
            Get
                Return ResourceManager.GetString("Dialog_LicenseModule_AboutToExpire", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dialog_LicenseModule_AddedManySuccessfully() As String
            Get
                Return ResourceManager.GetString("Dialog_LicenseModule_AddedManySuccessfully", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dialog_LicenseModule_AddedSuccessfully() As String
            Get
                Return ResourceManager.GetString("Dialog_LicenseModule_AddedSuccessfully", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dialog_LicenseModule_DemoMode() As String
            Get
                Return ResourceManager.GetString("Dialog_LicenseModule_DemoMode", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dialog_LicenseModule_Expired() As String
            Get
                Return ResourceManager.GetString("Dialog_LicenseModule_Expired", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dialog_LicenseModule_KeyExisting() As String
            Get
                Return ResourceManager.GetString("Dialog_LicenseModule_KeyExisting", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dialog_LicenseModule_KeyInvalid() As String
            Get
                Return ResourceManager.GetString("Dialog_LicenseModule_KeyInvalid", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dialog_LicenseModule_Name() As String
            Get
                Return ResourceManager.GetString("Dialog_LicenseModule_Name", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dialog_LicenseModule_NotCompatible() As String
            Get
                Return ResourceManager.GetString("Dialog_LicenseModule_NotCompatible", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dialog_LicenseModule_NotFound() As String
            Get
                Return ResourceManager.GetString("Dialog_LicenseModule_NotFound", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dialog_LicenseModule_Unlicensed() As String
            Get
                Return ResourceManager.GetString("Dialog_LicenseModule_Unlicensed", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dialog_LicenseModule_UpgradeRequired() As String
            Get
                Return ResourceManager.GetString("Dialog_LicenseModule_UpgradeRequired", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dialog_NoNameDefined() As String
            Get
                Return ResourceManager.GetString("Dialog_NoNameDefined", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dialog_RenameItem() As String
            Get
                Return ResourceManager.GetString("Dialog_RenameItem", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dialog_SensorProfileChooseFile_Desc() As String
            Get
                Return ResourceManager.GetString("Dialog_SensorProfileChooseFile_Desc", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dialog_SensorProfileChooseFile_Title() As String
            Get
                Return ResourceManager.GetString("Dialog_SensorProfileChooseFile_Title", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dialog_VideoModule_Name() As String
            Get
                Return ResourceManager.GetString("Dialog_VideoModule_Name", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dialog_WishToContinue() As String
            Get
                Return ResourceManager.GetString("Dialog_WishToContinue", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dialog_WishToContinueAnyway() As String
            Get
                Return ResourceManager.GetString("Dialog_WishToContinueAnyway", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dive_ActiveDive_Pagename() As String
            Get
                Return ResourceManager.GetString("Dive_ActiveDive_Pagename", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dive_ActiveDives_Pagename() As String
            Get
                Return ResourceManager.GetString("Dive_ActiveDives_Pagename", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dive_ArchivedDives_Pagename() As String
            Get
                Return ResourceManager.GetString("Dive_ArchivedDives_Pagename", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dive_Button_ConfigureDepthmeters() As String
            Get
                Return ResourceManager.GetString("Dive_Button_ConfigureDepthmeters", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dive_Button_FinishDive() As String
            Get
                Return ResourceManager.GetString("Dive_Button_FinishDive", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dive_Button_NextStep() As String
            Get
                Return ResourceManager.GetString("Dive_Button_NextStep", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dive_Button_StartDive() As String
            Get
                Return ResourceManager.GetString("Dive_Button_StartDive", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dive_Dashboard_Pagename() As String
            Get
                Return ResourceManager.GetString("Dive_Dashboard_Pagename", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dive_DiveStats_Pagename() As String
            Get
                Return ResourceManager.GetString("Dive_DiveStats_Pagename", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dive_EditionSubmenu_Title() As String
            Get
                Return ResourceManager.GetString("Dive_EditionSubmenu_Title", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dive_Menu_Title() As String
            Get
                Return ResourceManager.GetString("Dive_Menu_Title", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dive_Options_Pagename() As String
            Get
                Return ResourceManager.GetString("Dive_Options_Pagename", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dive_Project_Pagename() As String
            Get
                Return ResourceManager.GetString("Dive_Project_Pagename", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dive_StatisticalReports_Pagename() As String
            Get
                Return ResourceManager.GetString("Dive_StatisticalReports_Pagename", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dive_Step_Ascent() As String
            Get
                Return ResourceManager.GetString("Dive_Step_Ascent", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dive_Step_BellAscent() As String
            Get
                Return ResourceManager.GetString("Dive_Step_BellAscent", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dive_Step_BellDescent() As String
            Get
                Return ResourceManager.GetString("Dive_Step_BellDescent", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dive_Step_BottomWork() As String
            Get
                Return ResourceManager.GetString("Dive_Step_BottomWork", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dive_Step_Completed() As String
            Get
                Return ResourceManager.GetString("Dive_Step_Completed", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dive_Step_Depthmeters() As String
            Get
                Return ResourceManager.GetString("Dive_Step_Depthmeters", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dive_Step_Descent() As String
            Get
                Return ResourceManager.GetString("Dive_Step_Descent", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dive_Step_DiveSetup() As String
            Get
                Return ResourceManager.GetString("Dive_Step_DiveSetup", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dive_Step_Planning() As String
            Get
                Return ResourceManager.GetString("Dive_Step_Planning", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dive_Step_ReadyToDive() As String
            Get
                Return ResourceManager.GetString("Dive_Step_ReadyToDive", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dive_Step_SurfaceDecompression() As String
            Get
                Return ResourceManager.GetString("Dive_Step_SurfaceDecompression", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dive_Step_WaterDecompression() As String
            Get
                Return ResourceManager.GetString("Dive_Step_WaterDecompression", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dive_Team_Pagename() As String
            Get
                Return ResourceManager.GetString("Dive_Team_Pagename", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Folders_Menu_Title() As String
            Get
                Return ResourceManager.GetString("Folders_Menu_Title", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Folders_Selection_Pagename() As String
            Get
                Return ResourceManager.GetString("Folders_Selection_Pagename", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Info_Massage_Dialog_1() As String
            Get
                Return ResourceManager.GetString("Info_Massage_Dialog_1", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Info_Massage_Dialog_2() As String
            Get
                Return ResourceManager.GetString("Info_Massage_Dialog_2", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property KellerdegC() As String
            Get
                Return ResourceManager.GetString("KellerdegC", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property KellerPa() As String
            Get
                Return ResourceManager.GetString("KellerPa", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LL_2DFix() As String
            Get
                Return ResourceManager.GetString("LL_2DFix", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LL_3DFix() As String
            Get
                Return ResourceManager.GetString("LL_3DFix", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LL_Altitude() As String
            Get
                Return ResourceManager.GetString("LL_Altitude", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LL_AZ() As String
            Get
                Return ResourceManager.GetString("LL_AZ", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LL_colon_space() As String
            Get
                Return ResourceManager.GetString("LL_colon_space", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LL_Course_upper() As String
            Get
                Return ResourceManager.GetString("LL_Course_upper", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LL_Degrees() As String
            Get
                Return ResourceManager.GetString("LL_Degrees", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LL_Doubles() As String
            Get
                Return ResourceManager.GetString("LL_Doubles", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LL_EL() As String
            Get
                Return ResourceManager.GetString("LL_EL", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LL_Excellent() As String
            Get
                Return ResourceManager.GetString("LL_Excellent", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LL_Fair() As String
            Get
                Return ResourceManager.GetString("LL_Fair", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LL_HighPrecision() As String
            Get
                Return ResourceManager.GetString("LL_HighPrecision", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LL_KmperH() As String
            Get
                Return ResourceManager.GetString("LL_KmperH", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LL_knots() As String
            Get
                Return ResourceManager.GetString("LL_knots", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LL_MapsFolderNotFound() As String
            Get
                Return ResourceManager.GetString("LL_MapsFolderNotFound", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LL_meters() As String
            Get
                Return ResourceManager.GetString("LL_meters", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LL_Moderate() As String
            Get
                Return ResourceManager.GetString("LL_Moderate", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LL_NA() As String
            Get
                Return ResourceManager.GetString("LL_NA", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LL_newline() As String
            Get
                Return ResourceManager.GetString("LL_newline", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LL_No() As String
            Get
                Return ResourceManager.GetString("LL_No", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LL_Nofix() As String
            Get
                Return ResourceManager.GetString("LL_Nofix", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LL_nosatellites() As String
            Get
                Return ResourceManager.GetString("LL_nosatellites", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LL_PloBPMHHmS() As String
            Get
                Return ResourceManager.GetString("LL_PloBPMHHmS", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LL_semicol_space() As String
            Get
                Return ResourceManager.GetString("LL_semicol_space", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LL_SNR() As String
            Get
                Return ResourceManager.GetString("LL_SNR", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LL_ViewModelTimeString() As String
            Get
                Return ResourceManager.GetString("LL_ViewModelTimeString", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LL_Zoom() As String
            Get
                Return ResourceManager.GetString("LL_Zoom", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Main_Menu_ApplicationReady() As String
            Get
                Return ResourceManager.GetString("Main_Menu_ApplicationReady", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Main_Menu_LoadingActiveDives() As String
            Get
                Return ResourceManager.GetString("Main_Menu_LoadingActiveDives", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Main_Menu_LoadingCameras() As String
            Get
                Return ResourceManager.GetString("Main_Menu_LoadingCameras", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Main_Menu_LoadingContacts() As String
            Get
                Return ResourceManager.GetString("Main_Menu_LoadingContacts", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Main_Menu_LoadingEmployees() As String
            Get
                Return ResourceManager.GetString("Main_Menu_LoadingEmployees", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Main_Menu_LoadingLicenses() As String
            Get
                Return ResourceManager.GetString("Main_Menu_LoadingLicenses", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Main_Menu_LoadingLocations() As String
            Get
                Return ResourceManager.GetString("Main_Menu_LoadingLocations", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Main_Menu_LoadingPlots() As String
            Get
                Return ResourceManager.GetString("Main_Menu_LoadingPlots", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Main_Menu_LoadingProjects() As String
            Get
                Return ResourceManager.GetString("Main_Menu_LoadingProjects", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Main_Menu_LoadingSensors() As String
            Get
                Return ResourceManager.GetString("Main_Menu_LoadingSensors", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Main_Menu_LoadingSystemData() As String
            Get
                Return ResourceManager.GetString("Main_Menu_LoadingSystemData", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Main_Menu_LoadingVideoSystem() As String
            Get
                Return ResourceManager.GetString("Main_Menu_LoadingVideoSystem", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Main_Menu_Title() As String
            Get
                Return ResourceManager.GetString("Main_Menu_Title", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Message_DatabaseUpdateFailed() As String
            Get
                Return ResourceManager.GetString("Message_DatabaseUpdateFailed", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Message_UpdateDiverDivesListFailed() As String
            Get
                Return ResourceManager.GetString("Message_UpdateDiverDivesListFailed", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Message_UpdateProjectDivesListFailed() As String
            Get
                Return ResourceManager.GetString("Message_UpdateProjectDivesListFailed", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NA() As String
            Get
                Return ResourceManager.GetString("NA", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property OArgen() As String
            Get
                Return ResourceManager.GetString("OArgen", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Options_General_Pagename() As String
            Get
                Return ResourceManager.GetString("Options_General_Pagename", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Options_License_Pagename() As String
            Get
                Return ResourceManager.GetString("Options_License_Pagename", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Options_Menu_Title() As String
            Get
                Return ResourceManager.GetString("Options_Menu_Title", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Options_Presets_Pagename() As String
            Get
                Return ResourceManager.GetString("Options_Presets_Pagename", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Options_Remote_Pagename() As String
            Get
                Return ResourceManager.GetString("Options_Remote_Pagename", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property OTHER_Empty() As String
            Get
                Return ResourceManager.GetString("OTHER_Empty", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Parameter() As String
            Get
                Return ResourceManager.GetString("Parameter", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Projects_Files_Pagename() As String
            Get
                Return ResourceManager.GetString("Projects_Files_Pagename", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Projects_Selection_Pagename() As String
            Get
                Return ResourceManager.GetString("Projects_Selection_Pagename", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SensorCygnus() As String
            Get
                Return ResourceManager.GetString("SensorCygnus", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SensorGasAnalyzer() As String
            Get
                Return ResourceManager.GetString("SensorGasAnalyzer", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SensorKeller() As String
            Get
                Return ResourceManager.GetString("SensorKeller", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SensorModbus() As String
            Get
                Return ResourceManager.GetString("SensorModbus", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Sensors_DataLogging_Pagename() As String
            Get
                Return ResourceManager.GetString("Sensors_DataLogging_Pagename", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Sensors_Depthmeters_Pagename() As String
            Get
                Return ResourceManager.GetString("Sensors_Depthmeters_Pagename", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Sensors_GasAnalyzers_Pagename() As String
            Get
                Return ResourceManager.GetString("Sensors_GasAnalyzers_Pagename", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Sensors_Label_DuplicateAssignation() As String
            Get
                Return ResourceManager.GetString("Sensors_Label_DuplicateAssignation", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Sensors_Label_SurfaceReferenceDays() As String
            Get
                Return ResourceManager.GetString("Sensors_Label_SurfaceReferenceDays", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Sensors_Label_SurfaceReferenceHours() As String
            Get
                Return ResourceManager.GetString("Sensors_Label_SurfaceReferenceHours", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Sensors_Label_SurfaceReferenceNoBellOut() As String
            Get
                Return ResourceManager.GetString("Sensors_Label_SurfaceReferenceNoBellOut", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Sensors_Label_SurfaceReferenceNull() As String
            Get
                Return ResourceManager.GetString("Sensors_Label_SurfaceReferenceNull", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Sensors_Label_SurfaceReferenceSaturationInvalid() As String
            Get
                Return ResourceManager.GetString("Sensors_Label_SurfaceReferenceSaturationInvalid", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Sensors_Menu_Title() As String
            Get
                Return ResourceManager.GetString("Sensors_Menu_Title", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Sensors_Modbus_Pagename() As String
            Get
                Return ResourceManager.GetString("Sensors_Modbus_Pagename", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Sensors_PositioningDevice_Pagename() As String
            Get
                Return ResourceManager.GetString("Sensors_PositioningDevice_Pagename", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Sensors_ThicknessGauges_Pagename() As String
            Get
                Return ResourceManager.GetString("Sensors_ThicknessGauges_Pagename", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Sensors_VirtualPorts_Pagename() As String
            Get
                Return ResourceManager.GetString("Sensors_VirtualPorts_Pagename", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Slash() As String
            Get
                Return ResourceManager.GetString("Slash", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String_Empty() As String
            Get
                Return ResourceManager.GetString("String_Empty", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property UnitClose() As String
            Get
                Return ResourceManager.GetString("UnitClose", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Video_Label_BlankCamera() As String
            Get
                Return ResourceManager.GetString("Video_Label_BlankCamera", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Video_Label_CurrentlyDisplayed() As String
            Get
                Return ResourceManager.GetString("Video_Label_CurrentlyDisplayed", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Video_Label_DriverInvalid() As String
            Get
                Return ResourceManager.GetString("Video_Label_DriverInvalid", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Video_Label_DriverNotDetected() As String
            Get
                Return ResourceManager.GetString("Video_Label_DriverNotDetected", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Video_Label_DriverOutdated() As String
            Get
                Return ResourceManager.GetString("Video_Label_DriverOutdated", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Video_Label_FirmwareUpdateConfirm() As String
            Get
                Return ResourceManager.GetString("Video_Label_FirmwareUpdateConfirm", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Video_Label_FirmwareUpdateError() As String
            Get
                Return ResourceManager.GetString("Video_Label_FirmwareUpdateError", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Video_Label_FirmwareUpdateSuccess() As String
            Get
                Return ResourceManager.GetString("Video_Label_FirmwareUpdateSuccess", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Video_Label_UnknownFormat() As String
            Get
                Return ResourceManager.GetString("Video_Label_UnknownFormat", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Video_Menu_Title() As String
            Get
                Return ResourceManager.GetString("Video_Menu_Title", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Video_Menu_Window() As String
            Get
                Return ResourceManager.GetString("Video_Menu_Window", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Video_Message_SnapshotSaved() As String
            Get
                Return ResourceManager.GetString("Video_Message_SnapshotSaved", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Video_MultiView_Pagename() As String
            Get
                Return ResourceManager.GetString("Video_MultiView_Pagename", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Video_Options_Pagename() As String
            Get
                Return ResourceManager.GetString("Video_Options_Pagename", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Video_SingleView_Pagename() As String
            Get
                Return ResourceManager.GetString("Video_SingleView_Pagename", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Modbus_Input_Id() As String
            Get
                Return ResourceManager.GetString("Modbus_Input_Id", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Modbus_New_Defaultname() As String
            Get
                Return ResourceManager.GetString("Modbus_New_Defaultname", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MSG_DeviceAddressAlreadyExist() As String
            Get
                Return ResourceManager.GetString("MSG_DeviceAddressAlreadyExist", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MSG_NoGoodAddress() As String
            Get
                Return ResourceManager.GetString("MSG_NoGoodAddress", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MSG_DoYouWantToDeleteModbus1() As String
            Get
                Return ResourceManager.GetString("MSG_DoYouWantToDeleteModbus1", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MSG_DoYouWantToDeleteModbus2() As String
            Get
                Return ResourceManager.GetString("MSG_DoYouWantToDeleteModbus2", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MSG_DoYouWantToDeleteAllModbus() As String
            Get
                Return ResourceManager.GetString("MSG_DoYouWantToDeleteAllModbus", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MSG_ModbusFound() As String
            Get
                Return ResourceManager.GetString("MSG_ModbusFound", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MSG_NoDevice() As String
            Get
                Return ResourceManager.GetString("MSG_NoDevice", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MSG_UnsaveModificationInModbus() As String
            Get
                Return ResourceManager.GetString("MSG_UnsaveModificationInModbus", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PlaceholderString() As String
            Get
                Return ResourceManager.GetString("PlaceholderString", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property UM_Pressure_Bar() As String
            Get
                Return ResourceManager.GetString("UM_Pressure_Bar", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property UM_Degrees_Celsius() As String
            Get
                Return ResourceManager.GetString("UM_Degrees_Celsius", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property UM_Millimeter() As String
            Get
                Return ResourceManager.GetString("UM_Millimeter", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property UM_Inch() As String
            Get
                Return ResourceManager.GetString("UM_Inch", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BeforeDepthUm() As String
            Get
                Return ResourceManager.GetString("BeforeDepthUm", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property AfterDepthUm() As String
            Get
                Return ResourceManager.GetString("AfterDepthUm", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Deco_Gas_Realtime() As String
            Get
                Return ResourceManager.GetString("Deco_Gas_Realtime", resourceCulture)
            End Get
        End Property

    End Module
End Namespace
