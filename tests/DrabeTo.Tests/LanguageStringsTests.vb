Imports DrabeTo

''' <summary>
''' The texts of the program in each language Config switches to (ILanguageStrings providers over My.Resources).
''' </summary>
Public Class LanguageStringsTests

    <Fact>
    Public Sub EveryLanguageGivesEveryText()
        Dim providers As ILanguageStrings() = {New LanguageStrings, New LanguageStringsFR, New LanguageStringsES, New LanguageStringsDE, New LanguageStringsNO}
        For Each p In providers
            For Each prop In GetType(ILanguageStrings).GetProperties()
                Dim text = CStr(prop.GetValue(p))
                Assert.False(String.IsNullOrWhiteSpace(text), $"{p.GetType().Name}.{prop.Name}")
            Next
        Next
    End Sub

End Class
