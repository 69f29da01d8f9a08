Imports System.IO

''' <summary>
''' Names Config uses: where its file and the default folders are, the resource dictionaries and keys it
''' switches, and the XML element of each setting in the configuration file.
''' </summary>
Public Module ConfigConstants

#Region "Files and folders"
    ''' <summary>Folder of the configuration file (ends with a separator).</summary>
    Public ReadOnly DataDirectoryPath As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "DrabeTo") & Path.DirectorySeparatorChar
    ''' <summary>
    ''' Joined to DataDirectoryPath by plain concatenation, which works because that path already
    ''' ends with a separator. Config's presets place DefaultProject.xml in the same folder the same
    ''' way.
    ''' </summary>
    Public Const ConfigurationFileName As String = "Configuration.xml"
    ''' <summary>Folder of the projects when none is set (ends with a separator).</summary>
    Public ReadOnly DefaultProjectRootPath As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "DrabeTo") & Path.DirectorySeparatorChar
    ''' <summary>
    ''' A relative folder name, not a full path, that ends with a separator so a file name can be
    ''' appended directly. It is ReadOnly rather than Const because Path.DirectorySeparatorChar is a
    ''' shared field, not a constant expression, so it cannot appear in a Const initializer.
    ''' </summary>
    Public ReadOnly LogExportDirectoryName As String = "Logs" & Path.DirectorySeparatorChar
#End Region

