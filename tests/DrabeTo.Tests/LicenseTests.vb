Imports System.Reflection
Imports DrabeTo
Imports LicenseLibrary

''' <summary>
''' Licences in the program, from the unlicensed state: a key entered on the options menu's licence
''' page, and the checks the program calls.
''' </summary>
Public Class LicenseTests

    ''' <summary>
    ''' Config's constructor installs WPF resources, which Mono does not have: the settings are made
    ''' without it and given the English strings the constructor would give them.
    ''' </summary>
    Private Shared Sub UseSettings()
        If A.AppState.GetAPP_Settings Is Nothing Then A.AppState.Settings = CType(Runtime.Serialization.FormatterServices.GetUninitializedObject(GetType(Config)), Config)
        If A.AppState.GetAPP_Settings.Strings Is Nothing Then GetType(Config).GetField("_strings", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(A.AppState.GetAPP_Settings, New LanguageStrings)
    End Sub

    <Fact>
    Public Sub AMalformedKeyEnteredOnTheLicencePageIsRefusedAndStoredNowhere()
        UseSettings()
        LicenseModule.LM_LoadLicenses(New String() {})
        Dim page As New OptionsPage_License_ViewModel(Nothing)

        page.NewKey = "NOT-A-KEY-0000"
        Assert.Empty(page.NewLicense.ActiveOptions)
        page.AddLicenseCommand.Execute(Nothing)

        Assert.Equal(A.AppState.GetAPP_Settings.Strings.Dialog_LicenseModule_KeyInvalid, page.Message)
        Assert.NotEmpty(page.Message)
        Assert.Empty(LicenseModule.LM_StoredLicenses)
        page.UpdatePage()
        Assert.Empty(page.Licenses)
    End Sub

    <Fact>
    Public Sub WithoutAValidKeyEveryFamilyAndSensorCheckAnswersLocked()
        UseSettings()
        LicenseModule.LM_LoadLicenses(New String() {"AAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAA"})

        For Each p In GetType(LicenseModule).GetProperties().Where(Function(x) x.Name.StartsWith("LM_Unlocked_"))
            Assert.False(CBool(p.GetValue(Nothing)), p.Name)
        Next
        Assert.True(New SensorsPage_Modbus_ViewModel(Nothing).PageIsLocked)
    End Sub

End Class
