''' <summary>
''' Tests Subm's INI access and camera lookup by calling it as a program would. Values are written
''' to and read back from temporary files. Before GetCamID is called, the SETUPAPI_DEVICES variable
''' is pointed at a temporary file with one device line per camera.
''' </summary>
Public Class SubmTests
    Private Function TempFile(Optional text As String = "") As String
        Dim name = Path.GetTempFileName()
        File.WriteAllText(name, text)
        Return name
    End Function

    <Fact>
    Public Sub ValuesWrittenInTwoSectionsReadBackAndAMissingKeyGivesTheDefault()
        Dim ini = TempFile()
        SetIniS("camera", "name", "front", ini)
        SetIniS("other", "name", "2", ini)
        ' Writing camera.name again after another section exists must replace the earlier value,
        ' since the read expects "back".
        SetIniS("camera", "name", "back", ini)
        Assert.Equal("back", GetIniS("camera", "name", "", ini))
        Assert.Equal("2", GetIniS("other", "name", "", ini))
        Assert.Equal("none", GetIniS("camera", "missing", "none", ini))
    End Sub

    <Fact>
    Public Sub SetIniFileChoosesTheFileForCallsWithoutAnIniArgument()
        Dim chosen = Path.Combine(Application.StartupPath, "SubmTests.ini")
        ' Deleting it first keeps a value left by an earlier run from passing the next assertions.
        File.Delete(chosen)
        Dim other = TempFile("[s]" & vbLf & "k=other" & vbLf)
        SetIniFile("SubmTests")
        SetIniS("s", "k", "chosen")
        Assert.Equal("chosen", GetIniS("s", "k"))
        Assert.Equal("chosen", GetIniS("s", "k", "", chosen))
        ' The other file still holding "other" shows the calls without an ini argument left it
        ' alone.
        Assert.Equal("other", GetIniS("s", "k", "", other))
    End Sub

    Private Sub Devices(lines As String)
        Environment.SetEnvironmentVariable("SETUPAPI_DEVICES", TempFile(lines))
    End Sub

    <Fact>
    Public Sub CamerasComeBackByIndexUntilThereIsNone()
        Devices("USB\VID_046D&PID_0825" & vbLf & "USB\VID_0C45&PID_6366" & vbLf)
        Assert.Equal("USB\VID_046D&PID_0825", GetCamID(0))
        Assert.Equal("USB\VID_0C45&PID_6366", GetCamID(1))
        Assert.Equal("", GetCamID(2))
    End Sub

    <Fact>
    Public Sub ADeviceWithoutAnIdGivesEmptyText()
        ' The empty first line is a device without an ID, so index 0 gives empty text even though
        ' a camera follows.
        Devices(vbLf & "USB\VID_0C45&PID_6366" & vbLf)
        Assert.Equal("", GetCamID(0))
    End Sub
End Class
