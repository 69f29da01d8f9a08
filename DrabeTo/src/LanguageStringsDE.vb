Imports System.Resources
Imports System.Windows

''' <summary>
''' Every property reads its text from My.Resources on each call, with nothing cached here. Those
''' members are generated from the resource keys, so renaming or removing a key breaks the build
''' rather than returning empty text.
''' </summary>
Public Class LanguageStringsDE
    Implements ILanguageStrings

    ''' <summary>
    ''' My.Resources is read in the culture of the language chosen last.
    ''' </summary>
    Public Sub New()
        ' Culture is a Shared property of the generated My.Resources module, so this assignment
        ' switches lookups for every instance and for any other code that reads My.Resources, not
        ' only for this object. It only steers resource lookups: Thread.CurrentCulture and
        ' CurrentUICulture are left as they were, so number and date formatting elsewhere is
        ' unchanged. "de" is a neutral culture, so the lookup tries the German resources first and
        ' falls back to the default resource set for any key that has no German entry.
        My.Resources.Culture = New System.Globalization.CultureInfo("de")
    End Sub

    ''' <summary>
    ''' Each getter is bound to its interface member through Implements, so a caller holding an
    ''' ILanguageStrings reaches this text without knowing the concrete language class. Property
    ''' name and resource key match one to one throughout, except Dive_Step_DepthmetersSetup and
    ''' Dive_Step_Project further down, which read other keys.
    ''' </summary>
    Public ReadOnly Property Main_Menu_ApplicationReady As String Implements ILanguageStrings.Main_Menu_ApplicationReady
        Get
            ' If the German resources have no entry for this key, the ResourceManager returns the
            ' default resource set's text, so an untranslated key shows up in the default language
            ' rather than as an exception.
            Return My.Resources.Main_Menu_ApplicationReady
        End Get
    End Property

    ''' <summary>
    ''' The Main_Menu_Loading* getters are independent lookups. Nothing here orders or groups them,
    ''' so the sequence in which these texts appear is set by the caller.
    ''' </summary>
    Public ReadOnly Property Main_Menu_LoadingActiveDives As String Implements ILanguageStrings.Main_Menu_LoadingActiveDives
        Get
            Return My.Resources.Main_Menu_LoadingActiveDives
        End Get
    End Property

    Public ReadOnly Property Main_Menu_LoadingCameras As String Implements ILanguageStrings.Main_Menu_LoadingCameras
        Get
            Return My.Resources.Main_Menu_LoadingCameras
        End Get
    End Property

    Public ReadOnly Property Main_Menu_LoadingContacts As String Implements ILanguageStrings.Main_Menu_LoadingContacts
        Get
            Return My.Resources.Main_Menu_LoadingContacts
        End Get
    End Property

    Public ReadOnly Property Main_Menu_LoadingEmployees As String Implements ILanguageStrings.Main_Menu_LoadingEmployees
        Get
            Return My.Resources.Main_Menu_LoadingEmployees
        End Get
    End Property

    ''' <summary>
    ''' Like the other loading texts, this reads a single key and has no side effect. Calling it
    ''' does not start or report any loading.
    ''' </summary>
    Public ReadOnly Property Main_Menu_LoadingLicenses As String Implements ILanguageStrings.Main_Menu_LoadingLicenses
        Get
            Return My.Resources.Main_Menu_LoadingLicenses
        End Get
    End Property

    Public ReadOnly Property Main_Menu_LoadingLocations As String Implements ILanguageStrings.Main_Menu_LoadingLocations
        Get
            Return My.Resources.Main_Menu_LoadingLocations
        End Get
    End Property

    Public ReadOnly Property Main_Menu_LoadingPlots As String Implements ILanguageStrings.Main_Menu_LoadingPlots
        Get
            Return My.Resources.Main_Menu_LoadingPlots
        End Get
    End Property

    Public ReadOnly Property Main_Menu_LoadingProjects As String Implements ILanguageStrings.Main_Menu_LoadingProjects
        Get
            Return My.Resources.Main_Menu_LoadingProjects
        End Get
    End Property

    Public ReadOnly Property Main_Menu_LoadingSensors As String Implements ILanguageStrings.Main_Menu_LoadingSensors
        Get
            Return My.Resources.Main_Menu_LoadingSensors
        End Get
    End Property

    ''' <summary>
    ''' SystemData has its own key, separate from the per-item loading texts around it. Rewording
    ''' one does not change the others.
    ''' </summary>
    Public ReadOnly Property Main_Menu_LoadingSystemData As String Implements ILanguageStrings.Main_Menu_LoadingSystemData
        Get
            Return My.Resources.Main_Menu_LoadingSystemData
        End Get
    End Property

    Public ReadOnly Property Main_Menu_LoadingVideoSystem As String Implements ILanguageStrings.Main_Menu_LoadingVideoSystem
        Get
            Return My.Resources.Main_Menu_LoadingVideoSystem
        End Get
    End Property

    ''' <summary>
    ''' The menu title sits beside the loading texts in this class but reads an unrelated key.
    ''' </summary>
    Public ReadOnly Property Main_Menu_Title As String Implements ILanguageStrings.Main_Menu_Title
        Get
            Return My.Resources.Main_Menu_Title
        End Get
    End Property

    ''' <summary>
    ''' No Dialog_* getter takes an argument, so any item name, path or count shown with a dialog
    ''' text has to be supplied by the caller.
    ''' </summary>
    Public ReadOnly Property Dialog_CloseApplication As String Implements ILanguageStrings.Dialog_CloseApplication
        Get
            Return My.Resources.Dialog_CloseApplication
        End Get
    End Property

    Public ReadOnly Property Dialog_ContinueAnyway As String Implements ILanguageStrings.Dialog_ContinueAnyway
        Get
            Return My.Resources.Dialog_ContinueAnyway
        End Get
    End Property

    ''' <summary>
    ''' Dialog_DeleteItem and Dialog_DeleteItemPermanently below are two separate keys. Nothing here
    ''' chooses between them, so the caller decides which wording applies.
    ''' </summary>
    Public ReadOnly Property Dialog_DeleteItem As String Implements ILanguageStrings.Dialog_DeleteItem
        Get
            Return My.Resources.Dialog_DeleteItem
        End Get
    End Property

    Public ReadOnly Property Dialog_DeleteItemPermanently As String Implements ILanguageStrings.Dialog_DeleteItemPermanently
        Get
            Return My.Resources.Dialog_DeleteItemPermanently
        End Get
    End Property

    ''' <summary>
    ''' This key is distinct from both Dialog_ContinueAnyway above and Dialog_WishToContinue near
    ''' the end of the class. Editing one of the three resources leaves the other two unchanged.
    ''' </summary>
    Public ReadOnly Property Dialog_WishToContinueAnyway As String Implements ILanguageStrings.Dialog_WishToContinueAnyway
        Get
            Return My.Resources.Dialog_WishToContinueAnyway
        End Get
    End Property

    ''' <summary>
    ''' The module name is a fixed text read from its own key, as are the License and Video module
    ''' names further down.
    ''' </summary>
    Public ReadOnly Property Dialog_BusinessModule_Name As String Implements ILanguageStrings.Dialog_BusinessModule_Name
        Get
            Return My.Resources.Dialog_BusinessModule_Name
        End Get
    End Property

    ''' <summary>
    ''' The three Dialog_BusinessModule_*Empty texts each have their own key. No getter inspects any
    ''' field, so deciding which empty-field case applies stays with the caller.
    ''' </summary>
    Public ReadOnly Property Dialog_BusinessModule_CompanyNameEmpty As String Implements ILanguageStrings.Dialog_BusinessModule_CompanyNameEmpty
        Get
            Return My.Resources.Dialog_BusinessModule_CompanyNameEmpty
        End Get
    End Property

    Public ReadOnly Property Dialog_BusinessModule_FirstLastNamesEmpty As String Implements ILanguageStrings.Dialog_BusinessModule_FirstLastNamesEmpty
        Get
            Return My.Resources.Dialog_BusinessModule_FirstLastNamesEmpty
        End Get
    End Property

    Public ReadOnly Property Dialog_BusinessModule_NameEmpty As String Implements ILanguageStrings.Dialog_BusinessModule_NameEmpty
        Get
            Return My.Resources.Dialog_BusinessModule_NameEmpty
        End Get
    End Property

    Public ReadOnly Property Dialog_AddCommentAllDivers As String Implements ILanguageStrings.Dialog_AddCommentAllDivers
        Get
            Return My.Resources.Dialog_AddCommentAllDivers
        End Get
    End Property

    Public ReadOnly Property Dialog_FixedDriveAlert As String Implements ILanguageStrings.Dialog_FixedDriveAlert
        Get
            Return My.Resources.Dialog_FixedDriveAlert
        End Get
    End Property

    ''' <summary>
    ''' Chooser texts come in Desc/Title pairs for licenses and sensor profiles. The image chooser
    ''' has only this Desc getter in the class.
    ''' </summary>
    Public ReadOnly Property Dialog_ImageChooseFiles_Desc As String Implements ILanguageStrings.Dialog_ImageChooseFiles_Desc
        Get
            Return My.Resources.Dialog_ImageChooseFiles_Desc
        End Get
    End Property

    Public ReadOnly Property Dialog_LicenseChooseFile_Desc As String Implements ILanguageStrings.Dialog_LicenseChooseFile_Desc
        Get
            Return My.Resources.Dialog_LicenseChooseFile_Desc
        End Get
    End Property

    Public ReadOnly Property Dialog_LicenseChooseFile_Title As String Implements ILanguageStrings.Dialog_LicenseChooseFile_Title
        Get
            Return My.Resources.Dialog_LicenseChooseFile_Title
        End Get
    End Property

    Public ReadOnly Property Dialog_LicenseModule_Name As String Implements ILanguageStrings.Dialog_LicenseModule_Name
        Get
            Return My.Resources.Dialog_LicenseModule_Name
        End Get
    End Property

    ''' <summary>
    ''' None of the Dialog_LicenseModule_* getters inspects a license. Which state applies, such as
    ''' expiring, expired, demo or invalid, is decided outside this class, and only the matching
    ''' text is read here.
    ''' </summary>
    Public ReadOnly Property Dialog_LicenseModule_AboutToExpire As String Implements ILanguageStrings.Dialog_LicenseModule_AboutToExpire
        Get
            Return My.Resources.Dialog_LicenseModule_AboutToExpire
        End Get
    End Property

    ''' <summary>
    ''' Text for adding several licenses at once. The single-license case has its own key below.
    ''' </summary>
    Public ReadOnly Property Dialog_LicenseModule_AddedManySuccessfully As String Implements ILanguageStrings.Dialog_LicenseModule_AddedManySuccessfully
        Get
            Return My.Resources.Dialog_LicenseModule_AddedManySuccessfully
        End Get
    End Property

    Public ReadOnly Property Dialog_LicenseModule_AddedSuccessfully As String Implements ILanguageStrings.Dialog_LicenseModule_AddedSuccessfully
        Get
            ' This is the single-license counterpart of the text above. The class holds no count,
            ' so choosing between the two is left to the caller.
            Return My.Resources.Dialog_LicenseModule_AddedSuccessfully
        End Get
    End Property

    ''' <summary>
    ''' DemoMode, Expired, Unlicensed and UpgradeRequired are four distinct keys. Each can be
    ''' reworded without touching the others.
    ''' </summary>
    Public ReadOnly Property Dialog_LicenseModule_DemoMode As String Implements ILanguageStrings.Dialog_LicenseModule_DemoMode
        Get
            Return My.Resources.Dialog_LicenseModule_DemoMode
        End Get
    End Property

    Public ReadOnly Property Dialog_LicenseModule_Expired As String Implements ILanguageStrings.Dialog_LicenseModule_Expired
        Get
            Return My.Resources.Dialog_LicenseModule_Expired
        End Get
    End Property

    ''' <summary>
    ''' KeyExisting and KeyInvalid are separate texts for a duplicate key and a rejected key. No key
    ''' is checked here.
    ''' </summary>
    Public ReadOnly Property Dialog_LicenseModule_KeyExisting As String Implements ILanguageStrings.Dialog_LicenseModule_KeyExisting
        Get
            Return My.Resources.Dialog_LicenseModule_KeyExisting
        End Get
    End Property

    Public ReadOnly Property Dialog_LicenseModule_KeyInvalid As String Implements ILanguageStrings.Dialog_LicenseModule_KeyInvalid
        Get
            Return My.Resources.Dialog_LicenseModule_KeyInvalid
        End Get
    End Property

    Public ReadOnly Property Dialog_LicenseModule_NotCompatible As String Implements ILanguageStrings.Dialog_LicenseModule_NotCompatible
        Get
            Return My.Resources.Dialog_LicenseModule_NotCompatible
        End Get
    End Property

    ''' <summary>
    ''' This key is separate from Dialog_DirectoryNotFound near the end of the class, although both
    ''' names end in NotFound.
    ''' </summary>
    Public ReadOnly Property Dialog_LicenseModule_NotFound As String Implements ILanguageStrings.Dialog_LicenseModule_NotFound
        Get
            Return My.Resources.Dialog_LicenseModule_NotFound
        End Get
    End Property

    Public ReadOnly Property Dialog_LicenseModule_Unlicensed As String Implements ILanguageStrings.Dialog_LicenseModule_Unlicensed
        Get
            Return My.Resources.Dialog_LicenseModule_Unlicensed
        End Get
    End Property

    Public ReadOnly Property Dialog_LicenseModule_UpgradeRequired As String Implements ILanguageStrings.Dialog_LicenseModule_UpgradeRequired
        Get
            Return My.Resources.Dialog_LicenseModule_UpgradeRequired
        End Get
    End Property

    ''' <summary>
    ''' The sensor-profile chooser reads its description and title from two keys, matching the
    ''' license chooser pair above.
    ''' </summary>
    Public ReadOnly Property Dialog_SensorProfileChooseFile_Desc As String Implements ILanguageStrings.Dialog_SensorProfileChooseFile_Desc
        Get
            Return My.Resources.Dialog_SensorProfileChooseFile_Desc
        End Get
    End Property

    Public ReadOnly Property Dialog_SensorProfileChooseFile_Title As String Implements ILanguageStrings.Dialog_SensorProfileChooseFile_Title
        Get
            Return My.Resources.Dialog_SensorProfileChooseFile_Title
        End Get
    End Property

    Public ReadOnly Property Dialog_VideoModule_Name As String Implements ILanguageStrings.Dialog_VideoModule_Name
        Get
            Return My.Resources.Dialog_VideoModule_Name
        End Get
    End Property

    ''' <summary>
    ''' This is the only Message_ text among the early getters. Video_Message_SnapshotSaved further
    ''' down uses the same kind of prefix under Video.
    ''' </summary>
    Public ReadOnly Property Message_DatabaseUpdateFailed As String Implements ILanguageStrings.Message_DatabaseUpdateFailed
        Get
            Return My.Resources.Message_DatabaseUpdateFailed
        End Get
    End Property

    ''' <summary>
    ''' The Business_* texts split into a menu title, one submenu title and four page names, each
    ''' read from its own key.
    ''' </summary>
    Public ReadOnly Property Business_Menu_Title As String Implements ILanguageStrings.Business_Menu_Title
        Get
            Return My.Resources.Business_Menu_Title
        End Get
    End Property

    Public ReadOnly Property Business_EmployeesSubmenu_Title As String Implements ILanguageStrings.Business_EmployeesSubmenu_Title
        Get
            Return My.Resources.Business_EmployeesSubmenu_Title
        End Get
    End Property

    Public ReadOnly Property Business_Company_Pagename As String Implements ILanguageStrings.Business_Company_Pagename
        Get
            Return My.Resources.Business_Company_Pagename
        End Get
    End Property

    Public ReadOnly Property Business_Contacts_Pagename As String Implements ILanguageStrings.Business_Contacts_Pagename
        Get
            Return My.Resources.Business_Contacts_Pagename
        End Get
    End Property

    Public ReadOnly Property Business_Employees_Pagename As String Implements ILanguageStrings.Business_Employees_Pagename
        Get
            Return My.Resources.Business_Employees_Pagename
        End Get
    End Property

    Public ReadOnly Property Business_Locations_Pagename As String Implements ILanguageStrings.Business_Locations_Pagename
        Get
            Return My.Resources.Business_Locations_Pagename
        End Get
    End Property

    ''' <summary>
    ''' Charts_Number is the only Charts getter in this class and takes no value, so any number
    ''' displayed with it comes from the caller.
    ''' </summary>
    Public ReadOnly Property Charts_Number As String Implements ILanguageStrings.Charts_Number
        Get
            Return My.Resources.Charts_Number
        End Get
    End Property

    ''' <summary>
    ''' This key and Dive_ArchivedDives_Pagename below are separate, so the archive menu title and
    ''' the archive page name can differ.
    ''' </summary>
    Public ReadOnly Property ArchivedDives_Menu_Title As String Implements ILanguageStrings.ArchivedDives_Menu_Title
        Get
            Return My.Resources.ArchivedDives_Menu_Title
        End Get
    End Property

    Public ReadOnly Property Dive_Menu_Title As String Implements ILanguageStrings.Dive_Menu_Title
        Get
            Return My.Resources.Dive_Menu_Title
        End Get
    End Property

    Public ReadOnly Property Dive_EditionSubmenu_Title As String Implements ILanguageStrings.Dive_EditionSubmenu_Title
        Get
            Return My.Resources.Dive_EditionSubmenu_Title
        End Get
    End Property

    Public ReadOnly Property Dive_Project_Pagename As String Implements ILanguageStrings.Dive_Project_Pagename
        Get
            Return My.Resources.Dive_Project_Pagename
        End Get
    End Property

    Public ReadOnly Property Dive_ActiveDive_Pagename As String Implements ILanguageStrings.Dive_ActiveDive_Pagename
        Get
            Return My.Resources.Dive_ActiveDive_Pagename
        End Get
    End Property

    ''' <summary>
    ''' Plural counterpart of Dive_ActiveDive_Pagename, with its own key.
    ''' </summary>
    Public ReadOnly Property Dive_ActiveDives_Pagename As String Implements ILanguageStrings.Dive_ActiveDives_Pagename
        Get
            Return My.Resources.Dive_ActiveDives_Pagename
        End Get
    End Property

    Public ReadOnly Property Dive_ArchivedDives_Pagename As String Implements ILanguageStrings.Dive_ArchivedDives_Pagename
        Get
            Return My.Resources.Dive_ArchivedDives_Pagename
        End Get
    End Property

    ''' <summary>
    ''' The Dive_*_Pagename getters each read a matching Pagename key. Only the Project page name is
    ''' also reused by a step getter.
    ''' </summary>
    Public ReadOnly Property Dive_Dashboard_Pagename As String Implements ILanguageStrings.Dive_Dashboard_Pagename
        Get
            Return My.Resources.Dive_Dashboard_Pagename
        End Get
    End Property

    Public ReadOnly Property Dive_DiveStats_Pagename As String Implements ILanguageStrings.Dive_DiveStats_Pagename
        Get
            Return My.Resources.Dive_DiveStats_Pagename
        End Get
    End Property

    Public ReadOnly Property Dive_Options_Pagename As String Implements ILanguageStrings.Dive_Options_Pagename
        Get
            Return My.Resources.Dive_Options_Pagename
        End Get
    End Property

    Public ReadOnly Property Dive_StatisticalReports_Pagename As String Implements ILanguageStrings.Dive_StatisticalReports_Pagename
        Get
            Return My.Resources.Dive_StatisticalReports_Pagename
        End Get
    End Property

    Public ReadOnly Property Dive_Team_Pagename As String Implements ILanguageStrings.Dive_Team_Pagename
        Get
            Return My.Resources.Dive_Team_Pagename
        End Get
    End Property

    Public ReadOnly Property Dive_Button_ConfigureDepthmeters As String Implements ILanguageStrings.Dive_Button_ConfigureDepthmeters
        Get
            Return My.Resources.Dive_Button_ConfigureDepthmeters
        End Get
    End Property

    ''' <summary>
    ''' The Dive_Button_* getters have no side effects and only return captions. Starting, advancing
    ''' or finishing a dive does not happen in this class.
    ''' </summary>
    Public ReadOnly Property Dive_Button_FinishDive As String Implements ILanguageStrings.Dive_Button_FinishDive
        Get
            Return My.Resources.Dive_Button_FinishDive
        End Get
    End Property

    Public ReadOnly Property Dive_Button_NextStep As String Implements ILanguageStrings.Dive_Button_NextStep
        Get
            Return My.Resources.Dive_Button_NextStep
        End Get
    End Property

    Public ReadOnly Property Dive_Button_StartDive As String Implements ILanguageStrings.Dive_Button_StartDive
        Get
            Return My.Resources.Dive_Button_StartDive
        End Get
    End Property

    ''' <summary>
    ''' Reads the ConfigureDepthmeters button key, not a key of its own. Editing that resource
    ''' changes both the button and this step.
    ''' </summary>
    Public ReadOnly Property Dive_Step_DepthmetersSetup As String Implements ILanguageStrings.Dive_Step_DepthmetersSetup
        Get
            Return My.Resources.Dive_Button_ConfigureDepthmeters
        End Get
    End Property

    ''' <summary>
    ''' Each Dive_Step_* getter reads one key. Their order in this class has no run-time meaning,
    ''' since no list or index is built from them.
    ''' </summary>
    Public ReadOnly Property Dive_Step_ReadyToDive As String Implements ILanguageStrings.Dive_Step_ReadyToDive
        Get
            Return My.Resources.Dive_Step_ReadyToDive
        End Get
    End Property

    Public ReadOnly Property Dive_Step_Descent As String Implements ILanguageStrings.Dive_Step_Descent
        Get
            Return My.Resources.Dive_Step_Descent
        End Get
    End Property

    ''' <summary>
    ''' The bell and non-bell variants of descent and ascent are separate keys, so each pair can be
    ''' worded independently.
    ''' </summary>
    Public ReadOnly Property Dive_Step_BellDescent As String Implements ILanguageStrings.Dive_Step_BellDescent
        Get
            Return My.Resources.Dive_Step_BellDescent
        End Get
    End Property

    Public ReadOnly Property Dive_Step_BottomWork As String Implements ILanguageStrings.Dive_Step_BottomWork
        Get
            Return My.Resources.Dive_Step_BottomWork
        End Get
    End Property

    Public ReadOnly Property Dive_Step_Ascent As String Implements ILanguageStrings.Dive_Step_Ascent
        Get
            Return My.Resources.Dive_Step_Ascent
        End Get
    End Property

    Public ReadOnly Property Dive_Step_BellAscent As String Implements ILanguageStrings.Dive_Step_BellAscent
        Get
            Return My.Resources.Dive_Step_BellAscent
        End Get
    End Property

    ''' <summary>
    ''' Water decompression and surface decompression are read from two different keys.
    ''' </summary>
    Public ReadOnly Property Dive_Step_WaterDecompression As String Implements ILanguageStrings.Dive_Step_WaterDecompression
        Get
            Return My.Resources.Dive_Step_WaterDecompression
        End Get
    End Property

    Public ReadOnly Property Dive_Step_SurfaceDecompression As String Implements ILanguageStrings.Dive_Step_SurfaceDecompression
        Get
            Return My.Resources.Dive_Step_SurfaceDecompression
        End Get
    End Property

    Public ReadOnly Property Dive_Step_Completed As String Implements ILanguageStrings.Dive_Step_Completed
        Get
            Return My.Resources.Dive_Step_Completed
        End Get
    End Property

    ''' <summary>
    ''' This key is distinct from Dive_Step_DepthmetersSetup, which borrows the button caption key
    ''' instead of having one of its own.
    ''' </summary>
    Public ReadOnly Property Dive_Step_DiveSetup As String Implements ILanguageStrings.Dive_Step_DiveSetup
        Get
            Return My.Resources.Dive_Step_DiveSetup
        End Get
    End Property

    ''' <summary>
    ''' Reads the Project page name key, so the step and the page always show the same text.
    ''' </summary>
    Public ReadOnly Property Dive_Step_Project As String Implements ILanguageStrings.Dive_Step_Project
        Get
            Return My.Resources.Dive_Project_Pagename
        End Get
    End Property

    ''' <summary>
    ''' Planning has its own key, unlike the Project step just above.
    ''' </summary>
    Public ReadOnly Property Dive_Step_Planning As String Implements ILanguageStrings.Dive_Step_Planning
        Get
            Return My.Resources.Dive_Step_Planning
        End Get
    End Property

    ''' <summary>
    ''' Has its own key, separate from Dive_Step_DepthmetersSetup.
    ''' </summary>
    Public ReadOnly Property Dive_Step_Depthmeters As String Implements ILanguageStrings.Dive_Step_Depthmeters
        Get
            Return My.Resources.Dive_Step_Depthmeters
        End Get
    End Property

    ''' <summary>
    ''' The Options_* page names each read their own key. Options_Presets_Pagename works the same
    ''' way but is declared near the end of the class, away from this group.
    ''' </summary>
    Public ReadOnly Property Options_Menu_Title As String Implements ILanguageStrings.Options_Menu_Title
        Get
            Return My.Resources.Options_Menu_Title
        End Get
    End Property

    Public ReadOnly Property Options_General_Pagename As String Implements ILanguageStrings.Options_General_Pagename
        Get
            Return My.Resources.Options_General_Pagename
        End Get
    End Property

    Public ReadOnly Property Options_License_Pagename As String Implements ILanguageStrings.Options_License_Pagename
        Get
            Return My.Resources.Options_License_Pagename
        End Get
    End Property

    Public ReadOnly Property Options_Remote_Pagename As String Implements ILanguageStrings.Options_Remote_Pagename
        Get
            Return My.Resources.Options_Remote_Pagename
        End Get
    End Property

    ''' <summary>
    ''' The Folders group consists of one menu title and one page name, each with its own key.
    ''' </summary>
    Public ReadOnly Property Folders_Menu_Title As String Implements ILanguageStrings.Folders_Menu_Title
        Get
            Return My.Resources.Folders_Menu_Title
        End Get
    End Property

    Public ReadOnly Property Folders_Selection_Pagename As String Implements ILanguageStrings.Folders_Selection_Pagename
        Get
            Return My.Resources.Folders_Selection_Pagename
        End Get
    End Property

    ''' <summary>
    ''' Each Sensors_* page reads its own Pagename key. Sensors_Depthmeters_Pagename is independent
    ''' of the two Dive_Step depthmeter texts and of the depthmeter button key.
    ''' </summary>
    Public ReadOnly Property Sensors_Menu_Title As String Implements ILanguageStrings.Sensors_Menu_Title
        Get
            Return My.Resources.Sensors_Menu_Title
        End Get
    End Property

    Public ReadOnly Property Sensors_DataLogging_Pagename As String Implements ILanguageStrings.Sensors_DataLogging_Pagename
        Get
            Return My.Resources.Sensors_DataLogging_Pagename
        End Get
    End Property

    Public ReadOnly Property Sensors_Depthmeters_Pagename As String Implements ILanguageStrings.Sensors_Depthmeters_Pagename
        Get
            Return My.Resources.Sensors_Depthmeters_Pagename
        End Get
    End Property

    Public ReadOnly Property Sensors_GasAnalyzers_Pagename As String Implements ILanguageStrings.Sensors_GasAnalyzers_Pagename
        Get
            Return My.Resources.Sensors_GasAnalyzers_Pagename
        End Get
    End Property

    Public ReadOnly Property Sensors_Modbus_Pagename As String Implements ILanguageStrings.Sensors_Modbus_Pagename
        Get
            Return My.Resources.Sensors_Modbus_Pagename
        End Get
    End Property

    Public ReadOnly Property Sensors_PositioningDevice_Pagename As String Implements ILanguageStrings.Sensors_PositioningDevice_Pagename
        Get
            Return My.Resources.Sensors_PositioningDevice_Pagename
        End Get
    End Property

    Public ReadOnly Property Sensors_ThicknessGauges_Pagename As String Implements ILanguageStrings.Sensors_ThicknessGauges_Pagename
        Get
            Return My.Resources.Sensors_ThicknessGauges_Pagename
        End Get
    End Property

    Public ReadOnly Property Sensors_VirtualPorts_Pagename As String Implements ILanguageStrings.Sensors_VirtualPorts_Pagename
        Get
            Return My.Resources.Sensors_VirtualPorts_Pagename
        End Get
    End Property

    ''' <summary>
    ''' The Sensors_Label_* getters return fixed texts and take no reading or value, so any numbers
    ''' or sensor names shown next to them are added by the caller.
    ''' </summary>
    Public ReadOnly Property Sensors_Label_DuplicateAssignation As String Implements ILanguageStrings.Sensors_Label_DuplicateAssignation
        Get
            Return My.Resources.Sensors_Label_DuplicateAssignation
        End Get
    End Property

    ''' <summary>
    ''' Days and hours have separate keys. This class does no time arithmetic, so choosing the unit
    ''' for a given span is up to the caller.
    ''' </summary>
    Public ReadOnly Property Sensors_Label_SurfaceReferenceDays As String Implements ILanguageStrings.Sensors_Label_SurfaceReferenceDays
        Get
            Return My.Resources.Sensors_Label_SurfaceReferenceDays
        End Get
    End Property

    Public ReadOnly Property Sensors_Label_SurfaceReferenceHours As String Implements ILanguageStrings.Sensors_Label_SurfaceReferenceHours
        Get
            Return My.Resources.Sensors_Label_SurfaceReferenceHours
        End Get
    End Property

    ''' <summary>
    ''' NoBellOut, Null and SaturationInvalid are three distinct surface-reference texts. The
    ''' getters hold no condition, so the caller picks the one that fits.
    ''' </summary>
    Public ReadOnly Property Sensors_Label_SurfaceReferenceNoBellOut As String Implements ILanguageStrings.Sensors_Label_SurfaceReferenceNoBellOut
        Get
            Return My.Resources.Sensors_Label_SurfaceReferenceNoBellOut
        End Get
    End Property

    Public ReadOnly Property Sensors_Label_SurfaceReferenceNull As String Implements ILanguageStrings.Sensors_Label_SurfaceReferenceNull
        Get
            Return My.Resources.Sensors_Label_SurfaceReferenceNull
        End Get
    End Property

    Public ReadOnly Property Sensors_Label_SurfaceReferenceSaturationInvalid As String Implements ILanguageStrings.Sensors_Label_SurfaceReferenceSaturationInvalid
        Get
            Return My.Resources.Sensors_Label_SurfaceReferenceSaturationInvalid
        End Get
    End Property

    ''' <summary>
    ''' The menu title and the window entry are separate keys within the same Video menu group.
    ''' </summary>
    Public ReadOnly Property Video_Menu_Title As String Implements ILanguageStrings.Video_Menu_Title
        Get
            Return My.Resources.Video_Menu_Title
        End Get
    End Property

    Public ReadOnly Property Video_Menu_Window As String Implements ILanguageStrings.Video_Menu_Window
        Get
            Return My.Resources.Video_Menu_Window
        End Get
    End Property

    Public ReadOnly Property Video_SingleView_Pagename As String Implements ILanguageStrings.Video_SingleView_Pagename
        Get
            Return My.Resources.Video_SingleView_Pagename
        End Get
    End Property

    Public ReadOnly Property Video_MultiView_Pagename As String Implements ILanguageStrings.Video_MultiView_Pagename
        Get
            Return My.Resources.Video_MultiView_Pagename
        End Get
    End Property

    Public ReadOnly Property Video_Options_Pagename As String Implements ILanguageStrings.Video_Options_Pagename
        Get
            Return My.Resources.Video_Options_Pagename
        End Get
    End Property

    ''' <summary>
    ''' The Video_Label_* getters cover camera, driver, firmware and format texts. Each is a plain
    ''' lookup that checks no camera or driver state.
    ''' </summary>
    Public ReadOnly Property Video_Label_BlankCamera As String Implements ILanguageStrings.Video_Label_BlankCamera
        Get
            Return My.Resources.Video_Label_BlankCamera
        End Get
    End Property

    Public ReadOnly Property Video_Label_CurrentlyDisplayed As String Implements ILanguageStrings.Video_Label_CurrentlyDisplayed
        Get
            Return My.Resources.Video_Label_CurrentlyDisplayed
        End Get
    End Property

    Public ReadOnly Property Video_Label_DriverInvalid As String Implements ILanguageStrings.Video_Label_DriverInvalid
        Get
            Return My.Resources.Video_Label_DriverInvalid
        End Get
    End Property

    Public ReadOnly Property Video_Label_DriverNotDetected As String Implements ILanguageStrings.Video_Label_DriverNotDetected
        Get
            Return My.Resources.Video_Label_DriverNotDetected
        End Get
    End Property

    Public ReadOnly Property Video_Label_DriverOutdated As String Implements ILanguageStrings.Video_Label_DriverOutdated
        Get
            Return My.Resources.Video_Label_DriverOutdated
        End Get
    End Property

    ''' <summary>
    ''' Confirm, error and success texts for a firmware update are three keys, so the caller shows
    ''' the one that matches the outcome.
    ''' </summary>
    Public ReadOnly Property Video_Label_FirmwareUpdateConfirm As String Implements ILanguageStrings.Video_Label_FirmwareUpdateConfirm
        Get
            Return My.Resources.Video_Label_FirmwareUpdateConfirm
        End Get
    End Property

    Public ReadOnly Property Video_Label_FirmwareUpdateError As String Implements ILanguageStrings.Video_Label_FirmwareUpdateError
        Get
            Return My.Resources.Video_Label_FirmwareUpdateError
        End Get
    End Property

    Public ReadOnly Property Video_Label_FirmwareUpdateSuccess As String Implements ILanguageStrings.Video_Label_FirmwareUpdateSuccess
        Get
            Return My.Resources.Video_Label_FirmwareUpdateSuccess
        End Get
    End Property

    Public ReadOnly Property Video_Label_UnknownFormat As String Implements ILanguageStrings.Video_Label_UnknownFormat
        Get
            Return My.Resources.Video_Label_UnknownFormat
        End Get
    End Property

    ''' <summary>
    ''' This getter takes no argument, so no snapshot file name or path is part of the text it
    ''' returns.
    ''' </summary>
    Public ReadOnly Property Video_Message_SnapshotSaved As String Implements ILanguageStrings.Video_Message_SnapshotSaved
        Get
            Return My.Resources.Video_Message_SnapshotSaved
        End Get
    End Property
    ''' <summary>
    ''' Button_Delete and Button_Keep are captions without a module prefix. They are separate from
    ''' the Dialog_DeleteFilesAlso and Dialog_KeepFiles texts further down.
    ''' </summary>
    Public ReadOnly Property Button_Delete As String Implements ILanguageStrings.Button_Delete
        Get
            Return My.Resources.Button_Delete
        End Get
    End Property

    Public ReadOnly Property Button_Keep As String Implements ILanguageStrings.Button_Keep
        Get
            Return My.Resources.Button_Keep
        End Get
    End Property

    ''' <summary>
    ''' The Dialog_* getters from here on form a second dialog group placed after the Video texts.
    ''' They work exactly like the earlier Dialog_* getters; only their position in the class
    ''' differs.
    ''' </summary>
    Public ReadOnly Property Dialog_ChooseFolderForCopy As String Implements ILanguageStrings.Dialog_ChooseFolderForCopy
        Get
            Return My.Resources.Dialog_ChooseFolderForCopy
        End Get
    End Property

    Public ReadOnly Property Dialog_DeleteFilesAlso As String Implements ILanguageStrings.Dialog_DeleteFilesAlso
        Get
            Return My.Resources.Dialog_DeleteFilesAlso
        End Get
    End Property

    ''' <summary>
    ''' Only the text is returned here. No directory is looked up, so existence checks happen before
    ''' the caller asks for this message.
    ''' </summary>
    Public ReadOnly Property Dialog_DirectoryNotFound As String Implements ILanguageStrings.Dialog_DirectoryNotFound
        Get
            Return My.Resources.Dialog_DirectoryNotFound
        End Get
    End Property

    Public ReadOnly Property Dialog_ExplorerWarning As String Implements ILanguageStrings.Dialog_ExplorerWarning
        Get
            Return My.Resources.Dialog_ExplorerWarning
        End Get
    End Property

    Public ReadOnly Property Dialog_ExportItems As String Implements ILanguageStrings.Dialog_ExportItems
        Get
            Return My.Resources.Dialog_ExportItems
        End Get
    End Property

    ''' <summary>
    ''' As with Dialog_DirectoryNotFound, no file is examined. The getter returns only the message
    ''' text.
    ''' </summary>
    Public ReadOnly Property Dialog_FileAlreadyExists As String Implements ILanguageStrings.Dialog_FileAlreadyExists
        Get
            Return My.Resources.Dialog_FileAlreadyExists
        End Get
    End Property

    Public ReadOnly Property Dialog_FileDeleteWarning As String Implements ILanguageStrings.Dialog_FileDeleteWarning
        Get
            Return My.Resources.Dialog_FileDeleteWarning
        End Get
    End Property

    ''' <summary>
    ''' This key is separate from the Button_Keep caption above, so the dialog text and the button
    ''' can be worded differently.
    ''' </summary>
    Public ReadOnly Property Dialog_KeepFiles As String Implements ILanguageStrings.Dialog_KeepFiles
        Get
            Return My.Resources.Dialog_KeepFiles
        End Get
    End Property

    Public ReadOnly Property Dialog_NoNameDefined As String Implements ILanguageStrings.Dialog_NoNameDefined
        Get
            Return My.Resources.Dialog_NoNameDefined
        End Get
    End Property

    Public ReadOnly Property Dialog_RenameItem As String Implements ILanguageStrings.Dialog_RenameItem
        Get
            Return My.Resources.Dialog_RenameItem
        End Get
    End Property

    ''' <summary>
    ''' This key is distinct from Dialog_WishToContinueAnyway near the top of the class, and the two
    ''' can be reworded independently.
    ''' </summary>
    Public ReadOnly Property Dialog_WishToContinue As String Implements ILanguageStrings.Dialog_WishToContinue
        Get
            Return My.Resources.Dialog_WishToContinue
        End Get
    End Property

    ''' <summary>
    ''' OTHER_Empty is a resource lookup like the others, not a constant. Its text is whatever the
    ''' German or default resource holds.
    ''' </summary>
    Public ReadOnly Property OTHER_Empty As String Implements ILanguageStrings.OTHER_Empty
        Get
            Return My.Resources.OTHER_Empty
        End Get
    End Property

    ''' <summary>
    ''' Projects_Selection_Pagename and Projects_Files_Pagename are declared apart, with
    ''' Options_Presets_Pagename between them. Declaration order in this class has no effect on
    ''' behaviour.
    ''' </summary>
    Public ReadOnly Property Projects_Selection_Pagename As String Implements ILanguageStrings.Projects_Selection_Pagename
        Get
            Return My.Resources.Projects_Selection_Pagename
        End Get
    End Property

    ''' <summary>
    ''' This belongs with the Options_* page names above and reads its own key the same way.
    ''' </summary>
    Public ReadOnly Property Options_Presets_Pagename As String Implements ILanguageStrings.Options_Presets_Pagename
        Get
            Return My.Resources.Options_Presets_Pagename
        End Get
    End Property

    Public ReadOnly Property Projects_Files_Pagename As String Implements ILanguageStrings.Projects_Files_Pagename
        Get
            ' A new interface member needs a getter here and a key in the default resources, which
            ' is where the generated My.Resources property comes from. Without a German entry for
            ' that key, the default text is shown.
            Return My.Resources.Projects_Files_Pagename
        End Get
    End Property
End Class
