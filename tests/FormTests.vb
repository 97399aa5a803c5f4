' Runs the built program from a fresh folder of components, with the regsvr32 stand-in on PATH,
' and drives its window with xdotool under the X display that the test run has.
Public Class FormTests
    Private ReadOnly Root As String = Path.GetFullPath(Path.Combine(AppContext.BaseDirectory, "../../../.."))
    Private ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    Private ReadOnly List As String = Folder & ".list"
    Private ReadOnly Components As String() = {"a.dll", "b c.ocx", "c.ocx"}.Select(Function(name) Path.Combine(Folder, name)).ToArray()

    Public Sub New()
        Dim built = Path.Combine(Root, "001_WindowsApplication1/src/bin", New DirectoryInfo(AppContext.BaseDirectory).Parent.Name, "net48")
        Directory.CreateDirectory(Folder)
        For Each file In Directory.GetFiles(built)
            IO.File.Copy(file, Path.Combine(Folder, Path.GetFileName(file)))
        Next
        For Each component In Components
            IO.File.WriteAllText(component, "")
        Next
        IO.File.WriteAllLines(List, Components)
    End Sub

    Private Function Output(command As String, arguments As String) As String
        Dim start As New ProcessStartInfo(command, arguments) With {.UseShellExecute = False, .RedirectStandardOutput = True, .StandardOutputEncoding = Text.Encoding.UTF8}
        Using process = Diagnostics.Process.Start(start)
            Dim text = process.StandardOutput.ReadToEnd()
            process.WaitForExit()
            Return text
        End Using
    End Function

    ' Waits for a shown window with that name (a form, a button) and clicks into it.
    Private Sub Click(name As String)
        For tries = 1 To 150
            For Each id In Output("xdotool", "search --onlyvisible --name .").Split({vbLf}, StringSplitOptions.RemoveEmptyEntries)
                If Output("xdotool", "getwindowname " & id).Trim() = name Then
                    Output("xdotool", "mousemove --window " & id & " 10 10 click 1")
                    Return
                End If
            Next
            Thread.Sleep(200)
        Next
        Throw New Exception(name & " was not shown")
    End Sub

    ' Starts the program, clicks the button, answers the message boxes in turn, waits for the exit.
    Private Sub Run(button As String, ParamArray answers As String())
        Dim start As New ProcessStartInfo("mono", "WindowsApplication1.exe") With {.UseShellExecute = False, .WorkingDirectory = Folder}
        start.EnvironmentVariables("PATH") = Path.Combine(Root, "stubs") & ":" & Environment.GetEnvironmentVariable("PATH")
        start.EnvironmentVariables("REGSVR32_LIST") = List
        Using program = Process.Start(start)
            Click("注册组件")
            Click(button)
            For Each answer In answers
                Click(answer)
            Next
            Assert.True(program.WaitForExit(30000))
        End Using
        ' Shell does not wait: let the stand-in's runs, whose command lines name the folder, end.
        While Output("pgrep", "-f " & Folder) <> ""
            Thread.Sleep(100)
        End While
    End Sub

    <Fact>
    Public Sub RegisterListsEveryFileOfTheFolder()
        IO.File.Delete(List)
        Run("注册", "OK")
        Assert.Equal(Directory.GetFiles(Folder).OrderBy(Function(f) f), IO.File.ReadAllLines(List).OrderBy(Function(f) f))
    End Sub

    <Fact>
    Public Sub UninstallWithYesUnregistersAndDeletesEachFile()
        Run("卸载", "Yes", "OK")
        Assert.Empty(IO.File.ReadAllLines(List))
        Assert.Empty(Directory.GetFiles(Folder))
    End Sub

    <Fact>
    Public Sub UninstallWithNoLeavesTheListAndTheFiles()
        Dim before = Directory.GetFiles(Folder)
        Run("卸载", "No")
        Assert.Equal(Components, IO.File.ReadAllLines(List))
        Assert.Equal(before, Directory.GetFiles(Folder))
    End Sub
End Class
