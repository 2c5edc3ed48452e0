Imports System.IO
Imports lib_3libbase
Imports lib_3enum10
Imports Xunit

' The configuration rules, StringParse, and the number and date conversions that the device jobs read through.
<Collection("UI")>
Public Class LibraryTests
    <Fact>
    Public Sub DeviceKeysComeFromDevicesThenModelDefaultsThenTypedDefaults()
        ' The Devices settings give Barcode1 an empty s.rx.suffix and give RecPtr an s.crlf of CR.
        ' The model-default file then gets TAB for s.rx.suffix in the VBAR0001 section.
        Dim dir = TestConfig.Use("Devices:Barcode1|s.rx.suffix=", "Devices:RecPtr|s.crlf=CR")
        TestConfig.SetKey(Path.Combine(dir, "3retdef.ini"), "VBAR0001", "s.rx.suffix", "TAB")
        Assert.Equal(clsRETINIconst.sgRETINI_INT_MULTIPLE_MONITOR, clsRETINI.sRETINIgetVariable("CustDisp", "Interface", True))
        Assert.Equal("CR", clsRETINI.sRETINIgetVariable("RecPtr", "s.crlf", True))
        ' With the last argument True, the empty Devices value falls through to the model default
        ' TAB. With False, the empty value itself comes back.
        Assert.Equal("TAB", clsRETINI.sRETINIgetVariable("Barcode1", "s.rx.suffix", True))
        Assert.Equal("", clsRETINI.sRETINIgetVariable("Barcode1", "s.rx.suffix", False))
        ' Keys set nowhere fall back by their prefix: b. gives False, l. gives 0, and an
        ' unprefixed key such as ShortName gives an empty string.
        Assert.Equal("False", clsRETINI.sRETINIgetVariable("Scale", "b.async.mode", True))
        Assert.Equal("0", clsRETINI.sRETINIgetVariable("Handheld", "z.com.port|l.baud", True))
        Assert.Equal("", clsRETINI.sRETINIgetVariable("Handheld", "ShortName", True))
    End Sub

    <Fact>
    Public Sub PreferencesAndFoldersFollowTheFile()
        Dim dir = TestConfig.Use("Preferences:TcpRecMon=True", "Preferences:TcpRecMonPort=9123")
        Assert.True(clsBaseINI.bINIsysGetPreference("TcpRecMon", False))
        ' The file's 9123 wins over the passed default of 9000, while an unset preference returns
        ' its passed default of False.
        Assert.Equal(9123, clsBaseINI.lINIsysGetPreference("TcpRecMonPort", 9000))
        Assert.False(clsBaseINI.bINIsysGetPreference("PinPadSkipVersionCheck", False))
        ' The Data folder lies under the folder that TestConfig.Use returned, and it holds the
        ' shipped 3barcode.txt.
        Assert.Equal(Path.Combine(dir, "Data"), clsBaseINI.sINIsysGetDirectory("Data"))
        Assert.True(File.Exists(Path.Combine(clsBaseINI.sINIsysGetDirectory("Data"), "3barcode.txt")))
    End Sub

    <Fact>
    Public Sub StringParseSplitsOneBasedAndReadsPastTheEndAsEmpty()
        ' Segments are one-based and split at the bar by default, so VISA is segment 1 and 12 is
        ' segment 3. A segment past the end reads as an empty string or 0 rather than failing.
        Dim p As New StringParse With {.sFullString = "VISA|%B4111^X?|12"}
        Assert.Equal("VISA", p.sGetSegment(1))
        Assert.Equal(12, p.lGetSegment(3))
        Assert.Equal("", p.sGetSegment(4))
        Assert.Equal(0, p.lGetSegment(9))
        ' The separator is changed before the new string is set, and the new string is then split
        ' at commas.
        p.sSeparator = ","
        p.sFullString = "D,Gift,G"
        Assert.Equal("G", p.sGetSegment(3))
    End Sub

    <Fact>
    Public Sub ConversionsNeverThrow()
        ' Each conversion returns a fallback on bad input instead of throwing: abc gives 0, the
        ' blanks around 42 are ignored, and an empty string gives False.
        Assert.Equal(0, clsBaseCOM.lCOMclng("abc"))
        Assert.Equal(42, clsBaseCOM.lCOMclng(" 42 "))
        Assert.Equal(1.25, clsBaseCOM.dCOMcdbl("1.25"))
        Assert.True(clsBaseCOM.bCOMcbool("True"))
        Assert.False(clsBaseCOM.bCOMcbool(""))
        Dim q = clsBaseDATE.qDATEparseUnknown("12/31/2012")
        Assert.True(clsBaseDATE.bDATEisDate(q))
        Assert.Equal(2012, clsBaseDATE.lDATEpartYear(q))
        ' Adding one day and taking the difference gives 1, and an unreadable date parses to a
        ' value that bDATEisDate rejects.
        Assert.Equal(1, clsBaseDATE.lDATEdiffDays(q, clsBaseDATE.qDATEaddDays(q, 1)))
        Assert.False(clsBaseDATE.bDATEisDate(clsBaseDATE.qDATEparseUnknown("xx")))
    End Sub
End Class
