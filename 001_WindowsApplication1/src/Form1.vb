''' <summary>
''' Runs regsvr32 silently on every file in the application's startup folder, either to register
''' them or to unregister and delete them, then closes the application. Neither handler checks
''' regsvr32's result, so the closing message appears even when a file fails.
''' </summary>
Public Class Form1

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Icon = Nothing
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim curdirstr As String
        Dim coll As ObjectModel.ReadOnlyCollection(Of String)
        Dim filestr As String

        curdirstr = Application.StartupPath
        coll = My.Computer.FileSystem.GetFiles(curdirstr)

        For Each filestr In coll
            Try
                ' Shell does not wait by default, so each regsvr32 starts and the loop moves
                ' straight on.
                Shell("regsvr32 """ & filestr & """ -s")
            Catch ex As Exception

            End Try
            Application.DoEvents()

        Next
        MsgBox("注册成功！", vbInformation)
        Application.Exit()
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Dim curdirstr As String
        Dim coll As ObjectModel.ReadOnlyCollection(Of String)
        Dim filestr As String
        curdirstr = Application.StartupPath
        coll = My.Computer.FileSystem.GetFiles(curdirstr)
        If MsgBox("是否卸载所有文件？", vbQuestion + vbYesNo) = vbYes Then
            For Each filestr In coll
                Try
                    ' Waiting for regsvr32 to finish lets each file be unregistered before
                    ' DeleteFile removes it.
                    Shell("regsvr32 """ & filestr & """ -s -u", AppWinStyle.MinimizedFocus, True)
                    My.Computer.FileSystem.DeleteFile(filestr)
                Catch ex As Exception

                End Try
                Application.DoEvents()
            Next
            MsgBox("卸载成功！", vbInformation)
        End If
        ' The application exits whether the user answered Yes or No.
        Application.Exit()

    End Sub
End Class
