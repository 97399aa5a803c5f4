' Reads and writes INI settings through the Windows profile-string functions and looks up camera
' IDs with SetupAPI. GetIniS and SetIniS use the module's IniFile path unless given another, and
' SetIniFile can point that path at another file beside the executable. GetCamID fills the image
' device class GUID, opens the present devices of that class, and passes the set with an index to
' GetRegistryProperty, which enumerates that one device and reads its property before GetCamID
' destroys the set. An index past the last device yields an empty string.
Option Explicit On

Imports System.Runtime.InteropServices
Imports System.Drawing.Imaging
Imports System.Runtime
Imports System.Runtime.InteropServices.Marshal
Imports System.IO

Module Subm

#Region "摄像头枚举"

    ''' <summary>
    ''' Win32 error codes to compare with GetLastError; of these, only ERROR_INVALID_DATA is
    ''' checked.
    ''' </summary>
    Const ERROR_INVALID_DATA As Long = 13

    Const ERROR_NO_MORE_ITEMS As Long = 259

    Const ERROR_INSUFFICIENT_BUFFER As Long = 122

    ' //  GUID structure

    Private Structure GUID
        Dim Data1 As Integer
        Dim Data2 As UShort
        Dim Data3 As UShort
        Dim Data40 As Byte
        Dim Data41 As Byte
        Dim Data42 As Byte
        Dim Data43 As Byte
        Dim Data44 As Byte
        Dim Data45 As Byte
        Dim Data46 As Byte
        Dim Data47 As Byte
    End Structure
    ' //  GUID to use for device classes

    Private GUID_DEVCLASS_IMAGE As GUID

    Private Structure SP_DEVINFO_DATA
        Dim cbSize As Int32
        Dim ClassGUID As GUID
        Dim DevInst As Int32
        Dim Reserved As Int32
    End Structure
    ''' <summary>
    ''' The ANSI variants are declared, so property text comes back in the system code page, which
    ''' is why Encoding.Default decodes the buffer.
    ''' </summary>
    Private Declare Function SetupDiGetClassDevs Lib "setupapi.dll" Alias _
        "SetupDiGetClassDevsA" (ByRef ClassGUID As GUID, ByVal Enumerator _
            As Int32, ByVal HwndParent As Int32, ByVal Flags As Int32) As Int32
    Private Declare Function SetupDiEnumDeviceInfo Lib "setupapi.dll" (ByVal _
        DeviceInfoSet As Int32, ByVal MemberIndex As Int32, ByRef _
            DeviceInfoData As SP_DEVINFO_DATA) As Int32
    Private Declare Function SetupDiGetDeviceRegistryProperty Lib "setupapi" Alias _
        "SetupDiGetDeviceRegistryPropertyA" (ByVal DeviceInfoSet As Int32, ByRef _
            DeviceInfoData As SP_DEVINFO_DATA, ByVal Property1 As Int32,
            ByRef PropertyRegDataType As Int32, ByVal PropertyBuffer _
            As IntPtr, ByVal PropertyBufferSize As Int32, ByRef _
                RequiredSize As Int32) As Int32


    Private Declare Function SetupDiDestroyDeviceInfoList Lib "setupapi.dll" _
        (ByVal DeviceInfoSet As Int32) As Int32

    Declare Function GetPrivateProfileString Lib "kernel32" Alias _
        "GetPrivateProfileStringA" (ByVal lpApplicationName As String,
        ByVal lpKeyName As String, ByVal lpDefault As String, ByVal _
        lpReturnedString As String, ByVal nSize As Int32, ByVal lpFileName As String) As Int32
    Declare Function WritePrivateProfileString Lib "kernel32" Alias _
        "WritePrivateProfileStringA" (ByVal lpApplicationName As String,
        ByVal lpKeyName As String, ByVal lpString As String,
        ByVal lpFileName As String) As Int32
    Private Declare Function GetLastError Lib "kernel32" () As Int32

    ''' <summary>
    ''' Appending a backslash and then collapsing doubles copes with a startup path that already
    ''' ends in one, so C:\ gives C:\data.ini rather than C:\\data.ini.
    ''' </summary>
    Dim IniFile As String = Replace(Application.StartupPath & "\", "\\", "\") & "data.ini"

    ''' <summary>
    ''' Later calls that pass no ini name use this file; with no argument, that file is local.ini in
    ''' the startup folder.
    ''' </summary>
    Public Sub SetIniFile(Optional ByVal File As String = "local")
        IniFile = Replace(Application.StartupPath & "\", "\\", "\") & File & ".ini"
    End Sub

    Public Function GetIniS(ByVal SectionName As String, ByVal KeyWord As String,
                            Optional ByVal DefString As String = "", Optional ByVal ini As String = "") As String
        Dim ReturnString As String
        Dim ValStr As String = New String(Chr(0), 1024)
        Dim K As Integer
        If ini = "" Then ini = IniFile
        GetPrivateProfileString(SectionName, KeyWord, DefString, ValStr, 1024, ini)
        ' The buffer starts as 1024 zero characters, so the first zero marks the end of the value.
        ' For abc, K is 4 and abc is returned; an empty value gives K = 1, and DefString is
        ' returned.
        K = InStr(ValStr, Chr(0))
        If K > 1 Then
            ReturnString = ValStr.Substring(0, K - 1)
        Else
            ReturnString = DefString
        End If
        GetIniS = ReturnString
    End Function

    '按节验址，项目，数值，ini文件 写入INI文件
    Public Sub SetIniS(ByVal SectionName As String, ByVal KeyWord As String, ByVal ValStr As String, Optional ByVal ini As String = "")
        If ini = "" Then ini = IniFile
        WritePrivateProfileString(SectionName, KeyWord, ValStr, ini)
    End Sub
    ''' <summary>
    ''' Returns False when there is no device at Index, or when the read fails with any error other
    ''' than ERROR_INVALID_DATA. On that error it still returns True, with text left empty.
    ''' </summary>
    Private Function GetRegistryProperty(ByVal DevInfo As Integer, ByVal _
            Index As Integer, ByRef text As String) As Boolean

        Dim BufLen As Integer = 100

        Dim dbuf(BufLen) As Byte
        Dim bRet As Boolean = False
        Dim BufPtr As IntPtr
        Dim RegDataType As Int32
        Dim DevData As SP_DEVINFO_DATA
        Dim ret As Boolean
        text = ""
        ' SetupAPI checks cbSize; 28 is the marshalled size of this structure (4 + 16 + 4 + 4).
        DevData.cbSize = 28
        ret = SetupDiEnumDeviceInfo(DevInfo, Index, DevData)
        If ret = False Then
            Return bRet
        End If
        ' Pinning keeps the array from moving while the native call writes into it.
        BufPtr = GCHandle.Alloc(dbuf, GCHandleType.Pinned).AddrOfPinnedObject
        ret = SetupDiGetDeviceRegistryProperty(DevInfo, DevData, _
                                               1, RegDataType, BufPtr, BufLen, BufLen)
        If ret = True Then
            ' The buffer holds zero-ended IDs; text keeps the first, without the zero bytes after it.
            text = System.Text.Encoding.Default.GetString(dbuf).Split(Chr(0))(0)
        Else
            If GetLastError = ERROR_INVALID_DATA Then

            Else
                Return bRet
            End If
        End If
        bRet = True
        Return bRet
    End Function
    Public Function GetCamID(ByVal index As Integer) As String
        ' //  DECLARE_GUID(GUID_DEVCLASS_IMAGE, 0x6bdd1fc6L, 0x810f, 0x11d0,
        ' //      0xbe, 0xc7, 0x08, 0x00, 0x2b, 0xe2, 0x09, 0x2f);

        GUID_DEVCLASS_IMAGE.Data1 = 1809653702
        GUID_DEVCLASS_IMAGE.Data2 = 33039
        GUID_DEVCLASS_IMAGE.Data3 = 4560
        GUID_DEVCLASS_IMAGE.Data40 = 190
        GUID_DEVCLASS_IMAGE.Data41 = 199
        GUID_DEVCLASS_IMAGE.Data42 = 8
        GUID_DEVCLASS_IMAGE.Data43 = 0
        GUID_DEVCLASS_IMAGE.Data44 = 43
        GUID_DEVCLASS_IMAGE.Data45 = 226
        GUID_DEVCLASS_IMAGE.Data46 = 9
        GUID_DEVCLASS_IMAGE.Data47 = 47
        Dim Text As String
        Dim DevClassImage As Integer
        Text = ""

        ' Flag 2 limits the set to devices currently present; -1 means no set was opened.
        DevClassImage = SetupDiGetClassDevs(GUID_DEVCLASS_IMAGE, 0, 0, 2)
        If DevClassImage = -1 Then
            Return Text
        Else
            GetRegistryProperty(DevClassImage, index, Text)
            ' The set is released whether or not a property was read.
            SetupDiDestroyDeviceInfoList(DevClassImage)
        End If
        Return Text
    End Function
#End Region

    ''' <summary>
    ''' Groups the settings for one outgoing mail message into a single value.
    ''' </summary>
    Structure cMail
        Dim sendMail As String
        Dim toMail As String
        Dim Title As String
        Dim Body As String
        Dim Smtp As String
        Dim sendUser As String
        Dim sendPass As String
        Dim Html As Boolean
        Dim AutoStart As Boolean
        Dim file As String
    End Structure



End Module
