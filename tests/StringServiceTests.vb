Imports Xunit
Imports Zalnomex.Common.Enums
Imports Zalnomex.Common.Services

''' <summary>
''' Checks that TextToDataType turns dd.MM.yyyy text into a Date under the GermanDate rule, yields
''' Nothing for empty or ISO-formatted text, and returns the text unchanged under All.
''' </summary>
Public Class StringServiceTests
    <Fact>
    Public Sub TextToDataTypeParsesGermanDatesAndPassesTextUnderAll()
        Assert.Equal(New Date(2024, 3, 31), StringService.TextToDataType("31.03.2024", InputValidationRule.GermanDate))
        Assert.Null(StringService.TextToDataType("", InputValidationRule.GermanDate))
        Assert.Null(StringService.TextToDataType("2024-03-31", InputValidationRule.GermanDate))
        Assert.Equal("31.03.2024", StringService.TextToDataType("31.03.2024", InputValidationRule.All))
    End Sub
End Class
