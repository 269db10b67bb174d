''' <summary>The dates the charts write and read: day first, and text that does not fit read as nothing.</summary>
Public Class GenFunctionTests
    <Fact>
    Public Sub DatesWrittenAndReadDayFirst()
        Thread.CurrentThread.CurrentCulture = New CultureInfo("en-GB")
        Dim genFun As New GenFunction
        Assert.Equal("03/04/2026 02:05:00 PM", genFun.GetDateString(New Date(2026, 4, 3, 14, 5, 0), "dd/MM/yyyy hh:mm:ss tt"))
        Assert.Equal("03/04/2026", genFun.GetDateString(New Date(2026, 4, 3, 14, 5, 0).ToString(), "dd/MM/yyyy"))

        Dim value As Date
        genFun.ConvertToDate("03/04/2026 11:59:00 PM", value, "dd/MM/yyyy hh:mm:ss tt")
        Assert.Equal(New Date(2026, 4, 3, 23, 59, 0), value)
        genFun.ConvertToDate(New Date(2026, 5, 6, 8, 0, 0), value, "dd/MM/yyyy hh:mm:ss tt")
        genFun.ConvertToDate("", value, "dd/MM/yyyy")
        Assert.Equal(New Date(2026, 4, 3, 23, 59, 0), value)
    End Sub
End Class
