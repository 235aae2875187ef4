''' <summary>
''' What the reader modules share: the reader's settings, the program's folder, the last card read
''' (the mainManID_ fields) and the helpers they call.
''' </summary>
Module mdlPublic

    Public main_intDivePortID As Integer                '读卡器端口
    Public main_strAppPath As String = AppDomain.CurrentDomain.BaseDirectory.TrimEnd(IO.Path.DirectorySeparatorChar) & IO.Path.DirectorySeparatorChar
    Public main_blnReadPhoto As Boolean                 '是否读取相片

    '最后读到的身份证
    Public mainManID_strName As String = ""
    Public mainManID_strSex As String = ""
    Public mainManID_strNation As String = ""
    Public mainManID_datBorth As Date
    Public mainManID_strAddress As String = ""
    Public mainManID_strManID As String = ""
    Public mainManID_strIDRuler As String = ""
    Public mainManID_strStart As String = ""
    Public mainManID_strEnd As String = ""

    ''' <summary>Turns "yyyy-MM-dd" into a date; other text throws.</summary>
    Public Function StringToDate(ByVal p_strDate As String) As Date
        Return Date.ParseExact(p_strDate, "yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>The name of a two-digit nation code ("01" to "56"), as mdlReaderHX names it.</summary>
    Public Function GetNationName(ByVal p_strCode As String) As String
        ' ReturnNational reads the code as UTF-16LE from index 1 on.
        Dim bytCode As Byte() = New Byte(4) {}
        Text.Encoding.Unicode.GetBytes(p_strCode, 0, Math.Min(Len(p_strCode), 2), bytCode, 1)
        Return ReturnNational(bytCode)
    End Function

    ''' <summary>Loads a photo into memory, so the file stays free for the reader's next write.</summary>
    Public Function DisplayPhotoImgFromFile(ByVal p_strFile As String) As Image
        Using imgFile As Image = Image.FromFile(p_strFile)
            Return New Bitmap(imgFile)
        End Using
    End Function

    Public Sub DeleteTempFile(ByVal p_strFile As String)
        If IO.File.Exists(p_strFile) Then IO.File.Delete(p_strFile)
    End Sub

End Module
