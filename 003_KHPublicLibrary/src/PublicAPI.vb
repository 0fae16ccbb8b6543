''' <summary>
''' Gathers Win32 declarations for use from .NET: Declare functions bound to the ANSI ("A") entry
''' points of kernel32, user32, winmm, shell32 and winspool, plus the constants and structures they
''' take. The class holds no state. Functions that return text write into a String passed ByVal, so
''' callers must pre-size that buffer and trim the result to the returned length. Printer forms
''' follow a fixed order: OpenPrinter yields a handle, AddForm uses it with a marshalled
''' FORM_INFO_1, and ClosePrinter releases it.
''' </summary>
Public NotInheritable Class PublicAPI

#Region "Dlls"
    ''' <summary>
    ''' The name buffers are filled in place, while the serial number, component length and flags
    ''' come back through ByRef Integers. A nonzero result means success.
    ''' </summary>
    Public Declare Function GetVolumeInformation Lib "kernel32" Alias "GetVolumeInformationA" (ByVal lpRootPathName As String, ByVal lpVolumeNameBuffer As String, ByVal nVolumeNameSize As Integer, ByRef lpVolumeSerialNumber As Integer, ByRef lpMaximumComponentLength As Integer, ByRef lpFileSystemFlags As Integer, ByVal lpFileSystemNameBuffer As String, ByVal nFileSystemNameSize As Integer) As Integer
    ''' <summary>
    ''' Returns the number of characters copied, which callers use to cut the padded buffer.
    ''' </summary>
    Public Declare Function GetWindowsDirectory Lib "kernel32" Alias "GetWindowsDirectoryA" (ByVal lpBuffer As String, ByVal nSize As Integer) As Integer
    Public Declare Function GetTempPath Lib "kernel32" Alias "GetTempPathA" (ByVal nBufferLength As Integer, ByVal lpBuffer As String) As Integer
    ''' <summary>
    ''' Flags combine by Or, so SND_FILENAME Or SND_ASYNC gives &amp;H20001 and plays a file without
    ''' blocking.
    ''' </summary>
    Public Declare Function sndPlaySound Lib "winmm.dll" Alias "sndPlaySoundA" (ByVal lpszSoundName As String, ByVal uFlags As Integer) As Integer

    Public Const SND_FILENAME = &H20000  ' name is a file name
    Public Const SND_ASYNC = &H1        '   play asynchronously
#End Region

#Region "kernel32"

    ''' <summary>
    ''' As an unsigned 32-bit timeout, -1 is 0xFFFFFFFF, meaning wait without limit.
    ''' </summary>
    Public Const INFINITE = -1
    Public Const SYNCHRONIZE = &H100000

    ''' <summary>
    ''' lpDefault is copied when the key is absent. The result counts copied characters without the
    ''' terminating null.
    ''' </summary>
    Public Declare Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
    Public Declare Function WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String) As Integer

#End Region

#Region "user32"
    Public Const SW_SHOWNORMAL = 1
    Public Const SW_SHOWMINIMIZED = 2
    Public Const SW_SHOWMAXIMIZED = 3
    Public Const SW_SHOWNOACTIVATE = 4
    Public Const SW_SHOW = 5
    Public Const SW_SHOWMINNOACTIVE = 7
    Public Const SW_SHOWNA = 8
    Public Const SW_SHOWDEFAULT = 10

    Public Const GW_HWNDNEXT = 2
    Public Const GW_CHILD = 5


    ''' <summary>
    ''' Declared Int16, it widens to Integer when passed as wMsg to PostMessage.
    ''' </summary>
    Public Const WM_CLOSE As Int16 = &H10

    ''' <summary>
    ''' Queues the message and returns at once, without waiting for the window to handle it.
    ''' </summary>
    Public Declare Function PostMessage Lib "user32" Alias "PostMessageA" (ByVal hwnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
    Public Declare Function GetDesktopWindow Lib "user32" Alias "GetDesktopWindow" () As Integer
    ''' <summary>
    ''' Starting from GetDesktopWindow with GW_CHILD, then repeating GW_HWNDNEXT, walks the
    ''' top-level windows until zero is returned.
    ''' </summary>
    Public Declare Function GetWindow Lib "user32" Alias "GetWindow" (ByVal hwnd As Integer, ByVal wCmd As Integer) As Integer
    Public Declare Function GetWindowText Lib "user32" Alias "GetWindowTextA" (ByVal hwnd As Integer, ByVal lpString As String, ByVal cch As Integer) As Integer

    Public Const MOUSEEVENTF_LEFTDOWN = &H2

#End Region

#Region "shell32"
    Public Declare Function ShellExecute Lib "shell32.dll" Alias "ShellExecuteA" (ByVal hwnd As Integer, ByVal lpOperation As String, ByVal lpFile As String, ByVal lpParameters As String, ByVal lpDirectory As String, ByVal nShowCmd As Integer) As Integer
#End Region

#Region "Registry"

    '-- winnt.h -- registry access rights
    Public Const READ_CONTROL = &H20000
    Public Const STANDARD_RIGHTS_READ = READ_CONTROL
    Public Const PROCESS_QUERY_INFORMATION = &H400
    Public Const KEY_QUERY_VALUE = &H1
    Public Const KEY_ENUMERATE_SUB_KEYS = &H8
    Public Const KEY_NOTIFY = &H10
    ''' <summary>
    ''' Worked value: &amp;H1 Or &amp;H1 Or &amp;H8 Or &amp;H10 Or &amp;H20000 = &amp;H20019.
    ''' </summary>
    Public Const KEY_READ = &H1 Or KEY_QUERY_VALUE Or KEY_ENUMERATE_SUB_KEYS Or KEY_NOTIFY Or STANDARD_RIGHTS_READ
    Public Const ERROR_SUCCESS = 0&

#End Region

#Region "winspool driver"
    ''' <summary>
    ''' On success, phPrinter receives the handle that AddForm and ClosePrinter take. pDefault is an
    ''' Integer, so 0 passes no defaults.
    ''' </summary>
    Public Declare Function OpenPrinter Lib "winspool.drv" Alias "OpenPrinterA" ( _
    ByVal pPrinterName As String, ByRef phPrinter As IntPtr, ByVal pDefault As Integer) _
    As Boolean

    Public Declare Function ClosePrinter Lib "winspool.drv" Alias "ClosePrinter" (ByVal hPrinter As IntPtr) As Boolean

    ''' <summary>
    ''' Level 1 tells the spooler that pForm points to a FORM_INFO_1 already marshalled into
    ''' unmanaged memory.
    ''' </summary>
    Public Declare Function AddForm Lib "winspool.drv" Alias "AddFormA" (ByVal hPrinter As IntPtr, _
                            ByVal Level As Integer, _
                            ByVal pForm As IntPtr _
                            ) As Integer

#End Region

#Region "API Type"
    Public Structure FORM_INFO_1
        Dim Flags As Integer
        ''' <summary>
        ''' Marshalled as an ANSI string pointer, to match the AddFormA entry point.
        ''' </summary>
        <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPStr)> Dim pName As String
        Dim Size As SIZEL
        Dim ImageableArea As RECTL
    End Structure

    Public Structure SIZEL
        Dim cx As Integer
        Dim cy As Integer
    End Structure

    Public Structure RECTL
        Dim Left As Integer
        Dim Top As Integer
        Dim Right As Integer
        Dim Bottom As Integer
    End Structure
#End Region

End Class
