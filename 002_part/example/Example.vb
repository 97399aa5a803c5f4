' Calls Subm as a program would: an INI value written and read back, then every camera's ID.
Module Example
    Sub Main()
        SetIniFile("example")
        SetIniS("camera", "name", "front")
        Console.WriteLine("camera.name = " & GetIniS("camera", "name"))
        Dim index As Integer = 0
        Dim id As String = GetCamID(index)
        While id <> ""
            Console.WriteLine("camera " & index & ": " & id)
            index += 1
            id = GetCamID(index)
        End While
    End Sub
End Module
