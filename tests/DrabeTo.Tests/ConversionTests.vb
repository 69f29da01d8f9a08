Imports DrabeTo

''' <summary>
''' A person's measures in either unit system (ConversionUtilities), as the employee page shows them.
''' </summary>
Public Class ConversionTests

    <Fact>
    Public Sub MeasuresConvertBetweenUnitSystems()
        ' The same person measured in both systems has the same body mass index.
        Dim kg = ConversionUtilities.LbToKgConverter(176.37)
        Dim cm = ConversionUtilities.InchToCmConverter(70.87)
        Assert.Equal(ConversionUtilities.BMI_Calculator(kg, cm), ConversionUtilities.BMI_Calculator_Imperial(176.37, 70.87), 1)
        Assert.Equal(80.0, ConversionUtilities.LbToKgConverter(ConversionUtilities.KgToLbConverter(80)), 2)
        Assert.Equal(6.0, ConversionUtilities.InchToFtConverter(ConversionUtilities.FtToInchConverter(6)), 6)
        Assert.Equal(182.88, ConversionUtilities.FtToCmConverter(6), 6)
    End Sub

    <Fact>
    Public Sub CelsiusIsKeptForCelsiusAndConvertedForFahrenheit()
        Assert.Equal(20.0, ConversionUtilities.CelsiusToOther(20, TemperatureUnit.C), 6)
        Assert.Equal(68.0, ConversionUtilities.CelsiusToOther(20, TemperatureUnit.F), 6)
    End Sub

End Class
