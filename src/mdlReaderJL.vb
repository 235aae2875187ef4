' Drives an ID card reader through sdtapi.dll: one function opens the serial port set in
' main_intDivePortID, one closes it, and one authenticates and reads a card's text fields into the
' shared mainManID_* globals. The read expects the port to have been opened first. Its results
' stay in those globals, and only the optional photo comes back through the ByRef argument. Each
' function catches its own errors with On Error and turns them into a return value.
Imports Microsoft.VisualBasic.FileSystem
Module mdlReaderJL

    '吉林读卡器SDK
    Private Declare Function InitComm Lib "sdtapi.dll" (ByVal iComID As Integer) As Short
    Private Declare Function CloseComm Lib "sdtapi.dll" () As Short
    Private Declare Function Authenticate Lib "sdtapi.dll" () As Short
    Private Declare Function ReadBaseInfos Lib "sdtapi.dll" (ByRef p_strName As Byte, ByRef p_strGender As Byte, ByRef p_strFolk As Byte, ByRef p_strBirthDay As Byte, ByRef p_strCode As Byte, ByRef p_strAddress As Byte, ByRef p_strAgency As Byte, ByRef p_strStartDate As Byte, ByRef p_strEndDate As Byte) As Short


    '================================================
    '== 打开读卡器端口                             ==
    '================================================
    Public Function MySub_OpenDevice_JL() As String
        ' Returns "1" only when InitComm reports 1, and any other return code gives an empty
        ' string. Only an exception returns message text, for example CShort overflowing on a port
        ' number above 32767, or the DLL failing to load.
        On Error GoTo ErrHandler
        Dim shtPortID As Short
        Dim strErr As String = ""
        Dim sRet As Short
        shtPortID = CShort(main_intDivePortID)
        sRet = InitComm(shtPortID)
        If sRet = 1 Then
            Return "1"
        Else
            Return strErr
        End If
