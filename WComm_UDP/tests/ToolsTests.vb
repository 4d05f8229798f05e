Imports System.IO
Imports System.Security.Cryptography
Imports System.Text
Imports WComm_UDP
Imports Xunit

Public Class ToolsTests
    <Fact>
    Public Sub FrameEncodingsPutTheLowByteFirst()
        Assert.Equal("0001", WComm_Tools._checkSum("FF01"))
        Assert.Equal("0A", WComm_Tools.bytToStr(10))
        Assert.Equal(&H12345678L, WComm_Tools.strToLng("78563412"))
        Assert.Equal(&H1234, WComm_Tools.strToInt("3412"))
        Assert.Equal(CByte(10), WComm_Tools.strToByt("A"))
        Assert.Equal("3412", WComm_Tools.intToStr4(&H1234))
        Assert.Equal("FFFF", WComm_Tools.intToStr4(-1))
        Assert.Equal("563412", WComm_Tools.numToHexString(&H123456, 3))
        Assert.Equal("78563412", WComm_Tools.lngToStr8(&H12345678))
        Assert.Equal("00000000", WComm_Tools.lngToStr8(DBNull.Value))
        Assert.Equal("1010", WComm_Tools.convDecToBin(10))
        Assert.Equal(New Byte() {65, 0}, WComm_Tools.ConvertStringToByteArray("A"))
        Assert.Equal(New Byte() {10, 11, 1}, WComm_Tools.ConvertStringToByteArrayHex("0A0B1"))
        Assert.Equal(258, WComm_Tools.ByteToLong(1, 2))
        Assert.Equal(10000L, WComm_Tools.msToTicks(1))
    End Sub

    <Fact>
    Public Sub ControllerDatesRoundTripAndWeekdaysAreNamed()
        Dim moment As New DateTime(DateTime.Now.Year, 12, 31, 23, 59, 58)
        Dim ymdh, ymdl, hmsh, hmsl As Byte
        WComm_Tools.msDateToWgDate(moment, ymdh, ymdl, hmsh, hmsl)
        Assert.Equal(moment, WComm_Tools.wgDateToMsDate(ymdh, ymdl, hmsh, hmsl))
        Assert.Equal("Sun", WComm_Tools.weekdayToChsName("0"))
        Assert.Equal("", WComm_Tools.weekdayToChsName("7"))
        WComm_Tools.CultureInfoStr = "zh-CN"
        Try
            Assert.Equal("六", WComm_Tools.weekdayToChsName("6"))
        Finally
            WComm_Tools.CultureInfoStr = ""
        End Try
    End Sub

    <Fact>
    Public Sub ChecksAtTheirEdges()
        Assert.True(WComm_Tools.checkValidCardnum(25565535))
        Assert.False(WComm_Tools.checkValidCardnum(25565536))
        Assert.False(WComm_Tools.checkValidCardnum(25600000))
        Assert.True(WComm_Tools.isValidWg26Card(25565535))
        Assert.False(WComm_Tools.isValidWg26Card(65536))
        Assert.False(WComm_Tools.isValidWg26Card(25600000))
        Assert.True(WComm_Tools.isIPAddress("192.168.1.1"))
        For Each ipstr As String In {"0.1.1.1", "1.1.1.255", "1.1.1", "1.1.1.256", "a.1.1.1", ""}
            Assert.False(WComm_Tools.isIPAddress(ipstr))
        Next
        Assert.Equal(61000, WComm_Tools.getValidIPPort("61000"))
        Assert.Equal(60000, WComm_Tools.getValidIPPort(""))
        Assert.Equal(60000, WComm_Tools.getValidIPPort("x"))
        Assert.Equal(1, WComm_Tools.GetDoorNumberBySN("15000"))
        Assert.Equal(2, WComm_Tools.GetDoorNumberBySN("39999"))
        Assert.Equal(4, WComm_Tools.GetDoorNumberBySN("65000"))
        Assert.Equal(38400L, WComm_Tools.GetBaudrateBySn("10999"))
        Assert.Equal(9600L, WComm_Tools.GetBaudrateBySn("11000"))
        Assert.Equal(38400L, WComm_Tools.GetBaudrateBySn("1027"))
    End Sub

    <Fact>
    Public Sub SettingsAndTextFiles()
        Assert.Equal("127.0.0.1", WComm_Tools.GetKeyVal("broadcastIP"))
        Assert.Equal("", WComm_Tools.GetKeyVal("none"))
        Dim path As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".txt")
        WComm_Tools.WriteTextFile(path, "a")
        WComm_Tools.WriteTextFile(path, "b")
        Assert.Equal("a" & Environment.NewLine & "b" & Environment.NewLine, WComm_Tools.ReadTextFile(path))
        Assert.Equal("", WComm_Tools.ReadTextFile(path & ".none"))
    End Sub

    <Fact>
    Public Sub SqlLiteralsForAccessAndSqlServer()
        Assert.Equal("NULL", WComm_Tools.PrepareStr(DBNull.Value))
        Assert.Equal("NULL", WComm_Tools.PrepareStr(" "))
        Assert.Equal("'O''Brien'", WComm_Tools.PrepareStr(" O'Brien "))
        Assert.Equal("#2012-5-6#", WComm_Tools.PrepareStr("2012-5-6", True))
        Assert.Equal("#2012-5-6#", WComm_Tools.PrepareStr("#2012-5-6#", True))
        Assert.Equal("#2012-05-06#", WComm_Tools.PrepareStr("2012-5-6", True, "yyyy-MM-dd"))
        WComm_Tools.isSqlServer = True
        Try
            Assert.Equal("'O''Brien'", WComm_Tools.PrepareStr("O'Brien"))
            Assert.Equal("'2012-05-06'", WComm_Tools.PrepareStr("2012-5-6", False, "yyyy-MM-dd"))
            Assert.Equal("CONVERT( datetime, '2012-5-6')", WComm_Tools.PrepareStr("2012-5-6", True))
            Assert.Equal("CONVERT( datetime, '2012-05-06')", WComm_Tools.PrepareStr("2012-5-6", True, "yyyy-MM-dd"))
        Finally
            WComm_Tools.isSqlServer = False
        End Try
        Assert.Equal("x", WComm_Tools.SetObjToStr(" x "))
        Assert.Equal("", WComm_Tools.SetObjToStr(DBNull.Value))
    End Sub

    <Fact>
    Public Sub StreamDecryptReadsHexDesText()
        Dim des As New DESCryptoServiceProvider()
        Dim encryptor As ICryptoTransform = des.CreateEncryptor(Encoding.ASCII.GetBytes("CHANGEME"), Encoding.ASCII.GetBytes("12345678"))
        Dim plain() As Byte = New UnicodeEncoding().GetBytes("门禁 Door 1")
        Dim cipher() As Byte = encryptor.TransformFinalBlock(plain, 0, plain.Length)
        Assert.Equal("门禁 Door 1", WComm_Tools.streamDecrypt(BitConverter.ToString(cipher).Replace("-", "")))
    End Sub
End Class
