''' <summary>
''' The main window: picks a reader and its port, then opens it, reads a card into the window and
''' closes it through that reader's module.
''' </summary>
Public Class frmMain

    ''' <summary>
    ''' Selects the first reader entry at startup, so cboReader.Text names a reader before any
    ''' button is pressed.
    ''' </summary>
    Private Sub frmMain_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        cboReader.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' Copies the port and photo choice into the shared module fields that the reader modules read;
    ''' each button calls this first, so a change made in the window takes effect on the next open,
    ''' read or close.
    ''' </summary>
    Private Sub SetReaderOptions()
        main_intDivePortID = CInt(nudPort.Value)
        main_blnReadPhoto = chkPhoto.Checked
    End Sub

    Private Sub btnOpen_Click(sender As Object, e As EventArgs) Handles btnOpen.Click
        Dim strRet As String
        SetReaderOptions()
        ' Any text other than HX, JL or PT goes to the SS002U module, so it is the fallback
        ' reader.
        Select Case cboReader.Text
            Case "HX" : strRet = MySub_OpenDevice_HX()
            Case "JL" : strRet = MySub_OpenDevice_JL()
            Case "PT" : strRet = MySub_OpenDevice_PT()
            Case Else : strRet = MySub_OpenDevice_SS002U()
        End Select
        ' "1" means opened and an empty string means a plain failure; any other text is the
        ' module's own message and is shown as is (the tests expect SS002U on port 0 to return
        ' such a message).
        If strRet = "1" Then
            lblStatus.Text = "读卡器已打开"
        ElseIf strRet = "" Then
            lblStatus.Text = "打开读卡器失败"
        Else
            lblStatus.Text = strRet
        End If
    End Sub

    Private Sub btnRead_Click(sender As Object, e As EventArgs) Handles btnRead.Click
        Dim imgPhoto As Image = Nothing
        Dim blnRet As Boolean
        SetReaderOptions()
        Select Case cboReader.Text
            Case "HX" : blnRet = MySub_ReadManID_HX(imgPhoto)
            Case "JL" : blnRet = MySub_ReadManID_JL(imgPhoto)
            Case "PT" : blnRet = MySub_ReadManID_PT(imgPhoto)
            Case Else : blnRet = MySub_ReadManID_SS002U(imgPhoto)
        End Select
        ' The picture is replaced before the result is checked, so a failed read still shows
        ' whatever image the module handed back, or none.
        picPhoto.Image = imgPhoto
        If Not blnRet Then
            txtCard.Text = ""
            lblStatus.Text = "未读到身份证"
            Exit Sub
        End If
        ' The text is built from the shared mainManID_ fields that the read just filled. Start and
        ' end dates are shown as the module stored them, so their form depends on the reader, for
        ' example 2010-01-01 from HX but 20100101 from SS002U.
        txtCard.Text = "姓名：" & Trim(mainManID_strName) & vbCrLf &
            "性别：" & mainManID_strSex & vbCrLf &
            "民族：" & mainManID_strNation & vbCrLf &
            "出生：" & Format(mainManID_datBorth, "yyyy-MM-dd") & vbCrLf &
            "住址：" & Trim(mainManID_strAddress) & vbCrLf &
            "公民身份号码：" & mainManID_strManID & vbCrLf &
            "签发机关：" & Trim(mainManID_strIDRuler) & vbCrLf &
            "有效期限：" & mainManID_strStart & " - " & mainManID_strEnd
        lblStatus.Text = "读卡成功"
    End Sub

    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        Dim blnRet As Boolean
        SetReaderOptions()
        Select Case cboReader.Text
            Case "HX" : blnRet = MySub_CloseDevice_HX()
            Case "JL" : blnRet = MySub_CloseDevice_JL()
            Case "PT" : blnRet = MySub_CloseDevice_PT()
            Case Else : blnRet = MySub_CloseDevice_SS002U()
        End Select
        lblStatus.Text = If(blnRet, "读卡器已关闭", "关闭读卡器失败")
    End Sub

End Class
