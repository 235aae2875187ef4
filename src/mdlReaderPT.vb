' Drives a second kind of ID card reader through cardapi3.dll, used the same way as the other
' reader modules: open the port from main_intDivePortID, read a card into the mainManID_* globals,
' then close. Unlike the sdtapi.dll reader, these calls report success with 0. The read receives
' all text fields in one flat byte block and copies fixed byte ranges out of it into per-field
' buffers, then decodes each. The DLL call is also given the photo.bmp path that the photo is
' later loaded from.
Imports Microsoft.VisualBasic.FileSystem
Module mdlReaderPT

    '普天读卡器SDK
    '打开读卡器串口
    Private Declare Function OpenCardReader Lib "cardapi3.dll" (ByVal iPortID As Integer, ByVal p_lngFlag As Integer, ByVal p_lngBaud As Integer) As Short
    '关闭读卡器串口
    Private Declare Function CloseCardReader Lib "cardapi3.dll" () As Short
    '读信息
    Private Declare Function GetPersonMsgW Lib "cardapi3.dll" (ByRef pIDCardData As Byte, ByVal p_strImgPath As String) As Short


    '================================================
    '== 打开读卡器端口                             ==
    '================================================
    Public Function MySub_OpenDevice_PT() As String
        ' Returns "1" only when OpenCardReader returns 0. Other return codes give an empty string,
        ' and an exception gives its message.
        On Error GoTo ErrHandler
        Dim intPortNum, intIndexFlag, intBaud As Integer
        Dim intRet As Integer
        Dim strErr As String = ""
        intPortNum = main_intDivePortID
        intIndexFlag = 2                '4,透明方式;2,识别端端定;1,预留;0,由SAM决定
        intBaud = 11520
        intRet = OpenCardReader(intPortNum, intIndexFlag, intBaud)
        If intRet = 0 Then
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
    Public Function MySub_CloseDevice_PT() As Boolean
        ' True only when CloseCardReader returns 0; any other code, or an exception, gives False.
        On Error GoTo ErrHandler
        Dim blnRet As Boolean = False
        Dim intRet As Integer
        intRet = CloseCardReader()
        If intRet = 0 Then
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
    Public Function MySub_ReadManID_PT(ByRef p_imgPhoto As Image) As Boolean
        On Error GoTo ErrHandler
        Dim blnRet As Boolean = False
        ' Byte ranges inside IDCardData are name 0–31, sex 32–35, nation 36–55, birth date 56–75,
        ' address 76–147, ID number 148–187, issuing agency 188–219, validity start 220–239 and
        ' end 240–259. Only the first 260 of its 1265 bytes are decoded.
        Dim IDCardData As Byte() = New Byte(1264) {}
        ' Each field buffer is one byte longer than the range copied into it, so its last byte
        ' stays zero and disappears when NULs are stripped.
        Dim Name As Byte() = New Byte(32) {}
        Dim Sex As Byte() = New Byte(4) {}
        Dim Nation As Byte() = New Byte(20) {}
        Dim BornDay As Byte() = New Byte(20) {}
        Dim Address As Byte() = New Byte(72) {}
        Dim IDCardNo As Byte() = New Byte(40) {}
        Dim GrantDept As Byte() = New Byte(32) {}
        Dim UserLifeBegin As Byte() = New Byte(20) {}
        Dim UserLifeEnd As Byte() = New Byte(20) {}
        Dim i As Integer
        Dim TextTemp As String
        Dim strImgPath As String = main_strAppPath & "photo.bmp"   'GetPersonMsgW 把相片存到这里
        Dim sRet As Short
        ' IDCardData(0) is passed ByRef so the DLL writes the whole record into the array; the
        ' field buffers are filled only when it returns 0.
        sRet = GetPersonMsgW(IDCardData(0), strImgPath)
        If sRet = 0 Then
            ' Each loop copies one field's range; for example, the address loop moves
            ' IDCardData(76) through IDCardData(147) into Address(0) through Address(71).
            For i = 0 To 31
                Name(i) = IDCardData(i)
            Next
            For i = 0 To 3
                Sex(i) = IDCardData(32 + i)
            Next
            For i = 0 To 19
                Nation(i) = IDCardData(36 + i)
            Next
            For i = 0 To 19
                BornDay(i) = IDCardData(56 + i)
            Next
            For i = 0 To 71
                Address(i) = IDCardData(76 + i)
            Next
            For i = 0 To 39
                IDCardNo(i) = IDCardData(148 + i)
            Next
            For i = 0 To 31
                GrantDept(i) = IDCardData(188 + i)
            Next
            For i = 0 To 19
                UserLifeBegin(i) = IDCardData(220 + i)
            Next
            For i = 0 To 19
                UserLifeEnd(i) = IDCardData(240 + i)
            Next
            ' Decoding matches the sdtapi.dll reader: default encoding, NULs removed, spaces
            ' trimmed. Sex "1" and "2" become 男 and 女, and any other value is kept as read.
            TextTemp = System.Text.Encoding.Default.GetString(Name)
            TextTemp = Replace(TextTemp, Chr(0), "", 1, -1, vbBinaryCompare)
            mainManID_strName = Trim(TextTemp)
            TextTemp = System.Text.Encoding.Default.GetString(Sex)
            TextTemp = Replace(TextTemp, Chr(0), "", 1, -1, vbBinaryCompare)
            If Len(TextTemp) > 0 Then TextTemp = Mid(TextTemp, 1, 1)
            If TextTemp = "1" Then
                mainManID_strSex = "男"
            ElseIf TextTemp = "2" Then
                mainManID_strSex = "女"
            Else
                mainManID_strSex = TextTemp
            End If
            TextTemp = System.Text.Encoding.Default.GetString(Nation)
            TextTemp = Trim(Replace(TextTemp, Chr(0), "", 1, -1, vbBinaryCompare))
            mainManID_strNation = Trim(TextTemp)
            TextTemp = System.Text.Encoding.Default.GetString(BornDay)
            TextTemp = Trim(Replace(TextTemp, Chr(0), "", 1, -1, vbBinaryCompare))
            ' A birth date of 19800102 becomes 1980-01-02; seven or fewer characters fall back to
            ' 1900-01-01 before StringToDate.
            If Len(TextTemp) > 7 Then
                TextTemp = Mid(TextTemp, 1, 4) + "-" + Mid(TextTemp, 5, 2) + "-" + Mid(TextTemp, 7, 2)
            Else
                TextTemp = "1900-01-01"
            End If
            mainManID_datBorth = StringToDate(TextTemp)
            TextTemp = System.Text.Encoding.Default.GetString(Address)
            TextTemp = Trim(Replace(TextTemp, Chr(0), "", 1, -1, vbBinaryCompare))
            mainManID_strAddress = Trim(TextTemp)
            TextTemp = System.Text.Encoding.Default.GetString(IDCardNo)
            TextTemp = Trim(Replace(TextTemp, Chr(0), "", 1, -1, vbBinaryCompare))
            mainManID_strManID = Trim(TextTemp)
            TextTemp = System.Text.Encoding.Default.GetString(GrantDept)
            TextTemp = Trim(Replace(TextTemp, Chr(0), "", 1, -1, vbBinaryCompare))
            mainManID_strIDRuler = Trim(TextTemp)
            TextTemp = System.Text.Encoding.Default.GetString(UserLifeBegin)
            TextTemp = Trim(Replace(TextTemp, Chr(0), "", 1, -1, vbBinaryCompare))
            If Len(TextTemp) > 7 Then
                TextTemp = Mid(TextTemp, 1, 4) + "-" + Mid(TextTemp, 5, 2) + "-" + Mid(TextTemp, 7, 2)
            Else
                TextTemp = "1900-01-01"
            End If
            mainManID_strStart = TextTemp
            TextTemp = System.Text.Encoding.Default.GetString(UserLifeEnd)
            TextTemp = Trim(Replace(TextTemp, Chr(0), "", 1, -1, vbBinaryCompare))
            ' A short end date keeps its text unchanged instead of defaulting to 1900-01-01.
            If Len(TextTemp) > 7 Then
                TextTemp = Mid(TextTemp, 1, 4) + "-" + Mid(TextTemp, 5, 2) + "-" + Mid(TextTemp, 7, 2)
            End If
            mainManID_strEnd = Trim(TextTemp)
            blnRet = True
            If main_blnReadPhoto = True Then
                ' The photo is loaded only when main_blnReadPhoto is set and the read returned 0,
                ' after a 100 ms pause, from the same path handed to GetPersonMsgW.
                System.Threading.Thread.Sleep(100)
                p_imgPhoto = DisplayPhotoImgFromFile(Trim(strImgPath))   '显示相片
            End If

        End If
        Return blnRet
' An error after blnRet = True still returns True, with the text fields already overwritten.
ErrHandler:
        ' Unlike the open and close functions, a read error is shown to the user in a message box.
        MsgBox(Err.Description, MsgBoxStyle.Exclamation, "错误")
        Err.Clear()
        Return blnRet
    End Function


End Module
