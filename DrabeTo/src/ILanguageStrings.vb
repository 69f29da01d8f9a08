''' <summary>
''' Supplies every piece of user-facing text as a read-only String property, so an implementing
''' class provides one translation of the whole interface. Properties are grouped in regions by
''' area: main menu titles and loading-status messages, dialog prompts for the business, dive,
''' options, license and video modules, business, dive, options, files, sensors and video menu and
''' page names, dive step and button captions, sensor and video labels, and folder, file and preset
''' dialogs. Adding a property here forces every implementing class to provide that text before it
''' compiles.
''' </summary>
Public Interface ILanguageStrings
#Region "Main_Menu"
    ReadOnly Property Main_Menu_ApplicationReady As String
    ReadOnly Property Main_Menu_LoadingActiveDives As String
    ReadOnly Property Main_Menu_LoadingCameras As String
    ReadOnly Property Main_Menu_LoadingContacts As String
    ReadOnly Property Main_Menu_LoadingEmployees As String
    ReadOnly Property Main_Menu_LoadingLicenses As String
    ReadOnly Property Main_Menu_LoadingLocations As String
    ReadOnly Property Main_Menu_LoadingPlots As String
    ReadOnly Property Main_Menu_LoadingProjects As String
    ReadOnly Property Main_Menu_LoadingSensors As String
    ReadOnly Property Main_Menu_LoadingSystemData As String
    ReadOnly Property Main_Menu_LoadingVideoSystem As String
    ReadOnly Property Main_Menu_Title As String
#End Region

#Region "Dialog_names"
    ReadOnly Property Dialog_CloseApplication As String
    ReadOnly Property Dialog_ContinueAnyway As String
    ReadOnly Property Dialog_DeleteItem As String
    ReadOnly Property Dialog_DeleteItemPermanently As String
    ReadOnly Property Dialog_WishToContinueAnyway As String
#End Region

#Region "Dialog_BusinessModule"
    ReadOnly Property Dialog_BusinessModule_Name As String
    ReadOnly Property Dialog_BusinessModule_CompanyNameEmpty As String
    ReadOnly Property Dialog_BusinessModule_FirstLastNamesEmpty As String
    ReadOnly Property Dialog_BusinessModule_NameEmpty As String
#End Region

#Region "Dialog_DiveModule"
    ReadOnly Property Dialog_AddCommentAllDivers As String
    ReadOnly Property Dialog_FixedDriveAlert As String
#End Region

#Region "Dialog_OptionsModule"
    ReadOnly Property Dialog_ImageChooseFiles_Desc As String
    ReadOnly Property Dialog_LicenseChooseFile_Desc As String
    ReadOnly Property Dialog_LicenseChooseFile_Title As String
    ReadOnly Property Dialog_LicenseModule_Name As String
    ReadOnly Property Dialog_LicenseModule_AboutToExpire As String
    ReadOnly Property Dialog_LicenseModule_AddedSuccessfully As String
    ReadOnly Property Dialog_LicenseModule_AddedManySuccessfully As String
    ReadOnly Property Dialog_LicenseModule_DemoMode As String
    ReadOnly Property Dialog_LicenseModule_Expired As String
    ReadOnly Property Dialog_LicenseModule_KeyExisting As String
    ReadOnly Property Dialog_LicenseModule_KeyInvalid As String
    ReadOnly Property Dialog_LicenseModule_NotCompatible As String
    ReadOnly Property Dialog_LicenseModule_NotFound As String
    ReadOnly Property Dialog_LicenseModule_Unlicensed As String
    ReadOnly Property Dialog_LicenseModule_UpgradeRequired As String
    ReadOnly Property Dialog_SensorProfileChooseFile_Desc As String
    ReadOnly Property Dialog_SensorProfileChooseFile_Title As String
#End Region

#Region "Dialog_VideoModule"
    ReadOnly Property Dialog_VideoModule_Name As String
#End Region


#Region "Message_"
    ReadOnly Property Message_DatabaseUpdateFailed As String
#End Region

#Region "Business"
    ReadOnly Property Business_Menu_Title As String
    ReadOnly Property Business_EmployeesSubmenu_Title As String
    ReadOnly Property Business_Company_Pagename As String
    ReadOnly Property Business_Contacts_Pagename As String
    ReadOnly Property Business_Employees_Pagename As String
    ReadOnly Property Business_Locations_Pagename As String
#End Region

#Region "Charts"
    ReadOnly Property Charts_Number As String
#End Region

#Region "Dives"
    ReadOnly Property ArchivedDives_Menu_Title As String
    ReadOnly Property Dive_Menu_Title As String
    ReadOnly Property Dive_EditionSubmenu_Title As String
    ReadOnly Property Dive_Project_Pagename As String
    ReadOnly Property Dive_ActiveDive_Pagename As String
    ReadOnly Property Dive_ActiveDives_Pagename As String
    ReadOnly Property Dive_ArchivedDives_Pagename As String
    ReadOnly Property Dive_Dashboard_Pagename As String
    ReadOnly Property Dive_DiveStats_Pagename As String
    ReadOnly Property Dive_Options_Pagename As String
    ReadOnly Property Dive_StatisticalReports_Pagename As String
    ReadOnly Property Dive_Team_Pagename As String
    ReadOnly Property Dive_Button_ConfigureDepthmeters As String
    ReadOnly Property Dive_Button_FinishDive As String
    ReadOnly Property Dive_Button_NextStep As String
    ReadOnly Property Dive_Button_StartDive As String
    ReadOnly Property Dive_Step_DepthmetersSetup As String
    ReadOnly Property Dive_Step_ReadyToDive As String
    ReadOnly Property Dive_Step_Descent As String
    ReadOnly Property Dive_Step_BellDescent As String
    ReadOnly Property Dive_Step_BottomWork As String
    ReadOnly Property Dive_Step_Ascent As String
    ReadOnly Property Dive_Step_BellAscent As String
    ReadOnly Property Dive_Step_WaterDecompression As String
    ReadOnly Property Dive_Step_SurfaceDecompression As String
    ReadOnly Property Dive_Step_Completed As String
    ReadOnly Property Dive_Step_DiveSetup As String
    ReadOnly Property Dive_Step_Project As String
    ReadOnly Property Dive_Step_Planning As String
    ReadOnly Property Dive_Step_Depthmeters As String
#End Region

#Region "Options"
    ReadOnly Property Options_Menu_Title As String
    ReadOnly Property Options_General_Pagename As String
    ReadOnly Property Options_License_Pagename As String
    ReadOnly Property Options_Remote_Pagename As String
#End Region

#Region "Files"
    ReadOnly Property Folders_Menu_Title As String
    ReadOnly Property Folders_Selection_Pagename As String
#End Region

#Region "Sensors"
    ReadOnly Property Sensors_Menu_Title As String
    ReadOnly Property Sensors_DataLogging_Pagename As String
    ReadOnly Property Sensors_Depthmeters_Pagename As String
    ReadOnly Property Sensors_GasAnalyzers_Pagename As String
    ReadOnly Property Sensors_Modbus_Pagename As String
    ReadOnly Property Sensors_PositioningDevice_Pagename As String
    ReadOnly Property Sensors_ThicknessGauges_Pagename As String
    ReadOnly Property Sensors_VirtualPorts_Pagename As String

    ReadOnly Property Sensors_Label_DuplicateAssignation As String
    ReadOnly Property Sensors_Label_SurfaceReferenceDays As String
    ReadOnly Property Sensors_Label_SurfaceReferenceHours As String
    ReadOnly Property Sensors_Label_SurfaceReferenceNoBellOut As String
    ReadOnly Property Sensors_Label_SurfaceReferenceNull As String
    ReadOnly Property Sensors_Label_SurfaceReferenceSaturationInvalid As String
#End Region

#Region "Video"
    ReadOnly Property Video_Menu_Title As String
    ReadOnly Property Video_Menu_Window As String
    ReadOnly Property Video_SingleView_Pagename As String
    ReadOnly Property Video_MultiView_Pagename As String
    ReadOnly Property Video_Options_Pagename As String

    ReadOnly Property Video_Label_BlankCamera As String
    ReadOnly Property Video_Label_CurrentlyDisplayed As String
    ReadOnly Property Video_Label_DriverInvalid As String
    ReadOnly Property Video_Label_DriverNotDetected As String
    ReadOnly Property Video_Label_DriverOutdated As String
    ReadOnly Property Video_Label_FirmwareUpdateConfirm As String
    ReadOnly Property Video_Label_FirmwareUpdateError As String
    ReadOnly Property Video_Label_FirmwareUpdateSuccess As String
    ReadOnly Property Video_Label_UnknownFormat As String

    ReadOnly Property Video_Message_SnapshotSaved As String
#End Region

#Region "Folders, files and presets"
    ReadOnly Property Button_Delete As String
    ReadOnly Property Button_Keep As String
    ReadOnly Property Dialog_ChooseFolderForCopy As String
    ReadOnly Property Dialog_DeleteFilesAlso As String
    ReadOnly Property Dialog_DirectoryNotFound As String
    ReadOnly Property Dialog_ExplorerWarning As String
    ReadOnly Property Dialog_ExportItems As String
    ReadOnly Property Dialog_FileAlreadyExists As String
    ReadOnly Property Dialog_FileDeleteWarning As String
    ReadOnly Property Dialog_KeepFiles As String
    ReadOnly Property Dialog_NoNameDefined As String
    ReadOnly Property Dialog_RenameItem As String
    ReadOnly Property Dialog_WishToContinue As String
    ReadOnly Property OTHER_Empty As String
    ReadOnly Property Projects_Selection_Pagename As String
    ReadOnly Property Options_Presets_Pagename As String
    ReadOnly Property Projects_Files_Pagename As String
#End Region

End Interface
