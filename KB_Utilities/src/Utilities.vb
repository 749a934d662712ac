' Holds the registry key and value names, defaults, file names, resource ids and Win32
' declarations that the rest of the program shares, and builds the registry key paths at start-up.
' Main picks one root prefix, either read from HKLM or the fixed gPSTLOCTR_KEY, depending on
' objParent.miParent, and joins it with fixed sub-paths into the public key fields; code that
' reads those fields expects Main to have run first. checkKBSelectionExists combines
' AppendBackSlash and TACHelpInformation to look for the selection file under the server path and
' explain its absence. GetString reads INI entries through the Win32 profile API, GetResString
' fetches message text by the numeric ids in ResourceIds, and most Catch blocks compose their
' error text in the shared gstrMsg field.
Option Strict Off
Option Explicit On
Imports Microsoft.Win32
Imports KB_Resource.CResource
Imports System.Text

''' <summary>
''' Shared constants and start-up state, plus the helpers that use them; Main fills the key-path
''' fields declared below.
''' </summary>
Module Utilities
    ''' <summary>
    ''' Root prefix chosen by Main; every key path it builds is this string followed by a relative
    ''' path, so it must end with a backslash for the joined paths to be well formed.
    ''' </summary>
    Private sPSTLocater As String 'String to store PST_LOCATER value

