Option Strict Off
Option Explicit On
Imports System.Security.Cryptography
Imports System.IO
Imports System.Text
Imports System.Xml

''' <summary>
''' Shared helpers for the controller protocol and storage: numbers to and from little-endian hex
''' text, date packing into controller bytes, config lookup, SQL literal text, serial-number rules
''' and card and IP checks.
''' </summary>
<System.Runtime.InteropServices.ComVisible(False)> Public Class WComm_Tools
    ''' <summary>
    ''' An empty value makes weekdayToChsName return English abbreviations; any other value selects
    ''' the Chinese names.
    ''' </summary>
    Public Shared CultureInfoStr As String = ""
    ''' <summary>
    ''' Chooses the SQL Server or the Access literal syntax in PrepareStr.
    ''' </summary>
    Public Shared isSqlServer As Boolean = False
    Public Shared KaoqinStartNo As Long
    Public Shared KaoqinEndNo As Long
    Public Shared SingleDoorStartNo As Long
    Public Shared SingleDoorEndNo As Long
    Public Shared TwoDoorStartNo As Long
    Public Shared TwoDoorEndNo As Long
    Public Shared FourDoorStartNo As Long
    Public Shared FourDoorEndNo As Long
    ''' <summary>
    ''' GetKeyVal looks for this file in the current working directory, not the application folder.
    ''' </summary>
    Public Const customConfigureFileName As String = "iCCardCust.config"

    Public Shared Function bytToStr(ByVal valA As Byte) As String
        ' Hex gives uppercase digits with no leading zero, so padding keeps every byte two
        ' characters wide; 10 becomes "0A".
        bytToStr = Hex(valA).PadLeft(2, "0")
    End Function

    Public Shared Function weekdayToChsName(ByVal dayStr As String) As String
        weekdayToChsName = ""
        Try
            Dim dayIndex As Integer
            ' The text is parsed as hex by implicit conversion (Option Strict Off); "3" becomes
            ' &H03, which is 3, giving "Wed". Text that is not hex throws, the empty Catch
            ' swallows it, and the result stays "".
            dayIndex = "&H0" + dayStr
            If CultureInfoStr = "" Then
                Select Case dayIndex
                    Case 0
                        weekdayToChsName = "Sun"
                    Case 1
                        weekdayToChsName = "Mon"
                    Case 2
                        weekdayToChsName = "Tue"
                    Case 3
                        weekdayToChsName = "Wed"
                    Case 4
                        weekdayToChsName = "Thu"
                    Case 5
                        weekdayToChsName = "Fri"
                    Case 6
                        weekdayToChsName = "Sat"
                    Case Else
                        weekdayToChsName = ""
                End Select
            Else
                Select Case dayIndex
                    Case 0
                        weekdayToChsName = "日"
                    Case 1
                        weekdayToChsName = "一"
                    Case 2
                        weekdayToChsName = "二"
                    Case 3
                        weekdayToChsName = "三"
                    Case 4
                        weekdayToChsName = "四"
                    Case 5
                        weekdayToChsName = "五"
                    Case 6
                        weekdayToChsName = "六"
                    Case Else
                        weekdayToChsName = ""
                End Select
            End If
        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Adds each two-character hex pair as one byte, counting pairs that are not hex as 0. The sum
    ''' is returned as four hex characters, low byte first: "0102FF" sums 1+2+255=258=&amp;H0102 and
    ''' returns "0201".
    ''' </summary>
    Public Shared Function _checkSum(ByVal valString As String) As String
        Dim idx, tmpsum As Integer
        tmpsum = 0
        For idx = 0 To valString.Length - 1 Step 2
            tmpsum += IIf(IsNumeric("&H" + Mid(valString, 1 + idx, 2)), Val("&H" + Mid(valString, 1 + idx, 2)), 0)
        Next idx
        ' Keeping the sum within 16 bits ensures it fits in four hex digits.
        tmpsum = tmpsum Mod 65536
        Dim retVal As String = Hex(tmpsum)
        retVal = retVal.PadLeft(4, "0")
        Return Mid(retVal, 3, 2) + Mid(retVal, 1, 2)
    End Function
    ''' <summary>
    ''' Reads up to four bytes of hex given low byte first. Right padding treats missing high bytes
    ''' as zero, so "78563412" gives &amp;H12345678 and "34" gives &amp;H34.
    ''' </summary>
    Public Shared Function strToLng(ByVal strVal As String) As Long
        Dim retVal As Long = 0
        Try
            Dim tmpStrVal As String = strVal.PadRight(8, "0")
            retVal = CLng("&H" + Mid(tmpStrVal, 7, 2) + Mid(tmpStrVal, 5, 2) + Mid(tmpStrVal, 3, 2) + Mid(tmpStrVal, 1, 2))
        Catch ex As Exception
            ' Rethrows so the caller sees any parse failure instead of a zero.
            Throw ex
        End Try
        Return retVal
    End Function

    ''' <summary>
    ''' Two bytes, low byte first, parsed through implicit string conversion: "3412" becomes
    ''' &amp;H1234, which is 4660.
    ''' </summary>
    Public Shared Function strToInt(ByVal strVal As String) As Integer
        Dim tmpStrVal As String = strVal.PadRight(4, "0")
        strToInt = "&H" + Mid(tmpStrVal, 3, 2) + Mid(tmpStrVal, 1, 2)
    End Function
    ''' <summary>
    ''' Left padding makes a single digit parse as a whole byte ("A" gives 10); only the first two
    ''' characters are used.
    ''' </summary>
    Public Shared Function strToByt(ByVal strVal As String) As Byte
        Dim tmpStrVal As String = strVal.PadLeft(2, "0")
        strToByt = "&H" + Mid(tmpStrVal, 1, 2)
    End Function
    ''' <summary>
    ''' Masking to 16 bits makes negatives wrap (-1 gives "FFFF"). The pairs are then swapped, so
    ''' 4660 ("1234") becomes "3412".
    ''' </summary>
    Public Shared Function intToStr4(ByVal ival As Integer) As String
        Dim tmpVal As String = Hex(ival And &HFFFF&).PadLeft(4, "0")
        intToStr4 = Mid(tmpVal, 3, 2) + Mid(tmpVal, 1, 2)
    End Function
    ''' <summary>
    ''' Pads to 16 hex digits and takes pairs from the right end, so the output is bytLength bytes,
    ''' low byte first. For num=258 and bytLength=2, "...0102" gives "02" then "01", which is
    ''' "0201". Above 8 bytes, Mid gets a start below 1 and throws, and the Catch returns the 8
    ''' bytes already built.
    ''' </summary>
    Public Shared Function numToHexString(ByVal num As Long, Optional ByVal bytLength As Integer = 1) As String
        Dim i As Integer
        Dim retStr As String = ""
        Dim tmpVal As String = ""
        Try
            tmpVal = Hex(num).PadLeft(16, "0")
            For i = 0 To bytLength - 1
                retStr += Mid(tmpVal, 16 - (i * 2 + 1), 2)
            Next
        Catch ex As Exception
        End Try
        Return retStr
    End Function
    Public Shared Function lngToStr8(ByVal ival As Object) As String
        Dim tmpVal As String
        ' DBNull or non-numeric input is encoded as four zero bytes.
        If Not (IsDBNull(ival)) AndAlso IsNumeric(ival) Then
            ' Masking to 32 bits wraps negatives. The pairs are emitted low byte first, so
            ' 305419896 (&H12345678) becomes "78563412".
            tmpVal = Hex(ival And &HFFFFFFFFL).PadLeft(8, "0")
        Else
            tmpVal = Hex(0).PadLeft(8, "0")
        End If
        Return Mid(tmpVal, 7, 2) + Mid(tmpVal, 5, 2) + Mid(tmpVal, 3, 2) + Mid(tmpVal, 1, 2)
    End Function

    ''' <summary>
    ''' A .NET tick is 100 ns, so 1 ms is 10,000 ticks; 5 ms gives 50000.
    ''' </summary>
    Public Shared Function msToTicks(ByVal ms As Long) As Long
        msToTicks = ms * 1000 * 10
    End Function

    '将10进制数字转换成2进制字符串
    Public Shared Function convDecToBin(ByVal curNumber As Long, Optional ByVal size As Integer = 64) As String
        Dim num As Long
        Dim retStr As String = ""
        Try
            ' Tests bit positions from size down to 0 and subtracts each set bit. Zeros are
            ' appended only after the first 1, so the result starts at the highest set bit. For 5:
            ' position 2 gives "1" and leaves 1, position 1 gives "0", position 0 gives "1", so
            ' the result is "101". An input of 0 returns "".
            For num = size To 0 Step -1
                If Int(CDbl(curNumber) / 2 ^ num) = 1 Then
                    retStr = retStr + "1"
                    curNumber = curNumber - 2 ^ CDbl(num)
                Else
                    If retStr <> "" Then
                        retStr = retStr + "0"
                    End If
                End If
            Next
        Catch ex As Exception

        Finally
            ' Finally assigns whatever was built, even if an exception stops the loop.
            convDecToBin = retStr
        End Try
    End Function

    '根据传入的文件中的key值取配置文件中的信息
    Public Shared Function GetKeyVal(ByVal key As String) As String
        ' Reloads the config file on every call and returns the value of an <add> element under
        ' configuration/appSettings whose key matches. If several match, the last one wins; a
        ' missing file, missing attribute or parse error returns "".
        Dim retStr As String
        Dim Values As New XmlDocument()
        Dim valueFileName As String = customConfigureFileName
        retStr = ""
        Try
            valueFileName = CurDir() + "\" + valueFileName
            ' Dir returns a file name only when the file exists, so a nonzero length means the
            ' file is present.
            If Len(Dir(valueFileName)) > 0 Then
                Dim node As XmlNode
                Values.Load(valueFileName)
                For Each node In Values.Item("configuration").Item("appSettings")
                    If node.Name = "add" Then
                        If node.Attributes.GetNamedItem("key").Value = key Then retStr = node.Attributes.GetNamedItem("value").Value
                    End If
                Next
            End If
        Catch ex As Exception

        Finally
            GetKeyVal = retStr
        End Try
    End Function

    ''' <summary>
    ''' Maps decimal serial ranges to a door count. 23456 gives 2 and 55000 gives 1; non-numeric
    ''' text or a value outside every range, such as 70000, keeps the default 4.
    ''' </summary>
    Public Shared Function GetDoorNumberBySN(ByVal productSN As String) As Integer
        Dim doorNumer As Integer = 4
        If IsNumeric(productSN) Then
            Dim val As Long = CLng(productSN)
            If (val >= 10000 AndAlso val <= 19999) OrElse (val >= 50000 AndAlso val <= 59999) Then
                doorNumer = 1
            End If
            If (val >= 20000 AndAlso val <= 29999) OrElse (val >= 30000 AndAlso val <= 39999) Then
                doorNumer = 2
            End If
            If (val >= 40000 AndAlso val <= 49999) OrElse (val >= 60000 AndAlso val <= 64999) Then
                doorNumer = 4
            End If
        End If
        Return doorNumer
    End Function

    ''' <summary>
    ''' Text of four characters or fewer is read as a 16-bit little-endian hex value; longer text is
    ''' read as decimal. "1027" gives &amp;H2710, which is 10000, so 38400. "12000" gives 9600.
    ''' Longer text that passes the hex test but holds A–F makes CLng throw, and the default 9600 is
    ''' kept.
    ''' </summary>
    Public Shared Function GetBaudrateBySn(ByVal productSN As String) As Long
        Dim baudrate As Long = 9600
        Try
            If IsNumeric("&H" + productSN) Then
                Dim val As Long
                If productSN.Length <= 4 Then
                    val = CLng("&H" + Mid(productSN, 3, 2) + Mid(productSN, 1, 2))
                Else
                    val = CLng(productSN)
                End If
                If (val >= 10000 AndAlso val < 11000) Then
                    baudrate = 38400
                End If
                If (val >= 20000 AndAlso val < 21000) Then
                    baudrate = 38400
                End If
                If (val >= 30000 AndAlso val < 31000) Then
                    baudrate = 38400
                End If
                If (val >= 40000 AndAlso val < 41000) Then
                    baudrate = 38400
                End If
            End If
        Catch ex As Exception

        End Try
        GetBaudrateBySn = baudrate
    End Function

    Public Shared Function SetObjToStr(ByVal valA As Object) As String
        If Not IsDBNull(valA) Then
            ' Trim converts the object to text implicitly before trimming.
            SetObjToStr = Trim(valA)
        Else
            SetObjToStr = ""
        End If
    End Function

    ''' <summary>
    ''' Builds literal SQL text. DBNull, Nothing and blank text all become the unquoted word NULL.
    ''' Date mode wraps the value in CONVERT(datetime, '...') for SQL Server or #...# for Access. A
    ''' non-empty dateFormat requires obj to convert to Date, and it formats the value as a date on
    ''' SQL Server even when bDate is False.
    ''' </summary>
    Public Shared Function PrepareStr(ByVal obj As Object, Optional ByVal bDate As Boolean = False, Optional ByVal dateFormat As String = "") As String
        '空值判断
        If IsDBNull(obj) Then
            Return "NULL"
        End If
        If IsNothing(obj) Then
            Return "NULL"
        End If
        ' Converts any object to String with VB rules before the blank test, so numbers pass
        ' through as their text.
        Dim str = CType(obj, String)
        If str.Trim = "" Then
            Return "NULL"
        End If

        If bDate = True Then
            If isSqlServer Then
                If dateFormat = "" Then
                    PrepareStr = "CONVERT( datetime, '" & str.Trim.Replace("'", "''") & "')"  'SQL Server
                Else
                    PrepareStr = "CONVERT( datetime, '" & Format(CType(obj, Date), dateFormat) & "')"  'SQL Server
                End If
            Else
                If dateFormat = "" Then
                    ' Removing # keeps the value from ending the Access date delimiters early.
                    PrepareStr = "#" & str.Trim.Replace("#", "") & "#"   'Acess
                Else
                    PrepareStr = "#" & Format(CType(obj, Date), dateFormat) & "#"   'Acess
                End If
            End If
        Else
            If isSqlServer Then  'SQL Server
                If dateFormat = "" Then
                    ' Doubling single quotes keeps the text inside the literal; "O'Neil" becomes
                    ' 'O''Neil'.
                    str = CType(str, String).Replace("'", "''")
                    PrepareStr = "'" & str.Trim & "'"
                Else
                    PrepareStr = "'" & Format(CType(obj, Date), dateFormat) & "'"
                End If
            Else   'Access
                str = CType(str, String).Replace("'", "''")
                PrepareStr = "'" & str.Trim & "'"
            End If
        End If
    End Function

    Public Shared Function ReadTextFile(ByVal path As String) As String
        Dim retStr As String = ""
        Try
            ' Any open or read error leaves the result as "".
            Dim sr As StreamReader = New StreamReader(path)
            retStr = sr.ReadToEnd()
            sr.Close()
        Catch ex As Exception
        End Try
        Return retStr
    End Function

    Public Shared Sub WriteTextFile(ByVal path As String, ByVal value As String)
        Try
            ' True opens the file in append mode and creates it if absent; each call adds value
            ' plus a line break, and errors are swallowed.
            Dim sw As StreamWriter = New StreamWriter(path, True)
            sw.WriteLine(value)
            sw.Close()
        Catch ex As Exception
        End Try
    End Sub

    '将系统日期转换成控制器所支持的4个字节的形式
    Public Shared Function msDateToWgDate(ByVal msDate As Date, ByRef YMDH As Byte, ByRef YMDL As Byte, Optional ByRef HMSH As Byte = 0, Optional ByRef HMSL As Byte = 0) As Long
        ' Packs the date into four bytes returned through ByRef: YMDH is the two-digit year
        ' shifted left once plus month bit 3, YMDL is the low three month bits shifted left five
        ' plus the day, HMSH is the hour shifted left three plus the top minute bits, and HMSL is
        ' the low minute bits shifted left five plus seconds/2. For year 23, month 12, day 25,
        ' 13:45:30 this gives 47, 153, 109, 175. The Long return value is never set.
        Try
            YMDH = (Year(msDate) Mod 100) * 2 + Int(Month(msDate) / 8)
            YMDL = (Month(msDate) Mod 8) * 32 + Day(msDate)
            HMSH = Hour(msDate) * 8 + Int(Minute(msDate) / 8)
            HMSL = (Minute(msDate) Mod 8) * 32 + Int(Second(msDate) / 2)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    '将控制器的时间转换为操作系统时间
    Public Shared Function wgDateToMsDate(ByVal YMDH, ByVal YMDL, Optional ByVal HMSH = 0, Optional ByVal HMSL = 0) As Date
        Dim curYear
        Dim curMonth, curDate, curHour, curMin, curSec As Long
        Dim tsDateStr As String
        Try
            curYear = Year(Now())
            ' Masking off bit 7 leaves the packed year and month bit, and halving drops the month
            ' bit.
            curMonth = Int((YMDH And &H7F) / 2)
            If curYear Mod 100 > 60 And curMonth < 60 Then curMonth = curMonth + 60
            If curYear < 2000 Then curYear = 2000
            ' Rounds the current year down to its century so that the two-digit year can be added;
            ' 2023 becomes 2000.
            curYear = Int(curYear / 100) * 100
            tsDateStr = Trim(Str(curMonth + curYear)) + "-"
            ' Reverses the packing: 47, 153, 109, 175 gives month 1*8+4=12, day 25, hour 13,
            ' minute 5*8+5=45 and second 15*2=30.
            curMonth = (YMDH Mod 2) * 8 + Int(YMDL / 32)
            tsDateStr = tsDateStr + Trim(Str(curMonth)) + "-"
            curDate = YMDL Mod 32
            tsDateStr = tsDateStr + Trim(Str(curDate)) + " "

            curHour = Int(HMSH / 8)
            tsDateStr = tsDateStr + Trim(Str(curHour)) + ":"

            curMin = (HMSH Mod 8) * 8 + Int(HMSL / 32)
            tsDateStr = tsDateStr + Trim(Str(curMin)) + ":"

            curSec = (HMSL Mod 32) * 2
            ' Seconds are stored halved, and a YMDH above 128 adds back one second.
            If YMDH > 128 Then
                curSec = curSec + 1
            End If
            tsDateStr = tsDateStr + Trim(Str(curSec))
            ' Field combinations that are not real dates, such as day 31 of month 2, fail IsDate
            ' and fall back to the fixed default.
            If Not (IsDate(tsDateStr)) Then tsDateStr = "2000-1-1 0:0:0"
        Catch ex As Exception
            tsDateStr = "2000-1-1 0:0:0"
            Throw ex
        End Try
        wgDateToMsDate = CDate(tsDateStr)
    End Function

    '将字符串(包括中文)转换为ASCII码 (unicode)
    Public Shared Function ConvertStringToByteArray(ByVal s As String) As Byte()
        ' Produces UTF-16 little-endian bytes, two per character; "A" gives 65, 0.
        Dim ue As UnicodeEncoding = New UnicodeEncoding()
        Return ue.GetBytes(s)
    End Function
    '以16进制的形式将字符串转换为16进制的ASCII码部分
    Public Shared Function ConvertStringToByteArrayHex(ByVal s As String) As Byte()
        ' Each two hex characters become one byte. With odd length, the last character is parsed
        ' alone, so "0A1" gives {10, 1]. Empty input throws.
        If s.Length > 0 Then
            ' An upper bound of Int((length-1)/2) gives one element per started pair: length 3 and
            ' length 4 both give bound 1, which is two bytes.
            Dim tmpA(Int((s.Length - 1) / 2)) As Byte
            Try
                Dim i As Integer
                For i = 0 To s.Length - 1 Step 2
                    tmpA(Int(i / 2)) = Val("&H" + Mid(s, i + 1, 2))
                Next
                ConvertStringToByteArrayHex = tmpA
            Catch ex As Exception
                Throw ex
            End Try
        Else
            Throw New ApplicationException("Error in s")
        End If
    End Function
    Public Shared Function streamDecrypt(ByVal strEncryptedText As String) As String
        '声名变量
        Dim fsOut As FileStream
        Dim fsIn As FileStream
        Dim cryStream As CryptoStream
        Dim desProvider As DESCryptoServiceProvider
        Dim encrypt As ICryptoTransform
        Dim strFileName As String = "EncryptedFile.txt" '临时文件
        Dim bytVal As Byte()
        Dim ascEncode As ASCIIEncoding

        Dim e As StreamReader
        Dim vReadStr As String
        Dim i As Integer

        ' The fixed 101-byte buffer holds at most 202 hex characters of input; longer input throws
        ' on indexing.
        bytVal = New Byte(100) {}
        vReadStr = ""
        '读取加密文件
        '将字符串转成数组
        Dim ResultA() As Byte
        ResultA = ConvertStringToByteArray(strEncryptedText)
        Try
            For i = 0 To Len(strEncryptedText) - 1 Step 2
                bytVal(i / 2) = CByte("&h" & strEncryptedText.Substring(i, 2))
            Next
            ' The decoded bytes go to a temporary file in the current directory, which is then
            ' reopened for the CryptoStream.
            fsOut = New FileStream(strFileName, FileMode.Create)
            ' Writes only the decoded length, not the whole buffer.
            fsOut.Write(bytVal, 0, Len(strEncryptedText) / 2)
            fsOut.Close()
            '	//DES解密密钥：
            ascEncode = New ASCIIEncoding()
            '  	//创建文件流
            fsIn = New FileStream(strFileName, FileMode.Open, FileAccess.Read)
            desProvider = New DESCryptoServiceProvider()
            encrypt = desProvider.CreateDecryptor(ascEncode.GetBytes("CHANGEME"), ascEncode.GetBytes("12345678"))
            '   //创建CRST对象
            cryStream = New CryptoStream(fsIn, encrypt, CryptoStreamMode.Read)
            '  //读出解密数据
            e = New StreamReader(cryStream, New UnicodeEncoding())
            vReadStr = e.ReadToEnd()
            cryStream.Close()
            ' The temporary file is deleted only when decryption succeeds.
            Kill(strFileName)
            streamDecrypt = vReadStr
        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the output file if an error struck before its own Close; closing an already
            ' closed FileStream has no effect.
            If (Not fsOut Is Nothing) Then
                fsOut.Close()
                fsOut = Nothing
            End If
        End Try
    End Function

    Public Shared Function ByteToLong(ByVal HiByte, ByVal LowByte) As Integer
        Try
            ' The 256& literal forces Long arithmetic before narrowing to Integer; &H12 and &H34
            ' give 4660.
            ByteToLong = HiByte * 256& + LowByte
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Public Shared Function checkValidCardnum(ByVal cardno As Long) As Boolean
        ' Treats the decimal card number as a facility part above five low digits: the low five
        ' digits must be at most 65535 and the upper part below 256. 25565535 passes, 25665535 and
        ' 12365536 fail.
        checkValidCardnum = (cardno Mod 100000&) <= &HFFFF& And Int(cardno / 100000) < 256
    End Function
    '判断IP地址是否符合基本的标准
    Public Shared Function isIPAddress(ByVal ipstr As String) As Boolean
        Dim retVal As Boolean = False
        Try
            If ipstr <> "" Then
                Dim strSplit As String() = ipstr.Split(".")
                If strSplit.Length = 4 Then '首先判断IP地址是否是四段的数组部分
                    Dim i As Integer
                    Dim curNum As Integer
                    For i = 0 To 3      '检查四段的内容是否都是数字部分
                        If Not IsNumeric(strSplit(i)) Then
                            Exit Function
                        Else
                            curNum = CInt(CLng(strSplit(i)))
                            If curNum < 0 OrElse curNum > 255 Then
                                Exit Function
                            End If
                        End If
                    Next
                    If CLng(strSplit(0)) = 0 Then Exit Function      'IP地址第一段不能为零
                    If CLng(strSplit(3)) = 255 Then Exit Function      'IP地址第四段不能为255
                    retVal = True
                End If
            End If
        Catch ex As Exception

        Finally
            ' Finally also runs on each Exit Function path, so every early exit returns False.
            isIPAddress = retVal
        End Try
    End Function

    Public Shared Function isValidWg26Card(ByVal cardNo As Long) As Boolean
        ' Same rule as checkValidCardnum: 25600000 and above, or low five digits above 65535, are
        ' rejected.
        If cardNo Mod 100000 > 65535 OrElse cardNo >= 256 * 100000 Then
            Return False
        End If
        Return True
    End Function

    Public Shared Function getValidIPPort(ByVal valA As String) As Integer
        Try
            If valA <> "" Then
                ' Any text CInt accepts is returned unchanged, with no port range applied; empty
                ' text or text that fails conversion gives COMM_UDP_PORT.
                getValidIPPort = CInt(valA)
            Else
                getValidIPPort = COMM_UDP_PORT
            End If
        Catch ex As Exception
            getValidIPPort = COMM_UDP_PORT
        End Try
    End Function
End Class
