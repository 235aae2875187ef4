''' <summary>
''' Drives a card reader through the sdtapi.dll and WltRS.dll exports. MySub_OpenDevice_HX opens the
''' port held in mdlPublic.main_intDivePortID. MySub_ReadManID_HX finds, selects and reads a card,
''' parses a fixed-offset text record into the shared mainManID_ variables with help from
''' ReturnNational and FilterStr, and, when main_blnReadPhoto is set, has GetBmp turn a saved photo
''' file into a bitmap. MySub_CloseDevice_HX releases the port. Opening must come first, because
''' every call uses the same port number, and a failed base-message read closes the port so it must
''' be reopened. Every routine traps errors with On Error and returns its default value instead of
''' throwing.
''' </summary>
Friend Module mdlReaderHX
    Private Declare Function SDT_ResetSAM Lib "sdtapi.dll" (ByVal iPort As Short, ByVal iState As Short) As Short
    Private Declare Function SDT_GetSAMStatus Lib "sdtapi.dll" (ByVal iPort As Short, ByVal iState As Short) As Short
    Private Declare Function SDT_GetSAMID Lib "sdtapi.dll" (ByVal iPort As Short, ByRef OutData As Byte, ByVal iState As Short) As Short
    Private Declare Function SDT_GetSAMIDToStr Lib "sdtapi.dll" (ByVal iPort As Short, ByVal OutData As String, ByVal iState As Short) As Short
    Private Declare Function SDT_SetMaxRFByte Lib "sdtapi.dll" (ByVal iPort As Short, ByVal ByteI As Byte, ByVal iState As Short) As Short
    Private Declare Function SDT_StartFindIDCard Lib "sdtapi.dll" (ByVal iPort As Short, ByRef OutData As Byte, ByVal iState As Short) As Short
    Private Declare Function SDT_SelectIDCard Lib "sdtapi.dll" (ByVal iPort As Short, ByRef OutData As Byte, ByVal iState As Short) As Short
    Private Declare Function SDT_ReadBaseMsg Lib "sdtapi.dll" (ByVal iPort As Short, ByRef CHMsg As Byte, ByRef CHMsgLen As Integer, ByRef PHMSg As Byte, ByRef PHMsgLen As Integer, ByVal iState As Short) As Short
    Private Declare Function SDT_ReadMngInfo Lib "sdtapi.dll" (ByVal iPort As Short, ByRef pucSNDN As Byte, ByVal iState As Short) As Short
    Private Declare Function SDT_ReadNewAppMsg Lib "sdtapi.dll" (ByVal iPort As Short, ByRef FPMsg As Byte, ByRef FPMsgLen As Short, ByVal iState As Short) As Short
    Private Declare Function SDT_OpenPort Lib "sdtapi.dll" (ByVal iPort As Short) As Short
    Private Declare Function SDT_ClosePort Lib "sdtapi.dll" (ByVal iPort As Short) As Short
    Private Declare Function SDT_GetCOMBaud Lib "sdtapi.dll" (ByVal iPort As Short, ByRef Baud As Integer) As Short
    Private Declare Function SDT_SetCOMBaud Lib "sdtapi.dll" (ByVal iPort As Short, ByVal BaudCur As Integer, ByVal BaudSet As Integer) As Short

    Private Declare Function GetBmp Lib "WltRS.dll" (ByVal file_name As String, ByVal Port As Short) As Short
    Private Declare Sub CopyMemory Lib "kernel32" Alias "RtlMoveMemory" (ByRef Destination As Byte, ByRef Source As Byte, ByVal Length As Integer)
    Private Declare Function GetTickCount Lib "kernel32" () As Integer

    ''' <summary>
    ''' Returns "1" only when the port opens and SDT_SetMaxRFByte returns 144. It returns an empty
    ''' string when SDT_OpenPort returns anything but 144, a fixed message when the RF byte setting
    ''' fails, and the error text when a runtime error is trapped, so callers must test for "1"
    ''' rather than for an empty result.
    ''' </summary>
    Public Function MySub_OpenDevice_HX() As String
        On Error GoTo L0
        MySub_OpenDevice_HX = ""
        Dim intPortID As Integer = mdlPublic.main_intDivePortID
        Dim intRet As Short

        intRet = SDT_OpenPort(CShort(intPortID))
        If Not intRet = 144 Then Exit Function
        Threading.Thread.Sleep(50)
        intRet = SDT_SetMaxRFByte(CShort(intPortID), &HFA, 1)
        ' The port stays open on this path; only MySub_CloseDevice_HX or a failed base-message
        ' read in MySub_ReadManID_HX closes it.
        If Not intRet = 144 Then
            Return "设置适配器最大通信字节数失败"
        End If
        Return "1"