#Region " Registry Constants "

    '*******************************************************************************
    '
    ' Registry Constants
    '
    '*******************************************************************************
    Public Const gHKEY_CURRENT_USER As Integer = &H80000001
    ''' <summary>
    ''' The two hive handles are declared under three names each (g-, plain and enu- prefixes) with
    ''' identical values, so any of the names can be used interchangeably.
    ''' </summary>
    Public Const gHKEY_LOCAL_MACHINE As Integer = &H80000002
    Public Const gHKLM_NAME As String = "HKEY_LOCAL_MACHINE"
    Public Const gHKCU_NAME As String = "HKEY_CURRENT_USER"
    Public Const HKEY_CURRENT_USER As Integer = gHKEY_CURRENT_USER
    Public Const HKEY_LOCAL_MACHINE As Integer = gHKEY_LOCAL_MACHINE
    Public Const enuHKEY_CURRENT_USER As Integer = gHKEY_CURRENT_USER
    Public Const enuHKEY_LOCAL_MACHINE As Integer = gHKEY_LOCAL_MACHINE

    Private Const gSYNCHRONIZE As Integer = &H100000
    Private Const gSTANDARD_RIGHTS_READ As Integer = &H20000
    Private Const gSTANDARD_RIGHTS_WRITE As Integer = &H20000

    Private Const gKEY_QUERY_VALUE As Short = &H1
    Private Const gKEY_SET_VALUE As Short = &H2
    Private Const gKEY_CREATE_SUB_KEY As Short = &H4
    Private Const gKEY_ENUMERATE_SUB_KEYS As Short = &H8
    Private Const gKEY_NOTIFY As Short = &H10
    ''' <summary>
    ''' System default locale and the LCTYPE for the English language name, passed to the
    ''' GetLocaleInfo declaration below.
    ''' </summary>
    Public Const gLOCALE_SYSTEM_DEFAULT As Short = &H800
    Public Const gLOCALE_SENGLANGUAGE As Short = 4097
    Public Const CSIDL_PERSONAL As Short = 5
    Public Const gKEY_READ As Boolean = True
    Public Const gKEY_WRITE As Boolean = True

    ''' <summary>
    ''' Registry data-type codes: 0 is used here for string data and 4 for DWORD data.
    ''' </summary>
    Public Const gREG_SZ As Short = 0
    Public Const gREG_DWORD As Short = 4

    ''' <summary>
    ''' Font style values are bit flags, so fsITALIC_BOLD (6) is fsITALIC (2) Or fsBOLD (4);
    ''' fsREGULAR (1) is a separate value, not the absence of flags.
    ''' </summary>
    Public Enum enumFONTSETTING
        fsREGULAR = 1
        fsITALIC = 2
        fsBOLD = 4
        fsITALIC_BOLD = 6
    End Enum

    Public Const gERROR_NONE As Short = 0

    Public Const strDateSeparator As String = "/"
    ''' <summary>
    ''' Custom error numbers placed above the ranges used by the resource ids in ResourceIds.
    ''' </summary>
    Public Const gERR_IN_FIRST_ARGUMENT As Short = 2001
    Public Const gERR_ARGUMENT_NOT_PASSED As Short = 2002
    '
    '*******************************************************************************
    '
    ' Drive Type
    '
    '*******************************************************************************
    Public Const gDRIVE_REMOVABLE As Short = 2
    ''' <summary>
    ''' These values match what GetDriveType returns for each drive kind, so its result can be
    ''' compared directly; the unprefixed names are aliases with the same values.
    ''' </summary>
    Public Const gDRIVE_FIXED As Short = 3
    Public Const gDRIVE_REMOTE As Short = 4
    Public Const gDRIVE_CDROM As Short = 5
    Public Const gDRIVE_RAMDISK As Short = 6
    Public Const DRIVE_REMOVABLE As Short = gDRIVE_REMOVABLE
    Public Const DRIVE_FIXED As Short = gDRIVE_FIXED
    Public Const DRIVE_REMOTE As Short = gDRIVE_REMOTE
    Public Const DRIVE_CDROM As Short = gDRIVE_CDROM
    Public Const DRIVE_RAMDISK As Short = gDRIVE_RAMDISK

    Public Const glngUserLength As Short = 256

    Public Const gUSER_NOT_FOUND As Short = 0

    ''To be used in Api function GetSystemMetrics
    ''for getting screen resolution
    Public Const gSM_CXSCREEN As Short = 0
    Public Const gSM_CYSCREEN As Short = 1
    Public Const SM_CXSCREEN As Short = gSM_CXSCREEN
    Public Const SM_CYSCREEN As Short = gSM_CYSCREEN

    '*******************************************************************************
    '
    ' Boolean Constants
    '
    '*******************************************************************************
    Public Const gTRUE As String = "True"
    Public Const gFALSE As String = "False"
    Public Const gSEMICOLON As String = ";"

    ''' <summary>
    ''' Subkey under HKEY_LOCAL_MACHINE that Main opens to read the root prefix when running under a
    ''' Windows parent.
    ''' </summary>
    Public Const gPSTLOCATER_KEY As String = "SOFTWARE\PST_Locater"
    Public Const gPSTLOCATER_VALUENAME As String = ""

    ''' <summary>
    ''' Relative path, ending in a backslash, that Main inserts between the root prefix and each
    ''' section name such as "Options" or "Search".
    ''' </summary>
    Private Const gKBKEY As String = "PST\Knowledge Builder\"
    Public Const gADOBE_AVALERT As String = "Software\Adobe\Acrobat Reader\6.0\AVAlert\cCheckbox\"
    Public Const gIEXITWITHEXTERNALDOCSOPEN As String = "iexitWithExternalDocsOpen"

    '*******************************************************************************
    '
    ' Registry HKCU Key String
    '
    '*******************************************************************************
    Public gHKCU_Option_Key As String
    ''' <summary>
    ''' Value names and defaults in the following blocks pair with the key-path fields filled by
    ''' Main; a value name is only meaningful under its own key.
    ''' </summary>
    Public Const gHKCU_OPTION_THEME_VALUENAME As String = "Theme"

    '*******************************************************************************
    '
    ' Registry HKCU Content Key String
    '
    '*******************************************************************************

    Public Const gHKCU_FRAME_SIZE_VALUENAME As String = "FrameSize"
    ''' <summary>
    ''' Default frame width used when the FrameSize value is absent.
    ''' </summary>
    Public Const gHKCU_FRAME_SIZE_DEFAULT As Integer = 309

    ''' <summary>
    ''' Opening fragments of HTML frameset and frame tags and of the cols attribute, kept as plain
    ''' text for string matching.
    ''' </summary>
    Public Const gFRAMESET As String = "<frameset"
    Public Const gFRAME As String = "<frame"
    Public Const gCOLUMNS As String = "cols="

    Public Const gHKCU_SEARCH_SEARCH_RESULT_LENGTH_DEFAULT As Integer = 4000
    '*******************************************************************************
    '
    ' Registry HKCU BgColor Key String
    '
    '*******************************************************************************
    Public gHKCU_BgColor_Key As String
    Public Const gHKCU_BGCOLOR_COLOR_VALUENAME As String = "Color"
    'Light Blue
    Public Const gHKCU_BGCOLOR_DEFAULT As Integer = 13554133

    '*******************************************************************************
    '
    ' Registry HKCU Font Key String
    '
    '*******************************************************************************
    Public gHKCU_Font_Key As String
    Public Const gHKCU_FONT_SIZE_VALUENAME As String = "Size"
    Public Const gHKCU_FONT_TYPE_VALUENAME As String = "Type"
    Public Const gHKCU_FONT_COLOR_VALUENAME As String = "Color"
    Public Const gHKCU_FONT_STYLE_VALUENAME As String = "Style"

    ''' <summary>
    ''' Fallback font settings; the style default of 0 matches none of the enumFONTSETTING values.
    ''' </summary>
    Public Const gHKCU_FONT_SIZE_DEFAULT As Integer = 8
    Public Const gHKCU_FONT_TYPE_DEFAULT As String = "Tahoma"
    'Black
    Public Const gHKCU_FONT_COLOR_DEFAULT As Integer = 10
    Public Const gHKCU_FONT_STYLE_DEFAULT As Integer = 0

    '*******************************************************************************
    '
    ' Registry HKCU Search Key String
    '
    '*******************************************************************************
    Public gHKCU_Search_Key As String

    '*******************************************************************************
    '
    ' Registry HKCU Search Key In Any Order String
    '
    '*******************************************************************************
    Public Const gHKCU_SEARCH_HIDEKB_VALUENAME As String = "Hide_KB"
    ''' <summary>
    ''' Value names under gHKCU_Search_Key; Hide_KB has the same text as the Content one below but
    ''' lives under a different key, so the two are stored separately.
    ''' </summary>
    Public Const gHKCU_SEARCH_INANYORDER_VALUENAME As String = "In Any Order"
    Public Const gHKCU_SEARCH_SHOWADVANCED_VALUENAME As String = "Show Advanced"

    Public Const gHKCU_SEARCH_MATCHCASE_VALUENAME As String = "Match Case"
    Public Const gHKCU_SEARCH_EXACTPHRASE_VALUENAME As String = "Exact Phrase"
    Public Const gHKCU_SEARCH_ANYPART_VALUENAME As String = "Any Part"
    Public Const gHKCU_SEARCH_FUZZYSEARCH_VALUENAME As String = "Fuzzy Search"
    Public Const gHKCU_SEARCH_FUZZYLEVEL_VALUENAME As String = "Fuzzy Level"

    Public Const gHKCU_SEARCH_BYRELEASE_VALUENAME As String = "By Release"
    Public Const gHKCU_SEARCH_HIGHLIGHT_VALUENAME As String = "HitHilightColor"
    Public Const gHKCU_SEARCH_MULTIWORD_VALUENAME As String = "MultiWordSearch"
    Public Const gHKCU_SEARCH_RESULTGRID_VALUENAME As String = "ShowResultGrid"
    Public Const gHKCU_SEARCH_KEYWORDINDEXGRID_VALUENAME As String = "ShowKeywordIndexGrid"

    Public Const gHKCU_SEARCH_HIT_COLUMN_WIDTH As String = "HitColumnWidth"
    Public Const gHKCU_SEARCH_HIT_COUNT_COLUMN_WIDTH As String = "HitCountColumnWidth"
    Public Const gHKCU_SEARCH_SEARCH_RESULT_LENGTH As String = "SearchResultLength"

    Public Const gHKCU_KB_FORM_WIDTH As String = "FormWidth"
    Public Const gHKCU_KB_FORM_HEIGHT As String = "FormHeight"
    Public Const gHKCU_KB_FORM_XCOORDINATE As String = "FormXCoordinate"
    ''' <summary>
    ''' Value names are matched exactly as written, including the lowercase y in this one, so code
    ''' that reads or writes it must use this constant.
    ''' </summary>
    Public Const gHKCU_KB_FORM_YCOORDINATE As String = "FormyCoordinate"

    'all Search class variable defaults
    Public Const gHKCU_SEARCH_FUZZYLEVEL_DEFAULT As Integer = 10
    ''' <summary>
    ''' A field rather than a Const because the value comes from a method call at module
    ''' initialisation; ToOle packs colours as blue-green-red, so Color.Red becomes 255.
    ''' </summary>
    Public gHKCU_SEARCH_HIGHLIGHT_DEFAULT As Integer = Drawing.ColorTranslator.ToOle(Drawing.Color.Red)
    'Default highlighting color
    Public Const gHKCU_SEARCH_MULTIWORD_DEFAULT As Integer = 1
    Public Const gHKCU_SEARCH_HIT_DEFAULT As Integer = 0

    '*******************************************************************************
    '
    ' Registry HK Server Str Key String
    '
    '*******************************************************************************
    Public gHK_Server_Key As String
    ''' <summary>
    ''' Value names read under gHK_Server_Key, which Main builds without a trailing backslash.
    ''' </summary>
    Public Const gHK_SERVER_UNC_VALUENAME As String = "UNC"
    Public Const gHK_SERVER_SERVER_VALUENAME As String = "Server"
    Public Const gHK_SERVER_USERSERVER_VALUENAME As String = "User Server"

    '*******************************************************************************
    '
    ' Registry HKCU Favorites Key String
    '
    '*******************************************************************************
    Public gHKCU_Favorites_Key As String
    ''' <summary>
    ''' Value names under gHKCU_Favorites_Key.
    ''' </summary>
    Public Const gHKCU_FAVORITES_ICONS_VALUENAME As String = "Hide Icons"
    Public Const gHKCU_FAVORITES_FAVORITE_VALUENAME As String = "Hide Favorites"
    Public Const gHKCU_FAVORITES_LOCATION_VALUENAME As String = "Location"

    '*******************************************************************************
    '
    ' Registry HKCU Content Key String
    '
    '*******************************************************************************
    Public gHKCU_Content_Key As String
    'SCR 00000626
    Public Const gHKCU_CONTENT_HIDEKB_VALUENAME As String = "Hide_KB"
    ''' <summary>
    ''' Content visibility flags stored under gHKCU_Content_Key.
    ''' </summary>
    Public Const gHKCU_CONTENT_HIDETOPIC_VALUENAME As String = "Hide_Topic"
    Public Const gHKCU_CONTENT_HIDEICONS_VALUENAME As String = "Hide_Icons"
    Public Const gHKCU_CONTENT_HIDEFAVORITES_VALUENAME As String = "Hide_Favorites"

    '*******************************************************************************
    '
    ' Registry HKLM Favorite Key String
    '
    '*******************************************************************************
    Public gHKLM_KB_KEY As String
    Public gHKLM_KBAU_Key As String

    ''' <summary>
    ''' Value names under gHKLM_KB_KEY; gLOADTREE is grouped with them.
    ''' </summary>
    Public Const gHKLM_KB_CLIENTPATH_VALUENAME As String = "Client"
    Public Const gHKLM_KB_PDFPATH_VALUENAME As String = "PDF"
    Public Const gHKLM_KB_USETYPE_VALUENAME As String = "Use_Type"
    Public Const gHKLM_KB_LANGUAGE_VALUENAME As String = "Language"
    Public Const gHKLM_KB_TREEKBLINK_VALUENAME As String = "Sync_TreeKBLink"
    Public Const gHKLM_KB_CALL_VALUENAME As String = "Call"
    Public Const gHKLM_KB_CALLINFO_VALUENAME As String = "CallInfo"
    Public Const gLOADTREE As String = "LoadTree"

    ''' <summary>
    ''' Value names under gHKLM_KBAU_Key, which Main builds as gHKLM_KB_KEY plus "\KBAU".
    ''' </summary>
    Public Const gHKLM_KBAU_CLIENTKEY_VALUENAME As String = "DefaultClientKey"
    Public Const gHKLM_KBAU_CLIENTPW_VALUENAME As String = "DefaultClientPassword"
    Public Const gHKLM_KBAU_ADMINKEY_VALUENAME As String = "DefaultAdminKey"
    Public Const gHKLM_KBAU_ADMINPW_VALUENAME As String = "DefaultAdminPassword"

    '*******************************************************************************
    '
    ' OCC String Constants
    '
    '*******************************************************************************
    Public Const gMASTER_OCX As String = "KB_Master.dll"
    Public Const gTREE_OCX As String = "KB_Tree.dll"
    Public Const gSEARCH_OCX As String = "KB_Search.dll"
    Public Const gFAVORITES_OCX As String = "KB_Favorites.dll"
    Public Const gOPTIONS_OCX As String = "KB_Options.ocx"
    Public Const gKB_WORD_RETRIEVER_DLL As String = "KB_WordRetriever.dll"
    Public Const gKBAU_CLIENT_OCX As String = "KB_AUClientOCX.ocx"
    Public Const gKB_BRU As String = "KBBackupRestore.exe"
    Public Const gKB_DEVELOPER As String = "KB_Developer.exe"
    Public Const gBIN_FOLDER As String = "Bin"

    ''' <summary>
    ''' Names of the start-up executable, its HTML entry page, and the value name for the all-users
    ''' path.
    ''' </summary>
    Public Const gSTART_APP As String = "StartApp.exe"
    Public Const gINDEX_HTML As String = "index.htm"
    Public Const gALLUSERSPATH As String = "AllUsersPath"

    '*******************************************************************************
    '
    ' KB File System String Constants
    '
    '*******************************************************************************
    Public Const gsKB_MAIN_FILENAME As String = "kb_main.htm"
    Public Const gsKB_MASTER_FILENAME As String = "kb_master.htm"
    Public Const gHKCU_MYDOCS_KEY As String = "Software\Microsoft\Windows\CurrentVersion\Explorer\Shell Folders"
    ''' <summary>
    ''' Exact window titles, suitable for matching against what FindWindow or GetWindowText report.
    ''' </summary>
    Public Const gsKBWINDOWNAME As String = "Knowledge Builder - Microsoft Internet Explorer"
    Public Const gsKBWINDOWNAME_HONEYWELL As String = "Knowledge Builder - Microsoft Internet Explorer provided by Honeywell, Inc."
    Public Const gHKCU_MYDOCS_VALUENAME As String = "Personal"

    '*******************************************************************************
    '
    ' Captions
    '
    '*******************************************************************************
    Public Const gCONTENT_TAB As String = "Content"
    Public Const gSEARCH_TAB As String = "Search"
    Public Const gFAVORITES_TAB As String = "Favorites"
    Public Const gOPTIONS_TAB As String = "Options"

    '*******************************************************************************
    '
    ' QuickNav Constants
    '
    '*******************************************************************************
    Public Const gQUICK_NAV_ACRO_NAME As String = "QuickNav"
    Public Const gQUICK_NAV_BOOK_NAME As String = "QuickNav_TOC.xml"
    Public Const gGLOBAL_ACRO_NAME As String = "Global"
    Public Const gTRAINING_PAGE_NAME As String = "Training"
    Public Const gKB_TRAINING As String = "KB.Training"
    Public Const gBOOKSET_NOT_FOUND_FLINK As String = "KBT@kb@KB_Help@kb@Troubleshooting@kb@Bookset Content Cannot be Found"

    'Show window nCmdShow parameter
    Public Const SW_SHOWDEFAULT As Short = 10
    Public Const GW_HWNDNEXT As Short = 2
    Public Const SW_MAXIMIZE As Short = 3
    Public Const SW_SHOWMAXIMIZED As Short = SW_MAXIMIZE
    ''' <summary>
    ''' A single double-quote character, for wrapping paths or arguments in quotes.
    ''' </summary>
    Public Const DQUOTE As String = """"


    'APIs used for kb_Main
    Public Declare Function GetUserName Lib "advapi32.dll" Alias "GetUserNameA" (ByVal rlpBuffer As String, ByRef lngSize As Integer) As Integer
    Public Declare Function GetSystemMetrics Lib "user32" (ByVal lngIndex As Integer) As Integer
    ''' <summary>
    ''' GetLocaleInfo fills slpLCData up to lngcchData characters and returns the count written,
    ''' including the terminating null.
    ''' </summary>
    Public Declare Function GetLocaleInfo Lib "kernel32" Alias "GetLocaleInfoA" (ByVal lngLocale As Integer, ByVal lngLCType As Integer, ByVal slpLCData As String, ByVal lngcchData As Integer) As Integer
    Public Declare Function GetDriveType Lib "kernel32" Alias "GetDriveTypeA" (ByVal lngDrive As String) As Integer
    ''' <summary>
    ''' GetWindowsDirectory writes into a caller-sized string buffer and returns the path length, so
    ''' callers trim the buffer to that length.
    ''' </summary>
    Public Declare Function GetWindowsDirectory Lib "kernel32" Alias "GetWindowsDirectoryA" (ByVal lpBuffer As String, ByVal nSize As Integer) As Integer
    Public Declare Function ShellExecute Lib "shell32.dll" Alias "ShellExecuteA" (ByVal hwnd As Integer, ByVal lpOperation As String, ByVal lpFile As String, ByVal lpParameters As String, ByVal lpDirectory As String, ByVal nShowCmd As Integer) As Integer
    ''' <summary>
    ''' Both arguments are marshalled as ANSI strings to suit the FindWindowA entry point; the
    ''' result is the window handle, or 0 when none matches.
    ''' </summary>
    Public Declare Function FindWindow Lib "user32" Alias "FindWindowA" (<Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.LPStr)> ByVal lpClassName As String, <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.LPStr)> ByVal lpWindowName As String) As Integer
    Declare Function GetWindow Lib "user32" Alias "GetWindow" (ByVal hwnd As Integer, ByVal wCmd As Integer) As Integer
    ''' <summary>
    ''' GetWindowText copies at most cch - 1 characters into lpString and returns the number copied.
    ''' </summary>
    Public Declare Function GetWindowText Lib "user32" Alias "GetWindowTextA" (ByVal hwnd As Integer, ByVal lpString As String, ByVal cch As Integer) As Integer
    Declare Function GetParent Lib "user32" (ByVal hwnd As Integer) As Integer
    Public Declare Function ShowWindow Lib "user32" Alias "ShowWindow" (ByVal hwnd As Integer, ByVal nCmdShow As Integer) As Integer
    Declare Function SetForegroundWindow Lib "user32" (ByVal hwnd As Integer) As Integer
    ''' <summary>
    ''' GetTickCount returns milliseconds since system start as a 32-bit value that wraps around.
    ''' </summary>
    Declare Function GetTickCount Lib "kernel32" () As Integer
    Public gSearchwords As String

    ''' <summary>
    ''' Fixed root prefix that Main uses when objParent.miParent is not the Windows-parent value; it
    ''' ends with a backslash as the joined paths require.
    ''' </summary>
    Public Const gPSTLOCTR_KEY As String = "Software\Honeywell\"

    ''' <summary>
    ''' Shared instance consulted by Main through its miParent field to choose the registry root.
    ''' </summary>
    Public objParent As cWebInfo

    Public Const gHK_WEB_SERVER_VALUENAME As String = "WebServer"

    ''' <summary>
    ''' Value name and folder under the local application data path, plus the section, key and file
    ''' name of the INI file that GetString can read.
    ''' </summary>
    Public Const gHKCU_ASSEMBLY_VALUENAME As String = "Local AppData"
    Public Const gASSEMBLY_FOLDER As String = "\assembly\dl2"
    Public Const gINIFILE_SECTION As String = "AssemblyInfo"
    Public Const gINISECTION_KEY As String = "URL"
    Public Const gWEBKB_INIFILE As String = "__AssemblyInfo__.ini"
    Public Const gSlash As String = "/"
    Public Const gWEB_KB As String = "Web_KB"
    Public Const gVIRTUAL_SERVER As String = "KBDocs"
    ''' <summary>
    ''' Virtual directory names, joined with gSlash when forming URLs.
    ''' </summary>
    Public Const gVIRTUAL_CLIENT As String = "KB_Client"

    ''' <summary>
    ''' Process names without the .exe extension, the form used for looking processes up by name.
    ''' </summary>
    Public Const gSTARTAPP_PROCESS As String = "StartApp"
    Public Const gIE_PROCESS As String = "IEXPLORE"
    Public Const gWEBKB_TITLE As String = "Web Based Knowledge Builder"

    ''' <summary>
    ''' Error number reported when another instance is already running.
    ''' </summary>
    Public Const gWIN_INSTANCE_RUNNING As Short = 2003

#End Region

    ''' <summary>
    ''' Private because callers go through GetString; the StringBuilder receives up to nSize - 1
    ''' characters plus a terminating null.
    ''' </summary>
    Private Declare Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As StringBuilder, ByVal nSize As Integer, ByVal lpFileName As String) As Integer

    ''' <summary>
    ''' Builds every key-path field from one root prefix; a second call does nothing unless the
    ''' first one failed.
    ''' </summary>
    Public Sub Main()
        ' Static, so the count survives between calls and keeps the initialisation to a single
        ' successful run per process.
        Static iInitCount As Integer
        Dim regkey As RegistryKey
        Try


            If iInitCount = 0 Then
                ' The counter is raised before any registry read; if the read throws, the Catch
                ' lowers it again, so a later call tries once more.
                iInitCount += 1
                ' miParent equal to mintWinParentValue (1) reads the prefix from HKLM; any other
                ' value, including mintWebParentValue (-1) and mintDefaultParent (0), takes the
                ' fixed prefix.
                If objParent.miParent = mintWinParentValue Then
                    ' Opened read-only (False), which is all that is needed to read one value.
                    regkey = Registry.LocalMachine.OpenSubKey(gPSTLOCATER_KEY, False)
                    ' GetValue returns Object; Option Strict Off lets it be assigned to the String
                    ' field without an explicit conversion.
                    sPSTLocater = regkey.GetValue(gPSTLOCATER_VALUENAME)
                Else
                    sPSTLocater = gPSTLOCTR_KEY
                End If

                ' With a prefix of "Root\" this yields "Root\PST\Knowledge Builder\Options"; the
                ' keys below follow the same pattern with their own section names.
                gHKCU_Option_Key = sPSTLocater + gKBKEY + "Options"
                gHKCU_BgColor_Key = sPSTLocater + gKBKEY + "Options\Background"

                ' Gives the same text as sPSTLocater + gKBKEY + "Options\Font", spelled out in
                ' full.
                gHKCU_Font_Key = sPSTLocater + "PST\Knowledge Builder\Options\Font"

                gHKCU_Search_Key = sPSTLocater + gKBKEY + "Search"
                ' No trailing backslash here, unlike gKBKEY, so "Root\" gives "Root\PST\Knowledge
                ' Builder".
                gHK_Server_Key = sPSTLocater + "PST\Knowledge Builder"
                gHKCU_Favorites_Key = sPSTLocater + gKBKEY + "Favorites"
                gHKCU_Content_Key = sPSTLocater + gKBKEY + "Content"

                ' Same text as gHK_Server_Key; the KBAU key is derived from it by appending
                ' "\KBAU", giving "Root\PST\Knowledge Builder\KBAU".
                gHKLM_KB_KEY = sPSTLocater + "PST\Knowledge Builder"
                gHKLM_KBAU_Key = gHKLM_KB_KEY & "\KBAU"

            End If
        Catch
            ' Assigning the numeric Err.Number to a String relies on Option Strict Off for the
            ' conversion.
            gstrMsg = Err.Number
            gstrMsg = gstrMsg & ": " & Err.Description
            MsgBox(gstrMsg, MsgBoxStyle.Critical + MsgBoxStyle.OKOnly, "KB Utilities - Utilities.bas::Main()")
            ' Resetting the counter lets a later call retry; the key-path fields keep whatever was
            ' assigned before the failure.
            iInitCount = 0
        Finally
            ' Runs on both success and failure, so the HKLM key is closed whichever way the Try
            ' block ends.
            If Not regkey Is Nothing Then regkey.Close()
            regkey = Nothing
        End Try
    End Sub

#Region " END "
    '********************************************************************************
    '
    ' Date Created : 8/15/2000
    ' Function Name: AppendBackSlash()
    ' Description  : Appends a backslash at the end of path if not already present.
    '
    ' Parameters   :   sPath         = Path/Filename
    '
    ' Returns      :   sPath
    '********************************************************************************

    Public Function AppendBackSlash(ByVal sPath As String) As String
        ' Returns sPath with exactly one separator at the end: "C:\KB" becomes "C:\KB\", while
        ' "C:\KB\" and "C:\KB/" are returned unchanged.
        Try
            ' A path that is Nothing or empty has no last character to match, so the result is
            ' just "\".
            AppendBackSlash = sPath & If(Right(sPath, 1) = "\" Or Right(sPath, 1) = "/", vbNullString, "\")
        Catch eErr As Exception
            ' Only an unexpected runtime error reaches here; the function then returns Nothing
            ' after the message box.
            gstrMsg = Err.Number
            gstrMsg = gstrMsg & ": " & Err.Description
            MsgBox(gstrMsg, MsgBoxStyle.Critical + MsgBoxStyle.OKOnly, "KB Utilities - Utilities.bas::AppendBackSlash()")
        End Try
    End Function
    '********************************************************************************
    ' End AppendBackSlash()
    '********************************************************************************

#End Region
    ''' <summary>
    ''' Returns True only when the selection file exists under the server path;
    ''' blnAlreadyShownMessage = True suppresses the explanatory message so a caller can avoid
    ''' showing it twice.
    ''' </summary>
    Public Function checkKBSelectionExists(Optional ByVal blnAlreadyShownMessage As Boolean = False) As Boolean
        Dim strHelpInformation As String, strFile As String
        Dim objRegistry As CRegistry
        Dim objWebInfo As cWebInfo
        Try

            ' Start from False so every path out of the Try, including the not-found one, has a
            ' defined result.
            checkKBSelectionExists = False

            ' Fresh helper objects per call; the server path comes from CRegistry.GetKBServer each
            ' time rather than from a cached field.
            objRegistry = New CRegistry
            objWebInfo = New cWebInfo


            ' With a server path of "D:\KB" the checked file is "D:\KB\Docs\KB_Selection.xml";
            ' AppendBackSlash keeps the separator from being doubled when the server path already
            ' ends in one.
            strFile = AppendBackSlash(objRegistry.GetKBServer()) & "Docs\KB_Selection.xml"
            ' Trim removes only leading and trailing spaces of the whole joined path before the
            ' existence check.
            If objWebInfo.CheckFileExists(Trim(strFile)) Then
                checkKBSelectionExists = True
            Else
                ' The message text comes from TACHelpInformation, which reads the server path
                ' again so the dialog names the location that was checked.
                If blnAlreadyShownMessage = False Then
                    strHelpInformation = TACHelpInformation()
                    MsgBox(strHelpInformation, vbOKOnly + vbInformation, "KB_Utilities:: Utilities-checkKBSelectionExists()")
                End If
                checkKBSelectionExists = False
            End If
        Catch ex As Exception
            ' Re-raises with the original number and description but this function's name as the
            ' source, so the caller still sees the failure.
            Err.Raise(Err.Number, "KB_Utilities:: Utilities-checkKBSelectionExists()", Err.Description)
        End Try
    End Function

    ''' <summary>
    ''' Builds the user-facing explanation of an unreachable server, inserting the current server
    ''' path, with paragraphs separated by two line feeds.
    ''' </summary>
    Public Function TACHelpInformation() As String
        Dim objRegistry As cRegistry
        Dim strKBRegistry As String
        Try
            objRegistry = New cRegistry
            ' Called without parentheses, which VB permits for a method with no arguments; the
            ' result goes straight into the message text.
            strKBRegistry = objRegistry.GetKBServer
            TACHelpInformation = Nothing
            Dim sRetString As String
            ' Each paragraph ends in vbLf & vbLf so a message box shows a blank line between them.
            sRetString = "The Knowledge Builder was unable to access the defined server." & vbLf & vbLf
            sRetString = sRetString & "The failed server connection location is: " & strKBRegistry & vbLf & vbLf
            sRetString = sRetString & "In installations where the Knowledge Builder server is on the local computer's hard drive, its path may have been changed or it may have been deleted." & vbLf & vbLf
            sRetString = sRetString & "In installations where the Knowledge Builder server is on CD-ROM in the local computer, the CD-ROM may have been removed." & vbLf & vbLf
            sRetString = sRetString & "In installations where the Knowledge Builder server is accessed over a network connection, the network may be experiencing problems or the targeted network computer is no longer available." & vbLf & vbLf
            sRetString = sRetString & "If an alternative Knowledge Builder server location is available, you may use the Server Selection function (Options tab) to redirect your computer to a known and accessible location." & vbLf & vbLf
            sRetString = sRetString & "For further assistance, contact your local support team or the Honeywell Technical Assistance Center."
            TACHelpInformation = sRetString
        Catch ex As Exception
            ' Any failure, such as from GetKBServer, is re-raised with this function named as the
            ' source rather than returning partial text.
            Err.Raise(Err.Number, "KB_Utilities:: Utilities - TACHelpInformation()", Err.Description)
        End Try
    End Function

    ''****************************************************************
    ''GetString is used for getting values from ini file
    ''ActualSize is the actual size of the string
    ''****************************************************************

    Public Function GetString(ByVal Section As String, ByVal Key As String, ByVal [Default] As String, ByVal strFilename As String) As String
        Dim ActualSize As Integer
        ''Create a buffer
        Dim sbuffer As New StringBuilder(256)
        ' The 256-character buffer caps the result: the API copies at most 255 characters, so
        ' longer values come back cut to 255.
        Try
            ' When the key is missing the API copies [Default] instead and returns its length, so
            ' a missing key yields the default text.
            ActualSize = GetPrivateProfileString(Section, Key, [Default], sbuffer, sbuffer.Capacity, strFilename)
            'Trim the returned string by actual length
            If ActualSize > 0 Then
                ' Left keeps exactly the count the API reported; when that count is 0 (nothing
                ' found and an empty default) the function returns Nothing rather than an empty
                ' string.
                GetString = Left(sbuffer.ToString(), ActualSize)
            End If
        Catch exp As Exception
            ' The message joins the prefix and exception text with no separator; the function
            ' returns Nothing after showing it.
            MsgBox("KB_Utilities - Utilities::GetString" & exp.Message)
        End Try
    End Function