#Region "Resource dictionaries and keys"
    ''' <summary>Every language dictionary's path contains this one (the English dictionary), so the old one is found and replaced.</summary>
    Public Const LanguageStringsPath As String = "LanguageStrings.xaml"
    ''' <summary>
    ''' Each translation has its own folder but keeps the file name LanguageStrings.xaml. Its path
    ''' therefore contains LanguageStringsPath, so the loaded dictionary can be found by that text
    ''' whichever language is active. A new language needs a path that ends the same way.
    ''' </summary>
    Public Const FR_LanguageStringsPath As String = "Languages/fr/LanguageStrings.xaml"
    Public Const ES_LanguageStringsPath As String = "Languages/es/LanguageStrings.xaml"
    Public Const DE_LanguageStringsPath As String = "Languages/de/LanguageStrings.xaml"
    Public Const NO_LanguageStringsPath As String = "Languages/no/LanguageStrings.xaml"
    ''' <summary>Every theme dictionary's path contains this one, so the old theme is found and replaced.</summary>
    Public Const ColorThemePath As String = "ColorTheme.xaml"
    ''' <summary>
    ''' Like the language paths, each theme keeps the file name ColorTheme.xaml in its own folder,
    ''' so every theme path contains ColorThemePath.
    ''' </summary>
    Public Const BlueThemePath As String = "Themes/Blue/ColorTheme.xaml"
    Public Const GreenThemePath As String = "Themes/Green/ColorTheme.xaml"
    Public Const RedThemePath As String = "Themes/Red/ColorTheme.xaml"
    ''' <summary>
    ''' This path does not contain ColorThemePath, so a search for that text does not match this
    ''' dictionary.
    ''' </summary>
    Public Const ComplementaryColorPath As String = "Themes/ComplementaryColors.xaml"

    ''' <summary>
    ''' Resource keys are matched by exact, case-sensitive string, so each one must equal the x:Key
    ''' used in the dictionaries where it is looked up.
    ''' </summary>
    Public Const Unit_Depth_ResourceKey As String = "Unit_Depth"
    Public Const Unit_Speed_ResourceKey As String = "Unit_Speed"
    Public Const Unit_Temperature_ResourceKey As String = "Unit_Temperature"
    Public Const MclrA1ColorKey As String = "MclrA1Color"
    Public Const MclrA1CLightColorKey As String = "MclrA1CLightColor"
    Public Const MclrA2ColorKey As String = "MclrA2Color"
    Public Const MclrB1ColorKey As String = "MclrB1Color"
    Public Const MclrB2ColorKey As String = "MclrB2Color"
    Public Const MclrC1ColorKey As String = "MclrC1Color"
    Public Const MclrC2ColorKey As String = "MclrC2Color"
#End Region

#Region "Defaults"
    Public Const Dive_Post_Name As String = "Dive"
    Public Const DefaultPlanningCircuitName As String = "Default"
#End Region

#Region "Configuration file"
    ''' <summary>Root element SaveConfiguration writes.</summary>
    Public Const RefNodeTag As String = "Configuration"
    ''' <summary>What LoadConfiguration selects from the document element: the element itself, where the settings are written.</summary>
    Public Const ConfigNode As String = "."
    ''' <summary>
    ''' From here on, each string is the name of an XML element in the configuration file. Element
    ''' names are case-sensitive, and a file written earlier keeps the old names. Renaming a string
    ''' here therefore makes a lookup by the new name miss the setting saved under the old one.
    ''' </summary>
    Public Const RootPathNode As String = "RootPath"
    Public Const LogExportPathNode As String = "LogExportPath"
    Public Const NameTag As String = "Name"
    Public Const SystemIdTag As String = "SystemId"
    Public Const DateFormatTag As String = "DateFormat"
    Public Const TimeFormatTag As String = "TimeFormat"
    Public Const NameFormatTag As String = "NameFormat"
    Public Const LanguageNode As String = "Language"
    Public Const ThemeNode As String = "Theme"
    Public Const FullScreenTag As String = "FullScreen"
    Public Const MenuTabsTag As String = "MenuTabs"
    Public Const SnapshotTimeTag As String = "SnapshotTime"
    Public Const SnapshotOverlayXTag As String = "SnapshotOverlayX"
    Public Const SnapshotOverlayYTag As String = "SnapshotOverlayY"
    Public Const SnapshotOverlayFontSizeTag As String = "SnapshotOverlayFontSize"
    Public Const MultiShapeNode As String = "MultiShape"
    ''' <summary>
    ''' The four numbered serials are four separate elements, not a repeated list, so a fifth one
    ''' needs a new constant.
    ''' </summary>
    Public Const MultiSerial1Tag As String = "MultiSerial1"
    Public Const MultiSerial2Tag As String = "MultiSerial2"
    Public Const MultiSerial3Tag As String = "MultiSerial3"
    Public Const MultiSerial4Tag As String = "MultiSerial4"
    Public Const SingleSerialTag As String = "SingleSerial"
    Public Const DepthUnitNode As String = "DepthUnit"
    Public Const TemperatureUnitNode As String = "TemperatureUnit"
    Public Const PressureUnitNode As String = "PressureUnit"
    Public Const BartoMSWconverterTag As String = "BartoMSWconverter"
    Public Const BartoFSWconverterTag As String = "BartoFSWconverter"
    ''' <summary>
    ''' These follow the same pattern, with one element per numbered address: WaterDMAddress1 to 4
    ''' and ChamberDMAddress1 to 2.
    ''' </summary>
    Public Const WaterDMAddress1Tag As String = "WaterDMAddress1"
    Public Const WaterDMAddress2Tag As String = "WaterDMAddress2"
    Public Const WaterDMAddress3Tag As String = "WaterDMAddress3"
    Public Const WaterDMAddress4Tag As String = "WaterDMAddress4"
    Public Const ChamberDMAddress1Tag As String = "ChamberDMAddress1"
    Public Const ChamberDMAddress2Tag As String = "ChamberDMAddress2"
    Public Const DivingBellInDmAddressTag As String = "DivingBellInDmAddress"
    Public Const DivingBellOutDmAddress1Tag As String = "DivingBellOutDmAddress1"
    Public Const DivingBellOutDmAddress2Tag As String = "DivingBellOutDmAddress2"
    Public Const DiveNoTag As String = "DiveNo"
    Public Const DivePrefixTag As String = "DivePrefix"
    Public Const EnableSaturationTag As String = "EnableSaturation"
    ''' <summary>
    ''' Each of the four events comes as a pair, a Node name and a ThresholdTag name, which differ
    ''' only by the Threshold suffix.
    ''' </summary>
    Public Const DiveStartedNode As String = "DiveStarted"
    Public Const DiveStartedThresholdTag As String = "DiveStartedThreshold"
    Public Const BottomReachedNode As String = "BottomReached"
    Public Const BottomReachedThresholdTag As String = "BottomReachedThreshold"
    Public Const BottomLeftNode As String = "BottomLeft"
    Public Const BottomLeftThresholdTag As String = "BottomLeftThreshold"
    Public Const SurfaceReachedNode As String = "SurfaceReached"
    Public Const SurfaceReachedThresholdTag As String = "SurfaceReachedThreshold"
    ''' <summary>
    ''' From here, most settings come as a value name and a matching name ending in Active, such as
    ''' NoDLimitTimeout and NoDLimitTimeoutActive.
    ''' </summary>
    Public Const StepNotifyTimerActiveTag As String = "StepNotifyTimerActive"
    Public Const StepNotifyTimerThresholdTag As String = "StepNotifyTimerThreshold"
    Public Const NotifyDepthLevelReachedTag As String = "NotifyDepthLevelReached"
    Public Const NotifyDecoStepReachedTag As String = "NotifyDecoStepReached"
    Public Const NoDLimitTimeoutTag As String = "NoDLimitTimeout"
    Public Const NoDLimitTimeoutActiveTag As String = "NoDLimitTimeoutActive"
    Public Const DepthLimit_BarTag As String = "DepthLimit_Bar"
    Public Const DepthLimitActiveTag As String = "DepthLimitActive"
    Public Const BottomTimeLimitTag As String = "BottomTimeLimit"
    Public Const BottomTimeLimitActiveTag As String = "BottomTimeLimitActive"
    Public Const PlannedTimeLimitTimeoutTag As String = "PlannedTimeLimitTimeout"
    Public Const PlannedTimeLimitTimeoutActiveTag As String = "PlannedTimeLimitTimeoutActive"
    Public Const BailoutTimerThresholdTag As String = "BailoutTimerThreshold"
    Public Const BailoutTimerActiveTag As String = "BailoutTimerActive"
    Public Const AutoGenerateDiveLogTag As String = "AutoGenerateDiveLog"
    Public Const SkipValidationTag As String = "SkipValidation"
    Public Const ReferenceMarkWarningTag As String = "ReferenceMarkWarning"
    Public Const AudioAlarmsTag As String = "AudioAlarms"
    Public Const DiverToolbarTag As String = "DiverToolbar"
    Public Const CommentToolbarTag As String = "CommentToolbar"
    Public Const DiverToolbarFontSizeTag As String = "DiverToolbarFontSize"
    Public Const CommentToolbarFontSizeTag As String = "CommentToolbarFontSize"
    ''' <summary>
    ''' Only the identifiers of these two start with a lower-case n; the element names themselves
    ''' start with a capital N.
    ''' </summary>
    Public Const newProjectConfigurationNode As String = "NewProjectConfiguration"
    Public Const newPlanningSettingsNode As String = "NewPlanningSettings"
    Public Const PlanningOverwriteWithLastTag As String = "PlanningOverwriteWithLast"
    Public Const ServerActivationTag As String = "ServerActivation"
    Public Const PortTag As String = "Port"
    Public Const ServerUsernameTag As String = "ServerUsername"
    Public Const ServerPasswordTag As String = "ServerPassword"
    Public Const NASNode As String = "NAS"
    Public Const SerialKeyNode As String = "SerialKey"
    ''' <summary>
    ''' The element text is Defaultplanning with a lower-case p. XML names are case-sensitive, so an
    ''' element written as DefaultPlanning would not match it.
    ''' </summary>
    Public Const DefaultplanningNode As String = "Defaultplanning"
    ''' <summary>
    ''' PlanningTemplatesNode and PlanningTemplateNode differ only by the trailing s, so swapping
    ''' them reads or writes a different element.
    ''' </summary>
    Public Const PlanningTemplatesNode As String = "PlanningTemplates"
    Public Const PlanningTemplateNode As String = "PlanningTemplate"
#End Region

End Module