ErrHandler:
        strErr = Err.Description
        Err.Clear()
        Return strErr
    End Function
    '================================================
    '== 关闭读卡器                                 ==
    '================================================
    Public Function MySub_CloseDevice_JL() As Boolean
        ' True only when CloseComm reports 1; other codes and exceptions both give False.
        On Error GoTo ErrHandler
        Dim blnRet As Boolean = False
        Dim sRet As Short
        sRet = CloseComm()
        If sRet = 1 Then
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
    Public Function MySub_ReadManID_JL(ByRef p_imgPhoto As Image) As Boolean
        ' Fields are decoded into the mainManID_* globals one after another, so an exception
        ' partway leaves the earlier globals already updated. The handler then shows the message,
        ' and the return is True only if the failure came after blnHandle was set.
        On Error GoTo ErrHandler
        Dim blnHandle As Boolean = False
        Dim sRet As Short
        Dim strTemp As String
        ' Each buffer's first element is passed ByRef so the DLL writes into the array; New
        ' Byte(32) holds 33 bytes, and bytes it leaves unwritten stay zero and are stripped later
        ' as NULs.
        Dim strName As Byte() = New Byte(32) {}
        Dim strGender As Byte() = New Byte(4) {}
        Dim strFolk As Byte() = New Byte(11) {}
        Dim strBirthDay As Byte() = New Byte(20) {}
        Dim strCode As Byte() = New Byte(20) {}
        Dim strAddress As Byte() = New Byte(72) {}
        Dim strAgency As Byte() = New Byte(32) {}
        Dim strStartDate As Byte() = New Byte(20) {}
        Dim strEndDate As Byte() = New Byte(20) {}
        Dim strImgPath As String
        ' The Authenticate result is overwritten by the next assignment, so only ReadBaseInfos
        ' decides whether the data is used; a 30 ms pause sits between the two calls.
        sRet = Authenticate()
        System.Threading.Thread.Sleep(30)
        sRet = ReadBaseInfos(strName(0), strGender(0), strFolk(0), strBirthDay(0), strCode(0), strAddress(0), strAgency(0), strStartDate(0), strEndDate(0))
        If sRet = 1 Then
            ' Every field is decoded with the process's default encoding, then NUL characters are
            ' removed and spaces trimmed.
            strTemp = System.Text.Encoding.Default.GetString(strName)
            strTemp = Replace(strTemp, Chr(0), "", 1, -1, vbBinaryCompare)
            mainManID_strName = Trim(strTemp)
            strTemp = System.Text.Encoding.Default.GetString(strGender)
            strTemp = Replace(strTemp, Chr(0), "", 1, -1, vbBinaryCompare)
            ' Only the first character decides the sex: "1" maps to 男, "2" to 女, and anything
            ' else, including an empty field, is stored as read.
            If Len(strTemp) > 0 Then strTemp = Mid(strTemp, 1, 1)   '只取前一个字符
            If strTemp = "1" Then
                mainManID_strSex = "男"
            ElseIf strTemp = "2" Then
                mainManID_strSex = "女"
            Else
                mainManID_strSex = strTemp
            End If
            strTemp = System.Text.Encoding.Default.GetString(strFolk)
            strTemp = Trim(Replace(strTemp, Chr(0), "", 1, -1, vbBinaryCompare))
            mainManID_strNation = Trim(strTemp)
            strTemp = System.Text.Encoding.Default.GetString(strBirthDay)
            strTemp = Trim(Replace(strTemp, Chr(0), "", 1, -1, vbBinaryCompare))
            ' An eight-digit value such as 19800102 becomes 1980-01-02 before StringToDate; seven
            ' characters or fewer fall back to 1900-01-01. The start date below follows the same
            ' rule but is kept as text.
            If Len(strTemp) > 7 Then
                strTemp = Mid(strTemp, 1, 4) + "-" + Mid(strTemp, 5, 2) + "-" + Mid(strTemp, 7, 2)
            Else
                strTemp = "1900-01-01"
            End If
            mainManID_datBorth = StringToDate(strTemp)
            strTemp = System.Text.Encoding.Default.GetString(strAddress)
            strTemp = Trim(Replace(strTemp, Chr(0), "", 1, -1, vbBinaryCompare))
            mainManID_strAddress = Trim(strTemp)
            strTemp = System.Text.Encoding.Default.GetString(strCode)
            strTemp = Trim(Replace(strTemp, Chr(0), "", 1, -1, vbBinaryCompare))
            mainManID_strManID = Trim(strTemp)
            strTemp = System.Text.Encoding.Default.GetString(strAgency)
            strTemp = Trim(Replace(strTemp, Chr(0), "", 1, -1, vbBinaryCompare))
            mainManID_strIDRuler = Trim(strTemp)
            strTemp = System.Text.Encoding.Default.GetString(strStartDate)
            strTemp = Trim(Replace(strTemp, Chr(0), "", 1, -1, vbBinaryCompare))
            If Len(strTemp) > 7 Then
                strTemp = Mid(strTemp, 1, 4) + "-" + Mid(strTemp, 5, 2) + "-" + Mid(strTemp, 7, 2)
            Else
                strTemp = "1900-01-01"
            End If
            mainManID_strStart = strTemp
            strTemp = System.Text.Encoding.Default.GetString(strEndDate)
            strTemp = Trim(Replace(strTemp, Chr(0), "", 1, -1, vbBinaryCompare))
            ' Unlike the other two dates, a short end date gets no 1900-01-01 default and keeps
            ' the trimmed text it was read as.
            If Len(strTemp) > 7 Then
                strTemp = Mid(strTemp, 1, 4) + "-" + Mid(strTemp, 5, 2) + "-" + Mid(strTemp, 7, 2)
            End If
            mainManID_strEnd = Trim(strTemp)
            blnHandle = True
            ' The photo is loaded from photo.bmp in main_strAppPath after a 50 ms pause, only when
            ' main_blnReadPhoto is set and the card read succeeded.
            If main_blnReadPhoto = True Then
                strImgPath = main_strAppPath & "photo.bmp"
                System.Threading.Thread.Sleep(50)
                p_imgPhoto = DisplayPhotoImgFromFile(Trim(strImgPath))   '显示相片
            End If
        End If

        Return blnHandle
ErrHandler:
        MsgBox(Err.Description, MsgBoxStyle.Exclamation, "错误")
        Err.Clear()
        Return blnHandle
    End Function

End Module