L0:
        MySub_OpenDevice_HX = Err.Description
        Err.Clear()
        Exit Function
    End Function

    ''' <summary>
    ''' Returns True once SDT_ClosePort has been called, whatever that call returns; False comes
    ''' back only when a runtime error is trapped.
    ''' </summary>
    Public Function MySub_CloseDevice_HX() As Boolean
        On Error GoTo L0
        MySub_CloseDevice_HX = False

        Dim intPortID As Integer = mdlPublic.main_intDivePortID
        SDT_ClosePort(CShort(intPortID))
        Return True
L0:
        Err.Clear()
        Exit Function
    End Function

    ''' <summary>
    ''' Returns True once the text fields are parsed into the mainManID_ globals; the photo step
    ''' that follows can fail without changing the result, leaving p_imgPhoto untouched. Returns
    ''' False when no card is found, when the base-message read fails, or on any trapped error such
    ''' as a missing BaseInfo.txt or a birth date CDate cannot parse.
    ''' </summary>
    Public Function MySub_ReadManID_HX(ByRef p_imgPhoto As System.Drawing.Image) As Boolean
        On Error GoTo L0
        MySub_ReadManID_HX = False

        Dim intFileID As Integer

        Dim intPortID As Integer = mdlPublic.main_intDivePortID

        '寻卡
        Dim bytData, bytData2 As Byte()
        ReDim bytData(16)
        ReDim bytData2(16)
        Dim intRet As Short
        Dim sText As String
        ' CHMsgTmp(256) gives 257 bytes; the record offsets parsed below reach byte 219 at most.
        Dim CHMsgTmp(256) As Byte
        Dim intCHMsgLen As Integer
        Dim intPHMsgLen As Integer
        Dim PHMsgTmp(1024) As Byte
        Dim Utf8Data() As Byte
        Dim sText1 As String = ""
        sText1 = Space(255)
        intRet = SDT_StartFindIDCard(CType(intPortID, Short), bytData(0), 1)
        ' Any result other than 159 from the find call ends the read with False before the card is
        ' selected.
        If Not (intRet = 159) Then
            Exit Function
        End If

        '选卡
        intRet = SDT_SelectIDCard(CType(intPortID, Short), bytData2(0), 1)

        ' The select result in intRet is overwritten without being tested, so whether the read
        ' goes on is decided by SDT_ReadBaseMsg below.
        Threading.Thread.Sleep(50)
        '读取身份证文字信息及图片信息

        '读取所有信息
        intRet = SDT_ReadBaseMsg(CType(intPortID, Short), CHMsgTmp(0), intCHMsgLen, PHMsgTmp(0), intPHMsgLen, 1)
        ' &H90 is 144, the same value MySub_OpenDevice_HX tests for. On any other result the port
        ' is closed, so a later read needs MySub_OpenDevice_HX to be called again.
        If intRet <> &H90 Then
            '读头像失败，头肯定又问题
            Threading.Thread.Sleep(100)
            SDT_ClosePort(intPortID)
            Exit Function
        End If

        '从文件中读取并设置文字信息
        Dim sFileName As String = main_strAppPath & "BaseInfo.txt"
        ' The text bytes are taken from BaseInfo.txt, overwriting what SDT_ReadBaseMsg put into
        ' CHMsgTmp; FileGet fills up to the array's 257 bytes. If the file is missing, FileOpen
        ' raises an error and the function returns False.
        intFileID = FreeFile()
        FileOpen(intFileID, sFileName, OpenMode.Binary, OpenAccess.Read)
        FileGet(intFileID, CHMsgTmp, -1, False, False)   '文字信息，以BaseInfo.txt格式保存在设备上
        FileClose(intFileID)
        Dim sValue As String
        sFileName = main_strAppPath & "Picture.wlt"
        intFileID = FreeFile()
        FileOpen(intFileID, sFileName, OpenMode.Binary, OpenAccess.Write)
        ' The whole 1025-byte PHMsgTmp buffer is written, not just intPHMsgLen bytes. GetBmp later
        ' reads this file.
        FilePut(intFileID, PHMsgTmp, -1, False)
        FileClose(intFileID)

        Dim p As Integer = 0
        ReDim Utf8Data(30)

        '姓名
        CopyMemory(Utf8Data(0), CHMsgTmp(0), 30)
        ' The buffer has 31 bytes (upper bound 30) but only 30 are copied, so Unicode decoding
        ' yields 15 characters plus a replacement character for the odd trailing byte. That
        ' character and the null padding are stripped next.
        mainManID_strName = System.Text.Encoding.Unicode.GetString(Utf8Data)
        mainManID_strName = mainManID_strName.Replace("�", "")
        mainManID_strName = mainManID_strName.Replace(Chr(0), "")
        p = 30
        ReDim Utf8Data(2)
        '性别 0为未知,1为男,2为女,9为未说明
        CopyMemory(Utf8Data(0), CHMsgTmp(p), 1)
        ' 49 and 50 are the character codes of the digits 1 and 2 named in the comment above; any
        ' other code, including 0 and 9, leaves the sex empty.
        If Utf8Data(0) = 49 Then
            mainManID_strSex = "男"
        ElseIf Utf8Data(0) = 50 Then
            mainManID_strSex = "女"
        Else
            mainManID_strSex = ""
        End If
        '民族
        p = 31
        ReDim Utf8Data(4)
        CopyMemory(Utf8Data(0), CHMsgTmp(p), 4)
        ' Bytes 31 to 34 of the record hold the nation code; ReturnNational turns it into a name.
        mainManID_strNation = ReturnNational(Utf8Data)
        p = 36
        '生日
        ReDim Utf8Data(16)
        CopyMemory(Utf8Data(0), CHMsgTmp(p), 16)
        sText1 = System.Text.Encoding.Unicode.GetString(Utf8Data)
        ' The 17-byte buffer decodes to eight characters in YYYYMMDD order plus a replacement
        ' character; for 19800115 the slices give 1980-01-15 for CDate. A value CDate cannot parse
        ' raises an error, and the whole read returns False.
        mainManID_datBorth = CDate(Mid(sText1, 1, 4) & "-" & Mid(sText1, 5, 2) & "-" & Mid(sText1, 7, 2))
        p = 52
        '地址
        ReDim Utf8Data(70)
        CopyMemory(Utf8Data(0), CHMsgTmp(p), 70)
        ' The address spans bytes 52 to 121, 35 characters, and is cleaned the same way as the
        ' name.
        mainManID_strAddress = System.Text.Encoding.Unicode.GetString(Utf8Data)
        mainManID_strAddress = mainManID_strAddress.Replace("�", "")
        mainManID_strAddress = mainManID_strAddress.Replace(Chr(0), "")
        p = 122
        '身份证号码
        ReDim Utf8Data(36)
        CopyMemory(Utf8Data(0), CHMsgTmp(p), 36)
        sText = System.Text.Encoding.Unicode.GetString(Utf8Data)
        ' When the first character's Asc value is negative, the decoded text is also trimmed;
        ' otherwise it is kept as decoded. Both paths then drop replacement and null characters,
        ' so an 18-character number from the 36 bytes comes through intact.
        If Len(Trim(sText)) > 0 AndAlso Asc(Mid(sText, 1, 1)) < 0 Then   '这里用1，是因为测试时返回的身份证号码始终是 番号开头的字符串
            sText = Trim(System.Text.Encoding.Unicode.GetString(Utf8Data))
        End If
        mainManID_strManID = sText
        mainManID_strManID = mainManID_strManID.Replace("�", "")
        mainManID_strManID = mainManID_strManID.Replace(Chr(0), "")
        p = 158
        '发证机关
        ReDim Utf8Data(30)
        CopyMemory(Utf8Data(0), CHMsgTmp(p), 30)
        ' Bytes 158 to 187 hold the issuing authority, which is cleaned like the name.
        mainManID_strIDRuler = System.Text.Encoding.Unicode.GetString(Utf8Data)
        mainManID_strIDRuler = mainManID_strIDRuler.Replace("�", "")
        mainManID_strIDRuler = mainManID_strIDRuler.Replace(Chr(0), "")
        p = 188
        '有效期限
        ReDim Utf8Data(32)
        CopyMemory(Utf8Data(0), CHMsgTmp(p), 32)
        sText1 = System.Text.Encoding.Unicode.GetString(Utf8Data)
        sText1 = sText1.Replace("�", "")
        sText1 = sText1.Replace(Chr(0), "")
        ' FilterStr removes whitespace and nulls, so the start date always comes from the first
        ' eight remaining characters; for 2008010120120101 the start becomes 2008-01-01.
        sText1 = FilterStr(sText1)      '有效期限的内容是 20080101--20120101 中间使用-隔开 
        mainManID_strStart = Left(sText1, 4) & "-" & Mid(sText1, 5, 2) & "-" & Mid(sText1, 7, 2)
        ' A string shorter than 16 characters is treated as open-ended and gets the end date
        ' 3000-12-31; with fewer than eight characters the Right call fails and the read returns
        ' False. With 16 characters the end is built from characters 9 to 12, 13 to 14 and the
        ' last two, so 2008010120120101 yields 2012-01-01.
        If Len(sText1) < 16 Then                    '如果是长期，没有中间部分，只有起始值
            sValue = Right(sText1, Len(sText1) - 8)
            mainManID_strEnd = "3000-12-31"
        Else
            mainManID_strEnd = Mid(sText1, 9, 4) & "-" & Mid(sText1, 13, 2) & "-" & Right(sText1, 2)
        End If

        ' Success is fixed here, before the photo step, so photo problems never turn the result
        ' into False.
        MySub_ReadManID_HX = True
        '显示图片
        If main_blnReadPhoto = True Then
            ' GetBmp receives 1 for port numbers 1 to 16 and 2 for any other port; only a return
            ' of 1 leads to Picture.bmp being loaded into p_imgPhoto.
            If intPortID > 0 And intPortID < 17 Then
                intRet = GetBmp(main_strAppPath & "Picture.wlt", 1)
            Else
                intRet = GetBmp(main_strAppPath & "Picture.wlt", 2)
            End If

            If intRet = 1 Then
                p_imgPhoto = DisplayPhotoImgFromFile(main_strAppPath & "Picture.bmp")
            End If
        End If
        ' Only BaseInfo.txt is deleted, and only on this path; Picture.wlt stays in
        ' main_strAppPath, and any early exit or trapped error leaves BaseInfo.txt in place.
        DeleteTempFile(main_strAppPath & "BaseInfo.txt")
        Exit Function
