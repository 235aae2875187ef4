''' <summary>
''' The reader jobs through the modules, as frmMain calls them, on the stand-ins of stubs/ that the
''' build puts beside the tests. Each test writes the card lying on the reader (IDCARD_FILE).
''' </summary>
Public Class ReaderTests
    Implements IDisposable

    ''' <summary>
    ''' Each test gets its own random folder under the temp path, so card files never collide
    ''' between tests; xUnit makes a new instance for each test and disposes it afterwards.
    ''' </summary>
    Private ReadOnly strCardFolder As String = IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName())
    Private ReadOnly strCardFile As String = IO.Path.Combine(strCardFolder, "card.txt")
    Private imgPhoto As Image

    Public Sub New()
        IO.Directory.CreateDirectory(strCardFolder)
        ' The photo is copied in as photo.bmp because the card text written by PutCard names that
        ' file on its photo line.
        IO.File.Copy(main_strAppPath & "card.bmp", IO.Path.Combine(strCardFolder, "photo.bmp"))
        ' Tests that never call PutCard leave this file missing, which the modules treat as no
        ' card on the reader.
        Environment.SetEnvironmentVariable("IDCARD_FILE", strCardFile)
        ' The shared module fields live for the whole test run, so each test resets the port, the
        ' photo option and the last card read.
        main_intDivePortID = 1
        main_blnReadPhoto = True
        mainManID_strName = "" : mainManID_strSex = "" : mainManID_strNation = "" : mainManID_datBorth = Nothing
        mainManID_strAddress = "" : mainManID_strManID = "" : mainManID_strIDRuler = ""
        mainManID_strStart = "" : mainManID_strEnd = ""
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        IO.Directory.Delete(strCardFolder, True)
    End Sub

    ''' <summary>
    ''' Dates are written as yyyyMMdd; the end date is a parameter so a test can pass the long-term
    ''' text instead.
    ''' </summary>
    Private Sub PutCard(Optional ByVal strEnd As String = "20300101")
        IO.File.WriteAllText(strCardFile, "name=张三" & vbLf & "sex=1" & vbLf & "nation=01" & vbLf & "nationname=汉" & vbLf &
            "birth=19800115" & vbLf & "address=北京市东城区东华门街道1号" & vbLf & "id=11010119800115001X" & vbLf &
            "office=北京市公安局东城分局" & vbLf & "start=20100101" & vbLf & "end=" & strEnd & vbLf & "photo=photo.bmp" & vbLf)
    End Sub

    ''' <summary>
    ''' Only the nation, start and end differ between readers, so they are passed in while every
    ''' other field is checked against the same values.
    ''' </summary>
    Private Sub AssertCard(ByVal strNation As String, ByVal strStart As String, ByVal strEnd As String)
        Assert.Equal("张三", Trim(mainManID_strName))
        Assert.Equal("男", mainManID_strSex)
        Assert.Equal(strNation, mainManID_strNation)
        Assert.Equal(#1/15/1980#, mainManID_datBorth)
        Assert.Equal("北京市东城区东华门街道1号", Trim(mainManID_strAddress))
        Assert.Equal("11010119800115001X", mainManID_strManID)
        Assert.Equal("北京市公安局东城分局", Trim(mainManID_strIDRuler))
        Assert.Equal(strStart, mainManID_strStart)
        Assert.Equal(strEnd, mainManID_strEnd)
        Assert.Equal(New Size(16, 20), imgPhoto.Size)
    End Sub

    <Fact>
    Public Sub HX_OpensReadsCardWithPhotoAndCloses()
        PutCard()
        Assert.Equal("1", MySub_OpenDevice_HX())
        Assert.True(MySub_ReadManID_HX(imgPhoto))
        ' HX gives the nation with its full suffix and dates as yyyy-MM-dd, for example start
        ' 20100101 becomes 2010-01-01.
        AssertCard("汉族", "2010-01-01", "2030-01-01")
        Assert.True(MySub_CloseDevice_HX())
    End Sub

    <Fact>
    Public Sub JL_OpensReadsCardWithPhotoAndCloses()
        PutCard()
        Assert.Equal("1", MySub_OpenDevice_JL())
        Assert.True(MySub_ReadManID_JL(imgPhoto))
        AssertCard("汉", "2010-01-01", "2030-01-01")
        Assert.True(MySub_CloseDevice_JL())
    End Sub

    <Fact>
    Public Sub PT_OpensReadsCardWithPhotoAndCloses()
        PutCard()
        Assert.Equal("1", MySub_OpenDevice_PT())
        Assert.True(MySub_ReadManID_PT(imgPhoto))
        AssertCard("汉", "2010-01-01", "2030-01-01")
        Assert.True(MySub_CloseDevice_PT())
    End Sub

    <Fact>
    Public Sub SS002U_OpensReadsCardWithPhotoAndNationNameAndCloses()
        PutCard()
        Assert.Equal("1", MySub_OpenDevice_SS002U())
        Assert.True(MySub_ReadManID_SS002U(imgPhoto))
        ' SS002U also gives the full nation name but keeps the dates exactly as written on the
        ' card.
        AssertCard("汉族", "20100101", "20300101")
        Assert.True(MySub_CloseDevice_SS002U())
    End Sub

    <Fact>
    Public Sub ReadWithNoCardOnTheReaderReturnsFalse()
        Assert.Equal("1", MySub_OpenDevice_HX())
        Assert.False(MySub_ReadManID_HX(imgPhoto))
        MySub_CloseDevice_HX()
        Assert.Equal("1", MySub_OpenDevice_JL())
        Assert.False(MySub_ReadManID_JL(imgPhoto))
        MySub_CloseDevice_JL()
        Assert.Equal("1", MySub_OpenDevice_PT())
        Assert.False(MySub_ReadManID_PT(imgPhoto))
        MySub_CloseDevice_PT()
        Assert.Equal("1", MySub_OpenDevice_SS002U())
        Assert.False(MySub_ReadManID_SS002U(imgPhoto))
        MySub_CloseDevice_SS002U()
        ' With no card file, none of the four reads fills anything, so the name reset by the
        ' constructor stays empty.
        Assert.Equal("", mainManID_strName)
    End Sub

    <Fact>
    Public Sub OpenOnPortZeroFails()
        ' Port 0 makes every open fail: three modules return an empty string, while SS002U returns
        ' its own message text.
        main_intDivePortID = 0
        Assert.Equal("", MySub_OpenDevice_HX())
        Assert.Equal("", MySub_OpenDevice_JL())
        Assert.Equal("", MySub_OpenDevice_PT())
        Assert.Equal("连接机具失败", MySub_OpenDevice_SS002U())
    End Sub

    <Fact>
    Public Sub HX_CardValidForTheLongTermEndsOn30001231()
        ' The long-term text in place of an end date must come back as 3000-12-31, while the start
        ' date is converted as usual.
        PutCard("长期")
        MySub_OpenDevice_HX()
        Assert.True(MySub_ReadManID_HX(imgPhoto))
        MySub_CloseDevice_HX()
        Assert.Equal("2010-01-01", mainManID_strStart)
        Assert.Equal("3000-12-31", mainManID_strEnd)
    End Sub

End Class
