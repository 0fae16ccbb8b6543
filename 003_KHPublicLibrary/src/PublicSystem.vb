' Static helpers that read machine facts (WMI baseboard serial, host name, IP, user, registered
' company, system folders, volume serial) and read or write registry values and INI entries. They
' also find top-level windows by title, launch a file and optionally close its window later, add a
' printer form, map shortcut names to integer codes, and derive digit strings from a volume
' serial. KhCompanyName reads through KhGetRegValue, and KhShellExecute calls KHFindWindowsText
' before and after launching. KhSoftUserNumber turns KhDiskSerialNumber's value into digits that
' KhSoftSerialNumber maps again, both weighting digits by successive primes from KhPrimeNumber. No
' state is kept between calls.
Imports System.IO
Imports Microsoft.Win32
Imports System.Management
Imports System.Net
Imports System.Runtime.InteropServices

Public NotInheritable Class PublicSystem

    ''' <summary>
    ''' Win32 values passed to GetWindow (GW_CHILD gets the first child, GW_HWNDNEXT the next
    ''' sibling), ShellExecute (SW_SHOWNORMAL) and PostMessage (WM_CLOSE asks a window to close);
    ''' only the window search and KhShellExecute use them.
    ''' </summary>
    Private Const GW_CHILD As Integer = 5
    Private Const GW_HWNDNEXT As Integer = 2
    Private Const SW_SHOWNORMAL As Integer = 1
    Private Const WM_CLOSE As Integer = 16

    ''' <summary>
    ''' 获取主板序列号
    ''' </summary>
    ''' <returns>主板序列号</returns>
    Public Shared Function KhComputerCode() As String
        Dim searcher As New ManagementObjectSearcher("SELECT * FROM Win32_BaseBoard")
        Dim wmi As ManagementObject

        ' Starts as Nothing, so a query with no rows returns Nothing; the loop overwrites on each
        ' row, so with several baseboard objects the last one's SerialNumber wins.
        KhComputerCode = Nothing
        For Each wmi In searcher.Get
            KhComputerCode = CType(wmi.Item("SerialNumber"), String)
        Next
    End Function
    ''' <summary>
    ''' 获取计算机名
    ''' </summary>
    ''' <returns>计算机名</returns>
    Public Shared Function KhComputerName() As String
        KhComputerName = System.Environment.MachineName
    End Function
    ''' <summary>
    ''' 获取计算机IP地址
    ''' </summary>
    ''' <returns>IP地址</returns>
    Public Shared Function KhComputerIP() As String
        ' Takes the first entry of the local host's address list; any exception, including one
        ' from an empty list, makes the result Nothing rather than propagating.
        Try
            KhComputerIP = System.Net.Dns.GetHostByName(System.Net.Dns.GetHostName).AddressList(0).ToString
        Catch
            KhComputerIP = Nothing
        End Try
    End Function
    ''' <summary>
    ''' 获取计算机名IP地址
    ''' </summary>
    ''' <param name="strHostName">计算机域名或IP地址</param>
    ''' <returns>计算机域名或IP地址</returns>
    Public Shared Function KhGetHostName(ByVal strHostName As String) As String
        Dim tmpIPHostEntry As IPHostEntry

        Try
            ' Works in both directions: an IP (as judged by PublicString.KHIsIPAddress) is
            ' reverse-resolved to its host name, while a name is resolved to the text of its first
            ' address. Any lookup failure yields an empty string, not Nothing as in KhComputerIP.
            If PublicString.KHIsIPAddress(strHostName) = True Then
                tmpIPHostEntry = Dns.GetHostByAddress(strHostName)
                KhGetHostName = tmpIPHostEntry.HostName
            Else
                tmpIPHostEntry = Dns.GetHostByName(strHostName)
                KhGetHostName = tmpIPHostEntry.AddressList(0).ToString
            End If
        Catch
            KhGetHostName = ""
        End Try
    End Function
    ''' <summary>
    ''' 获取注册公司名
    ''' </summary>
    ''' <returns>公司名</returns>
    Public Shared Function KhCompanyName() As String
        ' The value sits under a different key on the Win32Windows platform than on Win32NT; on
        ' any other platform neither case runs and the function returns Nothing. A missing key or
        ' value also gives Nothing through KhGetRegValue.
        Select Case System.Environment.OSVersion.Platform
            Case PlatformID.Win32Windows 'Win95/98/ME
                KhCompanyName = CType(KhGetRegValue(Microsoft.Win32.RegistryHive.LocalMachine, "SOFTWARE\Microsoft\Windows\CurrentVersion", "RegisteredOrganization"), String)
            Case PlatformID.Win32NT 'windows 2000,windows NT
                KhCompanyName = CType(KhGetRegValue(Microsoft.Win32.RegistryHive.LocalMachine, "SOFTWARE\Microsoft\Windows NT\CurrentVersion", "RegisteredOrganization"), String)
        End Select
    End Function
    ''' <summary>
    ''' 获取当前用户名
    ''' </summary>
    ''' <returns>用户名</returns>
    Public Shared Function KhUserName() As String
        KhUserName = System.Environment.UserName
    End Function
    ''' <summary>
    ''' 获取应用程序所在目录
    ''' </summary>
    ''' <param name="ExecutablePath">DLL或EXE文件全路径</param>
    ''' <returns>文件所在目录</returns>
    Public Shared Function KhMainProgDirectory(ByVal ExecutablePath As String) As String
        Dim intIndex As Integer
        Dim strTempPathName As String
        strTempPathName = ExecutablePath
        ' InStrRev gives the 1-based position of the last backslash, so taking intIndex - 1
        ' characters stops just before it: "C:\App\a.exe" gives position 7 and "C:\App". A root
        ' file such as "C:\a.exe" gives "C:" with no trailing backslash, and a path with no
        ' backslash makes the length -1, so Substring throws.
        intIndex = InStrRev(strTempPathName, "\")
        KhMainProgDirectory = strTempPathName.Substring(0, intIndex - 1)
    End Function
    ''' <summary>
    ''' 获取应用程序名
    ''' </summary>
    ''' <param name="ExecutablePath">DLL或EXE文件全路径</param>
    ''' <returns>应用程序名</returns>
    Public Shared Function KhMainProgName(ByVal ExecutablePath As String) As String
        Dim intIndex As Integer
        Dim strTempPathName As String
        strTempPathName = ExecutablePath
        intIndex = InStrRev(strTempPathName, "\")
        ' The 1-based position of the last backslash, used as a 0-based start, lands on the
        ' character after it: "C:\App\a.exe" gives 7 and "a.exe". With no backslash the position
        ' is 0 and the whole string comes back.
        strTempPathName = strTempPathName.Substring(intIndex)
        KhMainProgName = strTempPathName
    End Function
    ''' <summary>
    ''' 获取Windows目录
    ''' </summary>
    ''' <returns>Windows目录</returns>
    Public Shared Function KhWindowsDirectory() As String
        Dim strBuffer As String

        ' Space(255) preallocates the buffer the API writes into, and its length tells the API how
        ' much room there is; the API's return value is not checked.
        strBuffer = Space(255)
        PublicAPI.GetWindowsDirectory(strBuffer, strBuffer.Length)
        KhWindowsDirectory = PublicString.KhTrim(strBuffer, 0)
    End Function
    ''' <summary>
    ''' 获取系统目录
    ''' </summary>
    ''' <returns>系统目录</returns>
    Public Shared Function KhSystemDirectory() As String
        KhSystemDirectory = System.Environment.SystemDirectory
    End Function
    ''' <summary>
    ''' 获取临时目录
    ''' </summary>
    ''' <returns>临时目录</returns>
    Public Shared Function KhTempPath() As String
        Dim strBuffer As String

        strBuffer = Space(255)
        ' GetTempPath takes the size before the buffer, the reverse of the GetWindowsDirectory
        ' call above.
        PublicAPI.GetTempPath(strBuffer.Length, strBuffer)
        KhTempPath = PublicString.KhTrim(strBuffer, 0)
    End Function
    ''' <summary>
    ''' 获取当前工作目录
    ''' </summary>
    ''' <returns>当前工作目录</returns>
    Public Shared Function KhGetCurrentDirectory() As String
        KhGetCurrentDirectory = System.Environment.CurrentDirectory
    End Function
    ''' <summary>
    ''' 设置当前工作目录
    ''' </summary>
    ''' <param name="strCurrentDirectory">指定当前工作目录</param>
    ''' <returns>修改后的当前工作目录</returns>
    Public Shared Function KhSetCurrentDirectory(ByVal strCurrentDirectory As String) As String
        ' Returns the value read back after setting, so the caller gets the directory as the
        ' process now holds it rather than the argument text; a directory that doesn't exist makes
        ' the setter throw.
        System.Environment.CurrentDirectory = strCurrentDirectory
        KhSetCurrentDirectory = System.Environment.CurrentDirectory
    End Function
    ''' <summary>
    ''' 获取磁盘序列号
    ''' </summary>
    ''' <returns>磁盘序列号</returns>
    Public Shared Function KhDiskSerialNumber(ByVal strDiskRoot As String) As Long
        Dim lngVolumeNameSize As Integer
        Dim lngVolumeSerialNumber As Long
        Dim lngMaximumComponentLength As Long
        Dim lngFileSystemFlags As Long
        Dim strVolumeName As String
        Dim strFileSystemNameBuffer As String

        strVolumeName = Space(254)
        strFileSystemNameBuffer = Space(254)
        lngVolumeNameSize = strVolumeName.Length
        ' The serial comes back through lngVolumeSerialNumber; the API's return is ignored, so if
        ' the call writes nothing the result stays 0, the variable's initial value. The name and
        ' file-system buffers are filled but not read.
        PublicAPI.GetVolumeInformation(strDiskRoot, strVolumeName, lngVolumeNameSize, lngVolumeSerialNumber, lngMaximumComponentLength, lngFileSystemFlags, strFileSystemNameBuffer, strFileSystemNameBuffer.Length)
        KhDiskSerialNumber = lngVolumeSerialNumber
    End Function
    ''' <summary>
    ''' 获取注册表信息
    ''' </summary>
    ''' <param name="hMainKey">注册表主键</param>
    ''' <param name="strSubKey">注册表主键下的系统子键位置</param>
    ''' <param name="strKey">系统子键名</param>
    ''' <returns>结果值</returns>
    Public Shared Function KhGetRegValue(ByVal hMainKey As Microsoft.Win32.RegistryHive, ByVal strSubKey As String, ByVal strKey As String) As Object
        Dim objTempRegistryKey As RegistryKey
        Dim strRegistryValue As String

        'hMainKey-Registry.ClassesRoot
        '          Registry.CurrentUser
        '          Registry.LocalMachine
        '          Registry.Users
        '          Registry.PerformanceData
        '          Registry.CurrentConfig
        '          Registry.DynData
        'strSubKey-Registry key
        'strKey-Registry value name.

        Select Case hMainKey
            Case Microsoft.Win32.RegistryHive.ClassesRoot
                objTempRegistryKey = Registry.ClassesRoot.OpenSubKey(strSubKey)
            Case Microsoft.Win32.RegistryHive.CurrentUser
                objTempRegistryKey = Registry.CurrentUser.OpenSubKey(strSubKey)
            Case Microsoft.Win32.RegistryHive.LocalMachine
                objTempRegistryKey = Registry.LocalMachine.OpenSubKey(strSubKey)
            Case Microsoft.Win32.RegistryHive.Users
                objTempRegistryKey = Registry.Users.OpenSubKey(strSubKey)
            Case Microsoft.Win32.RegistryHive.CurrentConfig
                objTempRegistryKey = Registry.CurrentConfig.OpenSubKey(strSubKey)
            Case Microsoft.Win32.RegistryHive.DynData
                objTempRegistryKey = Registry.DynData.OpenSubKey(strSubKey)
            Case Microsoft.Win32.RegistryHive.PerformanceData
                objTempRegistryKey = Registry.PerformanceData.OpenSubKey(strSubKey)
        End Select

        ' If OpenSubKey found no key, or hMainKey matched none of the cases, objTempRegistryKey is
        ' Nothing and GetValue throws, which the empty Catch absorbs; a value that cannot convert
        ' to String is absorbed the same way. In each case strRegistryValue stays Nothing, so the
        ' result is Nothing. Finally closes the key whenever one was opened.
        Try
            strRegistryValue = CType(objTempRegistryKey.GetValue(strKey), String)
        Catch
        Finally
            If Not objTempRegistryKey Is Nothing Then
                objTempRegistryKey.Close()
            End If
        End Try

        KhGetRegValue = strRegistryValue
    End Function
    ''' <summary>
    ''' 设置注册表信息
    ''' </summary>
    ''' <param name="hMainKey">注册表主键</param>
    ''' <param name="strSubKey">注册表主键下的系统子键位置</param>
    ''' <param name="strKey">系统子键名</param>
    ''' <param name="strValue">设置值</param>
    ''' <returns>是否设置成功</returns>
    Public Shared Function KhSetRegValue(ByVal hMainKey As Microsoft.Win32.RegistryHive, ByVal strSubKey As String, ByVal strKey As String, ByVal strValue As String) As Boolean
        Dim objTempRegistryKey As RegistryKey

        'hMainKey-Registry.ClassesRoot
        '          Registry.CurrentUser
        '          Registry.LocalMachine
        '          Registry.Users
        '          Registry.PerformanceData
        '          Registry.CurrentConfig
        '          Registry.DynData
        'strSubKey-Registry key
        'strKey-Registry value name.

        Select Case hMainKey
            ' CreateSubKey opens the key for writing, creating it and missing parents when absent;
            ' it runs before the Try, so an error there, such as lacking rights to the hive,
            ' propagates to the caller instead of returning False.
            Case Microsoft.Win32.RegistryHive.ClassesRoot
                objTempRegistryKey = Registry.ClassesRoot.CreateSubKey(strSubKey)
            Case Microsoft.Win32.RegistryHive.CurrentUser
                objTempRegistryKey = Registry.CurrentUser.CreateSubKey(strSubKey)
            Case Microsoft.Win32.RegistryHive.LocalMachine
                objTempRegistryKey = Registry.LocalMachine.CreateSubKey(strSubKey)
            Case Microsoft.Win32.RegistryHive.Users
                objTempRegistryKey = Registry.Users.CreateSubKey(strSubKey)
            Case Microsoft.Win32.RegistryHive.CurrentConfig
                objTempRegistryKey = Registry.CurrentConfig.CreateSubKey(strSubKey)
            Case Microsoft.Win32.RegistryHive.DynData
                objTempRegistryKey = Registry.DynData.CreateSubKey(strSubKey)
            Case Microsoft.Win32.RegistryHive.PerformanceData
                objTempRegistryKey = Registry.PerformanceData.CreateSubKey(strSubKey)
        End Select

        ' A hive outside the cases leaves the key Nothing, so SetValue throws and the result is
        ' False; any other SetValue failure also returns False.
        Try
            objTempRegistryKey.SetValue(strKey, strValue)
            KhSetRegValue = True
        Catch
            KhSetRegValue = False
        Finally
            If Not objTempRegistryKey Is Nothing Then
                objTempRegistryKey.Close()
            End If
        End Try
    End Function
    ''' <summary>
    ''' 获取配置文件信息
    ''' </summary>
    ''' <param name="strBatch"> 常规配置段名</param>
    ''' <param name="strKey">常规配置项Key</param>
    ''' <param name="strProFileName">配置文件（通常为Ini后缀文件)</param>
    ''' <param name="strDefault">默认值,不要返回Null,因为Null值传到API里面的时候会变成Empty</param>
    ''' <returns>执行完毕后的返回值</returns>
    Public Shared Function KhGetProFileString(ByVal strBatch As String, ByVal strKey As String, ByVal strProFileName As String, ByVal strDefault As String) As String
        Dim strBuf As String
        Dim lngSize As Integer

        ' The 128-character buffer caps the value: the API copies at most 127 characters plus a
        ' terminator, so longer entries come back cut. When the section or key is missing the API
        ' fills the buffer with strDefault. The character count returned into lngSize is not used.
        strBuf = Space(128)
        lngSize = PublicAPI.GetPrivateProfileString(strBatch, strKey, strDefault, strBuf, strBuf.Length, strProFileName)
        KhGetProFileString = PublicString.KhTrim(strBuf, 0)
    End Function
    ''' <summary>
    ''' 写入配置文件信息
    ''' </summary>
    ''' <param name="strBatch">常规配置段名称</param>
    ''' <param name="strKey">常规配置项Key</param>
    ''' <param name="strProFileName">配置文件（通常为Ini)</param>
    ''' <param name="strValue">常规配置项Value</param>
    ''' <returns>执行完毕后的返回值</returns>
    Public Shared Function KhWriteProFileString(ByVal strBatch As String, ByVal strKey As String, ByVal strProFileName As String, ByVal strValue As String) As Long
        ' Returns the API result unchanged; WritePrivateProfileString gives nonzero on success and
        ' zero on failure.
        KhWriteProFileString = PublicAPI.WritePrivateProfileString(strBatch, strKey, strValue, strProFileName)
    End Function
    ''' <summary>
    ''' 查找窗口
    ''' </summary>
    ''' <param name="strTextSubstr">窗口文本内容</param>
    ''' <returns>窗口句柄</returns>
    Public Shared Function KHFindWindowsText(ByVal strTextSubstr As String) As Integer
        Dim lHwnd As Integer
        Dim strText As String

        KHFindWindowsText = 0
        ' Walks the top-level windows: the first child of the desktop, then each next sibling,
        ' until GetWindow returns 0. Returns the first window whose title contains strTextSubstr,
        ' or 0 when none does.
        lHwnd = PublicAPI.GetWindow(PublicAPI.GetDesktopWindow, GW_CHILD)
        While lHwnd > 0
            strText = Space(255)
            PublicAPI.GetWindowText(lHwnd, strText, strText.Length)
            strText = UCase(PublicString.KhTrim(strText, 0))
            ' Both sides are upper-cased, so matching ignores case, and untitled windows are
            ' skipped by the length test. An empty strTextSubstr has IndexOf 0, so it matches the
            ' first window with any title.
            If Len(strText) > 0 And (strText.IndexOf(UCase(strTextSubstr)) >= 0) Then
                KHFindWindowsText = lHwnd
                Exit While
            End If
            lHwnd = PublicAPI.GetWindow(lHwnd, GW_HWNDNEXT)
        End While
    End Function
    ''' <summary>
    ''' 创建C盘为软件用户号
    ''' </summary>
    ''' <returns>软件用户号</returns>
    Public Shared Function KhSoftUserNumber() As String
        ' Shorthand that fixes the drive to C:\.
        KhSoftUserNumber = KhSoftUserNumber("C:\")
    End Function
    ''' <summary>
    ''' 创建指定盘为软件用户号
    ''' </summary>
    ''' <returns>软件用户号</returns>
    Public Shared Function KhSoftUserNumber(ByVal strDiskRoot As String) As String
        Dim i As Long
        Dim lngNumber As Long
        Dim lngPrime As Long
        Dim strDisk As String
        Dim strTemp As String

        ' The serial becomes decimal digits and each digit d at 0-based position i becomes ((d + i
        ' + 1) * p) Mod 10, where p is the (i+1)-th prime: 2, 3, 5 and so on. Results are
        ' prepended, so they come out reversed. Serial 123: (1+0+1)*2=4, (2+1+1)*3=12 gives 2,
        ' (3+2+1)*5=30 gives 0, result "024". The output has as many digits as the serial.
        lngNumber = KhDiskSerialNumber(strDiskRoot)
        strDisk = LTrim(lngNumber)
        strTemp = ""
        lngPrime = 1
        For i = 0 To strDisk.Length - 1
            lngPrime = KhPrimeNumber(lngPrime)
            ' Str$ puts a leading space before a non-negative number and LTrim removes it, so each
            ' step adds exactly one digit character.
            strTemp = LTrim(Str$(((Val(strDisk.Substring(i, 1)) + i + 1) * lngPrime) Mod 10)) + strTemp
        Next
        KhSoftUserNumber = strTemp
    End Function
    ''' <summary>
    ''' 获取质数
    ''' </summary>
    ''' <returns>质数</returns>
    Public Shared Function KhPrimeNumber(ByVal lngPrimeNumber As Long) As Long
        Dim lngNumber As Long
        Dim i As Boolean
        Dim lngDivisor As Long


        lngNumber = lngPrimeNumber
        ' Returns the smallest prime strictly greater than lngPrimeNumber by testing n+1, n+2 and
        ' so on with trial division by every number from 2 to n-1: 1 gives 2, 2 gives 3, 7 gives
        ' 11. i True means keep searching; candidates of 1 or less leave it True, so 0 or a
        ' negative start still ends at 2.
        i = True
        While i = True
            lngNumber = lngNumber + 1
            If lngNumber > 1 Then
                ' 2 has no divisors in the range 2 to 1, so it is accepted directly.
                If lngNumber = 2 Then Exit While
                i = False
                For lngDivisor = 2 To lngNumber - 1
                    If lngNumber Mod lngDivisor = 0 Then
                        i = True
                        Exit For
                    End If
                Next
            End If
        End While
        KhPrimeNumber = lngNumber
    End Function
    ''' <summary>
    ''' 创建软件序列号
    ''' </summary>
    ''' <param name="strSoftUserNumber">软件用户号</param>
    ''' <returns>软件序列号</returns>
    Public Shared Function KhSoftSerialNumber(ByVal strSoftUserNumber As String) As String
        Dim i As Long
        Dim strDisk As String
        Dim lngPrime As Long
        Dim strTemp As String

        strDisk = strSoftUserNumber
        strTemp = ""
        lngPrime = 1
        For i = 0 To strDisk.Length - 1
            lngPrime = KhPrimeNumber(lngPrime)
            ' Same digit mapping as KhSoftUserNumber but appended, so order is kept. For "024":
            ' (0+0+1)*2=2, (2+1+1)*3=12 gives 2, (4+2+1)*5=35 gives 5, result "225". Val reads a
            ' non-digit character as 0, and an empty input returns an empty string.
            strTemp = strTemp + LTrim(Str$(((Val(strDisk.Substring(i, 1)) + i + 1) * lngPrime) Mod 10))
        Next
        KhSoftSerialNumber = strTemp
    End Function
    ''' <summary>
    ''' 执行外部程序
    ''' </summary>
    ''' <param name="strFileName">要运行的文件的名字或程序名</param>
    ''' <param name="intDelaySecord">延时N秒后自动关闭对话窗体(小于0窗口则不自动关闭)</param>
    ''' <returns>是否执行了外部程序</returns>
    Public Shared Function KhShellExecute(ByVal strFileName As String, ByVal intDelaySecord As Integer) As Boolean
        Dim intIndex As Integer
        Dim intTempIndex As Integer
        Dim lngResult As Integer
        Dim lngTemp As Integer
        Dim strClassNameSub As String

        ' A file that doesn't exist returns False without searching or launching.
        If File.Exists(strFileName) = True Then
            intTempIndex = InStrRev(strFileName, "\", , CompareMethod.Text)
            intIndex = InStrRev(strFileName, ".", , CompareMethod.Text)
            ' Cuts out the file name without extension from the 1-based positions of the last
            ' backslash and the last dot: "C:\Tools\calc.exe" gives 9 and 14, so Substring(9, 4)
            ' is "calc". The name needs a dot after its last backslash; without one the length
            ' goes negative and Substring throws.
            strClassNameSub = strFileName.Substring(intTempIndex, intIndex - intTempIndex - 1)
            ' That name is matched against window titles: if any titled window already contains
            ' it, nothing is launched and False is returned.
            If KHFindWindowsText(strClassNameSub) = 0 Then
                lngTemp = 0
                PublicAPI.ShellExecute(lngTemp, "Open", strFileName, "", "", SW_SHOWNORMAL)
                ' Only a positive delay closes the window, so 0 acts like a negative value. After
                ' waiting intDelaySecord * 1000 through PublicDate.KHDelay, the title search runs
                ' again and WM_CLOSE is posted to the first match, which can be any window whose
                ' title contains the name. PostMessage does not wait for the window to close.
                If intDelaySecord > 0 Then
                    PublicDate.KHDelay(intDelaySecord * 1000)
                    lngTemp = KHFindWindowsText(strClassNameSub)
                    If lngTemp <> 0 Then
                        lngResult = PublicAPI.PostMessage(lngTemp, WM_CLOSE, 0, 0)
                    End If
                End If
                ' True means ShellExecute was called; its own result is not checked.
                KhShellExecute = True
            Else
                KhShellExecute = False
            End If
        Else
            KhShellExecute = False
        End If
    End Function
    ''' <summary>
    ''' 增加新的打印表单
    ''' </summary>
    ''' <param name="strPrintName">打印机名</param>
    ''' <param name="FormSize">表单大小</param>
    ''' <param name="FormName">表单名称</param>
    ''' <returns>A null result denotes that the form could not be added.</returns>
    Public Shared Function KHAddNewPrintForm(ByVal strPrintName As String, ByVal FormSize As PublicAPI.SIZEL, ByVal FormName As String) As String
        Dim info As PublicAPI.FORM_INFO_1
        Dim hPrinter As IntPtr
        Dim result As Long

        'Open the printer.
        PublicAPI.OpenPrinter(strPrintName, hPrinter, 0)

        ' Flags 0 and an imageable area from 0,0 to the form size make the whole page printable.
        ' The OpenPrinter result is not checked, so a failure to open shows up only through
        ' AddForm's result.
        info = New PublicAPI.FORM_INFO_1()
        info.Flags = 0
        info.pName = FormName
        info.Size = FormSize
        info.ImageableArea.Right = FormSize.cx      'in microns (1/1000 mm)
        info.ImageableArea.Bottom = FormSize.cy     'ditto

        ' AddForm takes a pointer, so the structure, form name included, is marshaled into
        ' unmanaged memory sized by Marshal.SizeOf.
        Dim pForm As IntPtr = Marshal.AllocHGlobal(Marshal.SizeOf(info))
        Marshal.StructureToPtr(info, pForm, False)

        'Add the form, passing the printer, 
        'the form descriptor level (we'll be using a 
        'FORM_INFO_1), and the address of the FORM_INFO_1
        'structure.
        result = PublicAPI.AddForm(hPrinter, 1, pForm)
        ' The unmanaged copy, with its copy of the form name, is freed right after AddForm and
        ' before the result is checked, so it is released whether the call worked or failed.
        Marshal.DestroyStructure(pForm, GetType(PublicAPI.FORM_INFO_1))
        Marshal.FreeHGlobal(pForm)

        ' The printer handle is closed on both paths before the result is tested; the name
        ' returned on success is the managed info.pName, equal to FormName.
        PublicAPI.ClosePrinter(hPrinter)
        hPrinter = IntPtr.Zero

        'If the result is 0, the call failed.
        If result = 0 Then
            Return Nothing
        End If

        'Return the actual name of the added form.
        Return info.pName

    End Function
    ''' <summary>
    ''' Maps a shortcut name to an integer through a fixed table; the name is upper-cased first, so
    ''' "ctrl+c" and "CTRL+C" match. A Nothing argument makes ToUpper throw.
    ''' </summary>
    Public Shared Function GetShortCutKeyValueByName(ByVal ShortCutKeyName As String) As Integer
        ' The codes follow a pattern a new entry must keep: &H10000 for SHIFT, &H20000 for CTRL,
        ' &H30000 for CTRL+SHIFT or &H40000 for ALT, plus a low part that for digits and letters
        ' is the character code (&H30-&H39, &H41-&H5A) and for F1-F12 runs &H70-&H7B. CTRL+SHIFT+Z
        ' is &H30000 + &H5A = &H3005A.
        Select Case ShortCutKeyName.ToUpper
            Case "ALT+0"
                Return &H40030
            Case "ALT+1"
                Return &H40031
            Case "ALT+2"
                Return &H40032
            Case "ALT+3"
                Return &H40033
            Case "ALT+4"
                Return &H40034
            Case "ALT+5"
                Return &H40035
            Case "ALT+6"
                Return &H40036
            Case "ALT+7"
                Return &H40037
            Case "ALT+8"
                Return &H40038
            Case "ALT+9"
                Return &H40039
            Case "ALT+BACKSPACE"
                Return &H40008
            Case "ALT+F1"
                Return &H40070
            Case "ALT+F10"
                Return &H40079
            Case "ALT+F11"
                Return &H4007A
            Case "ALT+F12"
                Return &H4007B
            Case "ALT+F2"
                Return &H40071
            Case "ALT+F3"
                Return &H40072
            Case "ALT+F4"
                Return &H40073
            Case "ALT+F5"
                Return &H40074
            Case "ALT+F6"
                Return &H40075
            Case "ALT+F7"
                Return &H40076
            Case "ALT+F8"
                Return &H40077
            Case "ALT+F9"
                Return &H40078
            Case "CTRL+0"
                Return &H20030
            Case "CTRL+1"
                Return &H20031
            Case "CTRL+2"
                Return &H20032
            Case "CTRL+3"
                Return &H20033
            Case "CTRL+4"
                Return &H20034
            Case "CTRL+5"
                Return &H20035
            Case "CTRL+6"
                Return &H20036
            Case "CTRL+7"
                Return &H20037
            Case "CTRL+8"
                Return &H20038
            Case "CTRL+9"
                Return &H20039
            Case "CTRL+A"
                Return &H20041
            Case "CTRL+B"
                Return &H20042
            Case "CTRL+C"
                Return &H20043
            Case "CTRL+D"
                Return &H20044
            Case "CTRL+DELETE"
                Return &H2002E
            Case "CTRL+E"
                Return &H20045
            Case "CTRL+F"
                Return &H20046
            Case "CTRL+F1"
                Return &H20070
            Case "CTRL+F10"
                Return &H20079
            Case "CTRL+F11"
                Return &H2007A
            Case "CTRL+F12"
                Return &H2007B
            Case "CTRL+F2"
                Return &H20071
            Case "CTRL+F3"
                Return &H20072
            Case "CTRL+F4"
                Return &H20073
            Case "CTRL+F5"
                Return &H20074
            Case "CTRL+F6"
                Return &H20075
            Case "CTRL+F7"
                Return &H20076
            Case "CTRL+F8"
                Return &H20077
            Case "CTRL+F9"
                Return &H20078
            Case "CTRL+G"
                Return &H20047
            Case "CTRL+H"
                Return &H20048
            Case "CTRL+I"
                Return &H20049
            Case "CTRL+INSERT"
                Return &H2002D
            Case "CTRL+J"
                Return &H2004A
            Case "CTRL+K"
                Return &H2004B
            Case "CTRL+L"
                Return &H2004C
            Case "CTRL+M"
                Return &H2004D
            Case "CTRL+N"
                Return &H2004E
            Case "CTRL+O"
                Return &H2004F
            Case "CTRL+P"
                Return &H20050
            Case "CTRL+Q"
                Return &H20051
            Case "CTRL+R"
                Return &H20052
            Case "CTRL+S"
                Return &H20053
            Case "CTRL+SHIFT+0"
                Return &H30030
            Case "CTRL+SHIFT+1"
                Return &H30031
            Case "CTRL+SHIFT+2"
                Return &H30032
            Case "CTRL+SHIFT+3"
                Return &H30033
            Case "CTRL+SHIFT+4"
                Return &H30034
            Case "CTRL+SHIFT+5"
                Return &H30035
            Case "CTRL+SHIFT+6"
                Return &H30036
            Case "CTRL+SHIFT+7"
                Return &H30037
            Case "CTRL+SHIFT+8"
                Return &H30038
            Case "CTRL+SHIFT+9"
                Return &H30039
            Case "CTRL+SHIFT+A"
                Return &H30041
            Case "CTRL+SHIFT+B"
                Return &H30042
            Case "CTRL+SHIFT+C"
                Return &H30043
            Case "CTRL+SHIFT+D"
                Return &H30044
            Case "CTRL+SHIFT+E"
                Return &H30045
            Case "CTRL+SHIFT+F"
                Return &H30046
            Case "CTRL+SHIFT+F1"
                Return &H30070
            Case "CTRL+SHIFT+F10"
                Return &H30079
            Case "CTRL+SHIFT+F11"
                Return &H3007A
            Case "CTRL+SHIFT+F12"
                Return &H3007B
            Case "CTRL+SHIFT+F2"
                Return &H30071
            Case "CTRL+SHIFT+F3"
                Return &H30072
            Case "CTRL+SHIFT+F4"
                Return &H30073
            Case "CTRL+SHIFT+F5"
                Return &H30074
            Case "CTRL+SHIFT+F6"
                Return &H30075
            Case "CTRL+SHIFT+F7"
                Return &H30076
            Case "CTRL+SHIFT+F8"
                Return &H30077
            Case "CTRL+SHIFT+F9"
                Return &H30078
            Case "CTRL+SHIFT+G"
                Return &H30047
            Case "CTRL+SHIFT+H"
                Return &H30048
            Case "CTRL+SHIFT+I"
                Return &H30049
            Case "CTRL+SHIFT+J"
                Return &H3004A
            Case "CTRL+SHIFT+K"
                Return &H3004B
            Case "CTRL+SHIFT+L"
                Return &H3004C
            Case "CTRL+SHIFT+M"
                Return &H3004D
            Case "CTRL+SHIFT+N"
                Return &H3004E
            Case "CTRL+SHIFT+O"
                Return &H3004F
            Case "CTRL+SHIFT+P"
                Return &H30050
            Case "CTRL+SHIFT+Q"
                Return &H30051
            Case "CTRL+SHIFT+R"
                Return &H30052
            Case "CTRL+SHIFT+S"
                Return &H30053
            Case "CTRL+SHIFT+T"
                Return &H30054
            Case "CTRL+SHIFT+U"
                Return &H30055
            Case "CTRL+SHIFT+V"
                Return &H30056
            Case "CTRL+SHIFT+W"
                Return &H30057
            Case "CTRL+SHIFT+X"
                Return &H30058
            Case "CTRL+SHIFT+Y"
                Return &H30059
            Case "CTRL+SHIFT+Z"
                Return &H3005A
            Case "CTRL+T"
                Return &H20054
            Case "CTRL+U"
                Return &H20055
            Case "CTRL+V"
                Return &H20056
            Case "CTRL+W"
                Return &H20057
            Case "CTRL+X"
                Return &H20058
            Case "CTRL+Y"
                Return &H20059
            Case "CTRL+Z"
                Return &H2005A
            Case "DELETE"
                Return &H2E
            Case "F1"
                Return &H70
            Case "F10"
                Return &H79
            Case "F11"
                Return &H7A
            Case "F12"
                Return &H7B
            Case "F2"
                Return &H71
            Case "F3"
                Return &H72
            Case "F4"
                Return &H73
            Case "F5"
                Return &H74
            Case "F6"
                Return &H75
            Case "F7"
                Return &H76
            Case "F8"
                Return &H77
            Case "F9"
                Return &H78
            Case "INSERT"
                Return &H2D
            Case "SHIFT+DELETE"
                Return &H1002E
            Case "SHIFT+F1"
                Return &H10070
            Case "SHIFT+F10"
                Return &H10079
            Case "SHIFT+F11"
                Return &H1007A
            Case "SHIFT+F12"
                Return &H1007B
            Case "SHIFT+F2"
                Return &H10071
            Case "SHIFT+F3"
                Return &H10072
            Case "SHIFT+F4"
                Return &H10073
            Case "SHIFT+F5"
                Return &H10074
            Case "SHIFT+F6"
                Return &H10075
            Case "SHIFT+F7"
                Return &H10076
            Case "SHIFT+F8"
                Return &H10077
            Case "SHIFT+F9"
                Return &H10078
            Case "SHIFT+INSERT"
                Return &H1002D
            ' Any name not listed returns 0, including combinations such as ALT+A or
            ' CTRL+SHIFT+DELETE and a reordered modifier such as SHIFT+CTRL+A.
            Case Else
                Return 0
        End Select
    End Function
End Class