L0:
        Err.Clear()
        Exit Function

    End Function
    ''' <summary>
    ''' Turns the 4-byte nation code into a Chinese name by comparing TmpData(1) through TmpData(4)
    ''' against 56 fixed byte patterns. An array with fewer than five elements triggers the error
    ''' trap and yields an empty string.
    ''' </summary>
    Friend Function ReturnNational(ByRef TmpData() As Byte) As String
        On Error GoTo L0
        ReturnNational = ""
        If TmpData(1) = &H30 And TmpData(2) = &H0 And TmpData(3) = &H31 And TmpData(4) = &H0 Then
            Return "汉族"
        ElseIf TmpData(1) = &H30 And TmpData(2) = &H0 And TmpData(3) = &H32 And TmpData(4) = &H0 Then
            Return "蒙族"
        ElseIf TmpData(1) = &H30 And TmpData(2) = &H0 And TmpData(3) = &H33 And TmpData(4) = &H0 Then
            Return "回族"
        ElseIf TmpData(1) = &H30 And TmpData(2) = &H0 And TmpData(3) = &H34 And TmpData(4) = &H0 Then
            Return "藏族"
        ElseIf TmpData(1) = &H30 And TmpData(2) = &H0 And TmpData(3) = &H35 And TmpData(4) = &H0 Then
            Return "维吾尔族"
        ElseIf TmpData(1) = &H30 And TmpData(2) = &H0 And TmpData(3) = &H36 And TmpData(4) = &H0 Then
            Return "苗族"
        ElseIf TmpData(1) = &H30 And TmpData(2) = &H0 And TmpData(3) = &H37 And TmpData(4) = &H0 Then
            Return "彝族"
        ElseIf TmpData(1) = &H30 And TmpData(2) = &H0 And TmpData(3) = &H38 And TmpData(4) = &H0 Then
            Return "壮族"
        ElseIf TmpData(1) = &H30 And TmpData(2) = &H0 And TmpData(3) = &H39 And TmpData(4) = &H0 Then
            Return "布依族"
        ElseIf TmpData(1) = &H31 And TmpData(2) = &H0 And TmpData(3) = &H30 And TmpData(4) = &H0 Then
            Return "朝鲜族"
        ElseIf TmpData(1) = &H31 And TmpData(2) = &H0 And TmpData(3) = &H31 And TmpData(4) = &H0 Then
            Return "满族"
        ElseIf TmpData(1) = &H31 And TmpData(2) = &H0 And TmpData(3) = &H32 And TmpData(4) = &H0 Then
            Return "侗族"
        ElseIf TmpData(1) = &H31 And TmpData(2) = &H0 And TmpData(3) = &H33 And TmpData(4) = &H0 Then
            Return "瑶族"
        ElseIf TmpData(1) = &H31 And TmpData(2) = &H0 And TmpData(3) = &H34 And TmpData(4) = &H0 Then
            Return "白族"
        ElseIf TmpData(1) = &H31 And TmpData(2) = &H0 And TmpData(3) = &H35 And TmpData(4) = &H0 Then
            Return "土家族"
        ElseIf TmpData(1) = &H31 And TmpData(2) = &H0 And TmpData(3) = &H36 And TmpData(4) = &H0 Then
            Return "哈尼族"
        ElseIf TmpData(1) = &H31 And TmpData(2) = &H0 And TmpData(3) = &H37 And TmpData(4) = &H0 Then
            Return "哈萨克族"
        ElseIf TmpData(1) = &H31 And TmpData(2) = &H0 And TmpData(3) = &H38 And TmpData(4) = &H0 Then
            Return "傣族"
        ElseIf TmpData(1) = &H31 And TmpData(2) = &H0 And TmpData(3) = &H39 And TmpData(4) = &H0 Then
            Return "黎族"
        ElseIf TmpData(1) = &H32 And TmpData(2) = &H0 And TmpData(3) = &H30 And TmpData(4) = &H0 Then
            Return "傈僳族"
        ElseIf TmpData(1) = &H32 And TmpData(2) = &H0 And TmpData(3) = &H31 And TmpData(4) = &H0 Then
            Return "佤族"
        ElseIf TmpData(1) = &H32 And TmpData(2) = &H0 And TmpData(3) = &H32 And TmpData(4) = &H0 Then
            Return "畲族"
        ElseIf TmpData(1) = &H32 And TmpData(2) = &H0 And TmpData(3) = &H33 And TmpData(4) = &H0 Then
            Return "高山族"
        ElseIf TmpData(1) = &H32 And TmpData(2) = &H0 And TmpData(3) = &H34 And TmpData(4) = &H0 Then
            Return "拉祜族"
        ElseIf TmpData(1) = &H32 And TmpData(2) = &H0 And TmpData(3) = &H35 And TmpData(4) = &H0 Then
            Return "水族"
        ElseIf TmpData(1) = &H32 And TmpData(2) = &H0 And TmpData(3) = &H36 And TmpData(4) = &H0 Then
            Return "东乡族"
        ElseIf TmpData(1) = &H32 And TmpData(2) = &H0 And TmpData(3) = &H37 And TmpData(4) = &H0 Then
            Return "纳西族"
        ElseIf TmpData(1) = &H32 And TmpData(2) = &H0 And TmpData(3) = &H38 And TmpData(4) = &H0 Then
            Return "景颇族"
        ElseIf TmpData(1) = &H32 And TmpData(2) = &H0 And TmpData(3) = &H39 And TmpData(4) = &H0 Then
            Return "柯尔克孜族"
        ElseIf TmpData(1) = &H33 And TmpData(2) = &H0 And TmpData(3) = &H30 And TmpData(4) = &H0 Then
            Return "土族"
        ElseIf TmpData(1) = &H33 And TmpData(2) = &H0 And TmpData(3) = &H31 And TmpData(4) = &H0 Then
            Return "达斡尔族"
        ElseIf TmpData(1) = &H33 And TmpData(2) = &H0 And TmpData(3) = &H32 And TmpData(4) = &H0 Then
            Return "仫佬族"
        ElseIf TmpData(1) = &H33 And TmpData(2) = &H0 And TmpData(3) = &H33 And TmpData(4) = &H0 Then
            Return "羌族"
        ElseIf TmpData(1) = &H33 And TmpData(2) = &H0 And TmpData(3) = &H34 And TmpData(4) = &H0 Then
            Return "布朗族"
        ElseIf TmpData(1) = &H33 And TmpData(2) = &H0 And TmpData(3) = &H35 And TmpData(4) = &H0 Then
            Return "撒拉族"
        ElseIf TmpData(1) = &H33 And TmpData(2) = &H0 And TmpData(3) = &H36 And TmpData(4) = &H0 Then
            Return "毛南族"
        ElseIf TmpData(1) = &H33 And TmpData(2) = &H0 And TmpData(3) = &H37 And TmpData(4) = &H0 Then
            Return "仡佬族"
        ElseIf TmpData(1) = &H33 And TmpData(2) = &H0 And TmpData(3) = &H38 And TmpData(4) = &H0 Then
            Return "锡伯族"
        ElseIf TmpData(1) = &H33 And TmpData(2) = &H0 And TmpData(3) = &H39 And TmpData(4) = &H0 Then
            Return "阿昌族"
        ElseIf TmpData(1) = &H34 And TmpData(2) = &H0 And TmpData(3) = &H30 And TmpData(4) = &H0 Then
            Return "普米族"
        ElseIf TmpData(1) = &H34 And TmpData(2) = &H0 And TmpData(3) = &H31 And TmpData(4) = &H0 Then
            Return "塔吉克族"
        ElseIf TmpData(1) = &H34 And TmpData(2) = &H0 And TmpData(3) = &H32 And TmpData(4) = &H0 Then
            Return "怒族"
        ElseIf TmpData(1) = &H34 And TmpData(2) = &H0 And TmpData(3) = &H33 And TmpData(4) = &H0 Then
            Return "乌孜别克族"
        ElseIf TmpData(1) = &H34 And TmpData(2) = &H0 And TmpData(3) = &H34 And TmpData(4) = &H0 Then
            Return "俄罗斯族"
        ElseIf TmpData(1) = &H34 And TmpData(2) = &H0 And TmpData(3) = &H35 And TmpData(4) = &H0 Then
            Return "鄂温克族"
        ElseIf TmpData(1) = &H34 And TmpData(2) = &H0 And TmpData(3) = &H36 And TmpData(4) = &H0 Then
            Return "德昂族"
        ElseIf TmpData(1) = &H34 And TmpData(2) = &H0 And TmpData(3) = &H37 And TmpData(4) = &H0 Then
            Return "保安族"
        ElseIf TmpData(1) = &H34 And TmpData(2) = &H0 And TmpData(3) = &H38 And TmpData(4) = &H0 Then
            Return "裕固族"
        ElseIf TmpData(1) = &H34 And TmpData(2) = &H0 And TmpData(3) = &H39 And TmpData(4) = &H0 Then
            Return "京族"
        ElseIf TmpData(1) = &H35 And TmpData(2) = &H0 And TmpData(3) = &H30 And TmpData(4) = &H0 Then
            Return "塔塔尔族"
        ElseIf TmpData(1) = &H35 And TmpData(2) = &H0 And TmpData(3) = &H31 And TmpData(4) = &H0 Then
            Return "独龙族"
        ElseIf TmpData(1) = &H35 And TmpData(2) = &H0 And TmpData(3) = &H32 And TmpData(4) = &H0 Then
            Return "鄂伦春族"
        ElseIf TmpData(1) = &H35 And TmpData(2) = &H0 And TmpData(3) = &H33 And TmpData(4) = &H0 Then
            Return "赫哲族"
        ElseIf TmpData(1) = &H35 And TmpData(2) = &H0 And TmpData(3) = &H34 And TmpData(4) = &H0 Then
            Return "门巴族"
        ElseIf TmpData(1) = &H35 And TmpData(2) = &H0 And TmpData(3) = &H35 And TmpData(4) = &H0 Then
            Return "珞巴族"
        ElseIf TmpData(1) = &H35 And TmpData(2) = &H0 And TmpData(3) = &H36 And TmpData(4) = &H0 Then
            Return "基诺族"
        Else
            ' When no pattern matches, the whole array is decoded as UTF-16 and widened with
            ' StrConv, so an unknown code still reaches mainManID_strNation as text rather than a
            ' name.
            Return StrConv(System.Text.Encoding.Unicode.GetString(TmpData), vbWide)
        End If
L0:
        Err.Clear()
        Exit Function
    End Function
    ''' <summary>
    ''' Rebuilds the string one character at a time, dropping tab, carriage return, line feed,
    ''' space, null and one more Asc code, and re-creating every other character with Chr. The
    ''' length is held in a Short, so a string over 32767 characters triggers the error trap, which
    ''' returns whatever has been built so far.
    ''' </summary>
    Private Function FilterStr(ByRef str_Src As String) As String
        On Error GoTo L0
        Dim shtAscX, shtLen, i As Short
        FilterStr = ""
        shtLen = CType(Len(str_Src), Short)
        For i = 1 To shtLen
            shtAscX = CType(Asc(Mid(str_Src, i, 1)), Short)
            If shtAscX = &H9 Or shtAscX = &HD Or shtAscX = &HA Or shtAscX = &H20 Or shtAscX = &H0 Or shtAscX = -24159 Then

            Else
                FilterStr = FilterStr & Chr(shtAscX)
            End If
        Next
        Exit Function
L0:
        Err.Clear()
        Exit Function
    End Function
End Module
