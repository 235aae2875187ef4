' Drives a third reader through RdCard.dll, whose one entry point UCommand1 takes a command byte
' and three integers and is used here for opening, closing, initialising and reading. The card
' text is not taken from the call itself. After a successful read the code opens wz.txt in
' main_strAppPath, decodes its 256-byte record as UTF-16 and cuts fields at fixed character
' positions into the mainManID_* globals. The photo is taken from zp.bmp. The module-level nRet
' holds the latest UCommand1 result and is shared by all three functions.
Imports Microsoft.VisualBasic.FileSystem
Module mdlReaderSS002U

    'SS002U读卡器SDK
    Private Declare Function UCommand1 Lib "RdCard.dll" (ByRef pCmd As Byte, ByRef para0 As Integer, ByRef para1 As Integer, ByRef para2 As Integer) As Integer
    Dim nRet As Integer
    Dim nCom As Short

    '==================================================
    '== 打开读卡器端口                          ==
    '==================================================
    Public Function MySub_OpenDevice_SS002U() As String
        ' Sends command 65 with the port number, and only a result of 62171 counts as connected.
        ' Any other result returns the fixed text 连接机具失败, and an exception returns its
        ' description.
        On Error GoTo ErrHandler
        Dim cmd As Byte
        Dim para0, para1, para2 As Integer
        Dim strErr As String = ""
        cmd = 65
        para0 = main_intDivePortID  '串口号
        para1 = 8811
        para2 = 9986
        nRet = UCommand1(cmd, para0, para1, para2)
        If nRet = 62171 Then
            Return "1"
        Else
            Return "连接机具失败"
        End If

ErrHandler:
        strErr = Err.Description
        Err.Clear()
        Return strErr


    End Function

    '================================================
    '== 关闭读卡器                                 ==
    '================================================
    Public Function MySub_CloseDevice_SS002U() As Boolean
        ' Sends command 66 with the same parameters as opening; True only for 62171.
        On Error GoTo ErrHandler
        Dim blnRet As Boolean = False
        Dim cmd As Byte
        Dim para0, para1, para2 As Integer
        cmd = 66
        para0 = main_intDivePortID  '串口号
        para1 = 8811
        para2 = 9986
        nRet = UCommand1(cmd, para0, para1, para2)
        If nRet = 62171 Then
            Return True
        Else
            Return blnRet
        End If

ErrHandler:
        Err.Clear()
        Return blnRet
    End Function

    '================================================
    '== 读取人员身份信息                            ==
    '================================================
    Public Function MySub_ReadManID_SS002U(ByRef p_imgPhoto As Image) As Boolean
        On Error GoTo ErrHandler
        Dim blnRet As Boolean = False   '调用返回值
        Dim strMsg As Byte() = New Byte(255) {}
        Dim pCmd As Byte
        Dim nLen As Integer
        Dim para0, para1, para2 As Integer
        Dim strFile As String
        Dim nFile As Short
        Dim strName, strGender, strNation, strBorn, strAddress, strCode, strDepart As String
        Dim strStart, strEnd As String
        Dim strPhotoFile As String
        nFile = &H69
        ' Two calls in order: command 67 must return 62171 before command 68 is sent. Both calls
        ' pass para0 = 0 rather than the port number.
        pCmd = 67       '初始化身份证认证模块
        para0 = 0
        para1 = 8811
        para2 = 9986
        nRet = UCommand1(pCmd, para0, para1, para2)
        If nRet = 62171 Then    '获取USB端口影射 “8811”（连接）
            pCmd = 68       '寻卡，读卡
            para0 = 0
            para1 = 8811
            para2 = 9986
            nRet = UCommand1(pCmd, para0, para1, para2)
            Select Case nRet
                ' Both 62171 and 62172 lead to reading wz.txt; -5 and every other result skip it
                ' and return False.
                Case 62171, 62172
                    strFile = main_strAppPath & "wz.txt"
                    nFile = FreeFile()
                    FileOpen(nFile, strFile, OpenMode.Binary, OpenAccess.Read, OpenShare.Shared)
                    nLen = LOF(nFile)
                    ' The record is used only when the file is exactly 256 bytes, matching strMsg,
                    ' since New Byte(255) holds 256. FileGet with arrayIsDynamic False fills the
                    ' array from byte 1 without a length header, and UTF-16 turns it into 128
                    ' characters.
                    If nLen = 256 Then
                        FileGet(nFile, strMsg, 1, False)
                        strFile = System.Text.Encoding.Unicode.GetString(strMsg)    '使用Unicode读取内容
                        '姓名
                        strName = Mid(strFile, 1, 15)  '前15为姓名
                        strName = Trim(strName)     '去除左右空格
                        mainManID_strName = strName
                        '性别
                        strGender = Mid(strFile, 16, 1)    '16个字符位置开始的长度为1
                        strGender = Trim(strGender)
                        ' Unknown sex codes become an empty string here rather than being kept as
                        ' read.
                        If strGender = "1" Then
                            mainManID_strSex = "男"
                        ElseIf strGender = "2" Then
                            mainManID_strSex = "女"
                        Else
                            mainManID_strSex = ""
                        End If
                        '民族
                        strNation = Mid(strFile, 17, 2)    '17个字符位置开始的长度为2
                        strNation = Trim(strNation)
                        mainManID_strNation = GetNationName(strNation)
                        '生日
                        strBorn = Mid(strFile, 19, 8)
                        strBorn = Trim(strBorn)
                        mainManID_datBorth = StringToDate(Mid(strBorn, 1, 4) & "-" & Mid(strBorn, 5, 2) & "-" & Mid(strBorn, 7, 2))
                        '住址
                        strAddress = Mid(strFile, 27, 35)      '35身份证上的最长地址
                        strAddress = Trim(strAddress)
                        mainManID_strAddress = strAddress
                        '公民身份证件号码
                        strCode = Mid(strFile, 62, 18)  '固定位置开始位为62，长度为18
                        strCode = Trim(strCode)
                        mainManID_strManID = strCode
                        '发证机关
                        strDepart = Mid(strFile, 80, 15)
                        strDepart = Trim(strDepart)
                        mainManID_strIDRuler = strDepart
                        '身份证有效开始日期
                        strStart = Mid(strFile, 95, 8)
                        strStart = Trim(strStart)
                        mainManID_strStart = strStart
                        '身份证有效结束日期
                        strEnd = Mid(strFile, 103, 8)
                        strEnd = Trim(strEnd)
                        mainManID_strEnd = strEnd
                        blnRet = True
                        '用以确保读数据成功，有些还是失败
                        If mainManID_strName.Length > 0 And mainManID_strManID.Length > 0 AndAlso main_blnReadPhoto = True Then
                            strPhotoFile = main_strAppPath & "zp.bmp"
                            p_imgPhoto = DisplayPhotoImgFromFile(strPhotoFile)   '显示相片
                        End If

                    End If
                    ' The file is closed on every path through this case, including when its
                    ' length is not 256.
                    FileClose(nFile)
                Case -5
            End Select
        End If
        Return blnRet
ErrHandler:
        ' Errors are cleared without any message, wz.txt is closed if it was opened, and whatever
        ' blnRet holds is returned.
        FileClose(nFile)
        Err.Clear()
        Return blnRet
    End Function

End Module