End Module

''' <summary>
''' Numeric resource ids for error and message texts, grouped by the area that raises them, together
''' with the shared error-text fields and the parent-type values that Main compares against.
''' </summary>
Module ResourceIds

    ' Registry Error Codes
    Public Const gERRNUM_OPEN_REG_KEY As Short = 1501
    Public Const gERRNUM_CLOSE_REG_KEY As Short = 1502
    Public Const gERRNUM_DELETE_REG_KEY As Short = 1503
    Public Const gERRNUM_DELETE_REG_KEY_VALUE_NAME As Short = 1504
    Public Const gERRNUM_CREATE_REG_KEY As Short = 1505
    Public Const gERRNUM_GET_VALUE_DATA As Short = 1506
    Public Const gERRNUM_SET_VALUE_NAME As Short = 1507
    Public Const gERRNUM_GET_PST_LOCATER As Short = 1508
    Public Const gERRNUM_GET_KB_SERVER As Short = 1509
    Public Const gERRNUM_SET_KB_SERVER As Short = 1510
    'SCR00000552 - Vista compatibility
    Public Const gERRNUM_GET_CONTENT As Short = 1620
    Public Const gERRNUM_SET_CONTENT As Short = 1619

    ' Registry Shared DLL Error Codes
    Public Const gERRNUM_GET_VALUENAME As Short = 1950
    Public Const gERRNUM_SET_VALUENAME As Short = 1951
    Public Const gERRNUM_GET_KB_SELECTION As Short = 1952
    Public Const gERRNUM_SET_KB_SELECTION As Short = 1953
    Public Const gERRNUM_GET_KB_TOC As Short = 1954
    Public Const gERRNUM_SET_KB_TOC As Short = 1955
    Public Const gERRNUM_GET_BOOK_ACRO As Short = 1956
    Public Const gERRNUM_SET_BOOK_ACRO As Short = 1957
    Public Const gERRNUM_SET_FAVORITES As Short = 1958
    Public Const gERRNUM_GET_FAVORITES As Short = 1959
    Public Const gERRNUM_SET_HKLM As Short = 1960
    Public Const gERRNUM_GET_HKLM As Short = 1961
    Public Const gERRNUM_SET_OPTION As Short = 1962
    Public Const gERRNUM_GET_OPTION As Short = 1963
    Public Const gERRNUM_SET_SEARCH As Short = 1964
    Public Const gERRNUM_GET_SEARCH As Short = 1965
    Public Const gERRNUM_GET_MYDOCS As Short = 1570
    Public Const gERRNUM_GET_SYSTEMINFO As Short = 1966
    Public Const gERRNUM_SET_HKCU As Short = 1967
    Public Const gERRNUM_GET_HKCU As Short = 1968
    '
    ' Utilities - Delete Message Box
    Public Const gMSG_DELETE_CHILDREN As Short = 3377
    Public Const gMSG_DELETE_FILES As Short = 3378
    '
    ' Developer - Utilities
    Public Const gERRNUM_DUPLICATE_NAME As Short = 3385
    Public Const gERRNUM_NOT_PROPER_FULL_LINK As Short = 3386

    Public Const gMSG_DEMOTE_NODE As Short = 3251
    Public Const gMSG_MOVE_UP As Short = 3252
    Public Const gMSG_MOVE_DOWN As Short = 3253
    Public Const gMSG_PROMOTE_NODE As Short = 3254
    Public Const gMSG_COMPLETE_PATH_OF_FULL_LINK As Short = 3255
    Public Const gMSG_ADD_NEWUSER As Short = 3256
    Public Const gMSG_DELETE_NODE As Short = 3257
    Public Const gMSG_FULL_LINK_NOTNULL As Short = 3258
    Public Const gMSG_ADDING_NEW_BOOK As Short = 3259

    Public Const gMSG_LAUNCH_KB As Short = 4501
    Public Const gMSG_RET_QUICKNAV As Short = 4502
    Public Const gMSG_CONTACT_ADMIN As Short = 4503
    Public Const gERR_QUICKNAV_NOTEXISTS As Short = 4604
    '
    ' Utilities Check other nodes apart from the selected node
    Public Const gERRNUM_PREVIOUS_SIBLING As Short = 3303
    Public Const gERRNUM_DUPLICATE_NODES As Short = 3304

    Public Const gERRNUM_H3DUPLICATE_NODES As Short = 3306
    Public Const gERRNUM_H2DUPLICATE_NODES As Short = 3307
    Public Const gERRNUM_H1DUPLICATE_NODES As Short = 3308

    ' SysinfoModule Common error codes
    Public Const gERRNUM_GET_USERNAME As Short = 1561
    Public Const gERRNUM_GET_RESOLUTION As Short = 1562
    Public Const gERRNUM_GET_LANGUAGE As Short = 1563
    Public Const gERRNUM_GET_DRIVETYPE As Short = 1564

    ' Option - OCC Reg Constants
    Public Const gERRNUM_MASTER_OCX As Short = 1565
    Public Const gERRNUM_TREE_OCX As Short = 1566
    Public Const gERRNUM_SEARCH_OCX As Short = 1567
    Public Const gERRNUM_FAVORITES_OCX As Short = 1568
    Public Const gERRNUM_OPTIONS_OCX As Short = 1569

    ' Developer - Common error codes
    Public Const gERRNUM_DUPLICATE_KB As Short = 1660

    ' SysinfoModule Drive Descriptions
    Public Const gDESC_REMOVABLE_DRIVE As Short = 6001
    Public Const gDESC_FIXED_DRIVE As Short = 6002
    Public Const gDESC_REMOTE_DRIVE As Short = 6003
    Public Const gDESC_CDROM As Short = 6004
    Public Const gDESC_RAM As Short = 6005
    Public Const gDESC_NOT_DRIVE As Short = 6006

    ''' <summary>
    ''' Shared scratch field in which the Catch blocks of both modules compose their error text
    ''' before showing it.
    ''' </summary>
    Public gstrMsg As String
    Public glngErrorNumber As Integer
    Public gstrErrorMessage As String


    ''' <summary>
    ''' Parent-type values for miParent: only mintWinParentValue (1) makes Main read the root prefix
    ''' from HKLM.
    ''' </summary>
    Public Const mintWebParentValue As Integer = -1

    Public Const mintWinParentValue As Integer = 1

    Public Const mintDefaultParent As Integer = 0
    ''' <summary>
    ''' Error numbers for a missing file and a missing knowledge base.
    ''' </summary>
    Public Const gERRNUM_FILE_NOT_FOUND As Short = 1650
    Public Const gERRNUM_KB_NOT_FOUND As Short = 1653             'SCR44500

    'SCR54131 MSG to display server name if not found(myServer -value in registry)
    Public Const gERR_SERVER_LOCATION As Short = 9501



    ''' <summary>
    ''' Looks up one message text by id through KB_Resource.CResource; returns Nothing if the lookup
    ''' fails.
    ''' </summary>
    Public Function GetResString(ByVal iResourceId As Short) As String


        Try

            ' Set first so the function has a defined result (Nothing) when the Catch runs.
            GetResString = Nothing

            ' A new CResource object is created on every call; nothing is cached between lookups.
            Dim objResource As New KB_Resource.CResource

            GetResString = objResource.GetResString(iResourceId)

        Catch ex As Exception
            ' Failures are shown as an information box rather than re-raised, so callers receive
            ' Nothing and carry on.
            gstrMsg = " Error loading resource file  " & Err.Number
            gstrMsg = gstrMsg & ": " & Err.Description
            MsgBox(gstrMsg, MsgBoxStyle.Information + vbOKOnly, "KB Utilities - ResourceIds :: GetResString()")
        End Try

    End Function
End Module
