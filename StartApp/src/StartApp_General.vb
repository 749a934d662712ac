Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic
Imports System.Reflection
Imports System.Xml
Imports VB = Microsoft.VisualBasic
Imports System.IO


''' <summary>
''' Shared state for StartApp: resource ids, path and link constants, the loaded language resources
''' and helpers.
''' </summary>
Module StartApp_General

    Public gstrParseText As String
    Public gstrMsg As String
    Public garrsProducts() As String

    ''' <summary>
    ''' These are resource ids; a caller builds the lookup key as "str" plus the number.
    ''' </summary>
    Public Const gIDS_FAVORITES As Integer = 135
    Public Const gIDS_CONTENTS As Integer = 136
    Public Const gIDS_SEARCH As Integer = 137
    Public Const gIDS_STOP As Integer = 138
    Public Const gIDS_REFRESH As Integer = 139
    Public Const gIDS_BACK As Integer = 140
    Public Const gIDS_FORWARD As Integer = 141
    Public Const gIDS_PREVIOUS As Integer = 142
    Public Const gIDS_NEXT As Integer = 143
    Public Const gIDS_PRINT As Integer = 144
    Public Const gIDS_HOME As Integer = 145
    Public Const gIDS_HELP As Integer = 146
    Public Const gIDS_CONTACT_US As Integer = 147


    'Bookset Related Constants
    Public Const msBIN_DIR As String = "Bin"
    Public Const msSPACE As String = " "
    Public Const msGENERICSEPERATOR As String = "<*>"

    Public Const msFTW_NAME As String = "ftw"
    Public Const msPHX_NAME As String = "phx"

    ''' <summary>
    ''' Sits between the parts of a full link, as in gCONTACTS, whose parts are "KBT", "Global" and
    ''' "Contacts".
    ''' </summary>
    Public Const msNEWFULL_LINK_DELIMETER As String = "@kb@"
    Public Const msFULL_LINK_DELIMETER As String = "."
    Public Const msEXCLAMATION As String = "!"
    Public Const msHASH As String = "#"
    Public Const msPROCEEDED_BY_RELEASE_TYPE As Short = 1
    Public Const msPROCEEDED_BY_UNIQUE_ID_TYPE As Short = 2
    Public Const msPROCEEDED_BY_NOTHING_TYPE As Short = 3
    Public Const msFULL_KB_CALL As Short = 1
    Public Const msZERO As String = "0"
    Public Const msONE As String = "1"
    Public Const msTWO As String = "2"
    Public Const msTHREE As String = "3"
    Public Const msFOUR As String = "4"
    Public Const msFIVE As String = "5"
    Public Const msSIX As String = "6"
    Public Const msSEVEN As String = "7"
    Public Const msEIGHT As String = "8"
    Public Const mACTIVE As String = "Active"
    Public Const mINACTIVE As String = "InActive"
    Public Const msKBMASTEROCX_FILE As String = "KB_Master.dll"
    Public Const msGLOBALINFORMATION As String = "_Global Information"

    Public Const msCONTENT As String = "content"
    Public Const msSEARCH As String = "search"
    Public Const msFAVORITES As String = "favorites"
    Public Const msNOTHING As String = "nothing"

    Public Const msKB_TRAINING As String = "KB.Training"
    ' example: \\Kb_Precise_Data\Docs\KB.Training.doc
    Public Const msDOCS_DIR As String = "Docs"
    Public Const msDOCS_EXTN As String = ".doc"

    Public Const gstrCurrentNode As String = "CurrentNode"
    Public Const gstrPreviousNode As String = "PreviousNode"
    Public Const gstrNextNode As String = "NextNode"

    ' Tutorials site name
    Public Const gGLOBAL_ACRO_NAME As String = "Global"

    ' Training Page name
    Public Const gTRAINING_PAGE_NAME As String = "Training"

    Public Const gstrREFRESH As String = "REFRESH"
    Public Const gstrSIMPLE_KNOWLEDGE_BUILDER As String = "Simple Knowledge Builder"
    Public gstrfulllink As String

    'Error messages
    'Ertror Message if startapp not working properly
    Public Const gERR_KNOWLEDGE_BUILDER_PROBLEM As Integer = 129
    Public Const gERR_SERVER_NOT_LOCATED As Integer = 130
    Public Const gERR_PROBLEM_NOT_REPAIRED As Integer = 131
    'Erro messages-End

    Public Const gIDS_WISH_TO_REPAIR As Integer = 132
    Public Const gERR_CLIENT_LOCATION As Short = 9502
    Public Const gIDS_MSWORD_NOT_INSTALLED As Integer = 148

    'Help and contact us tab constants
    Public Const msKBTOOLS As String = "KNOWLEDGE BUILDER TOOLS"
    Public Const gBOOKSET_NOT_FOUND_FLINK As String = "KBT@kb@KB_Help@kb@Troubleshooting@kb@Bookset Content Cannot be Found"
    Public Const gCONTACTS As String = "KBT@kb@Global@kb@Contacts"
    Public Const gsLOCALSETTINGS_TEMP As String = "Settings/Temp"

    'Code added for KM web integration, it opens up KB's in a webkb window
    Public Const gIE_PROCESS As String = "IEXPLORE"
    Public Const gWEBKB_TITLE As Integer = 154
    Public Const gWEB_INSTANCE_RUNNING As Integer = 153

    Public Const msBACKSLASH As String = "\"
    Public Const msFORSLASH As String = "/"
    Public Const msKB_SELECTION_FILE As String = "KB_Selection.xml"
    ''' <summary>
    ''' Appended to the client path with no separator added, so that path must end in a backslash.
    ''' </summary>
    Public Const msRC_DOTNET_DIR As String = "RC\DotNet"

    Public gbFixForm As Boolean
    Public gbFromSelection As Boolean
    Public mlUBound As Integer
    Public mbShowinContents As Boolean
    Public gColProdFromSelec As Collection

    ''' <summary>
    ''' Nothing until SetResource succeeds; a failed SetResource leaves it Nothing, so later
    ''' getString calls fail.
    ''' </summary>
    Public objResource As Honeywell.International.Resources
    Public gblnWordInstalled As Boolean

    ''' <summary>
    ''' Removes spaces and any number of double quotes from both ends, e.g. ` ""C:\My Path" `
    ''' becomes `C:\My Path`. Quotes inside stay. Empty or all-quote input gives an empty string.
    ''' </summary>
    Friend Function TrimQuotes(ByVal strInString As String) As String
        'Purpose:   Trim extra " chars from beginning and end of a string
        'Inputs:    <strInString>, string representing path name
        'Outputs:   returns a trimmed string, or err-values if problem
        '
        Dim strTestString As String        'working copy of possibly QUOTEd string
        Dim strTestChar As String          'single char to trim

        Try
            'form a working copy of the string, with spaces trimmed from ends
            strTestString = Trim(strInString)

            'Do an initial check for a quote character at the first character:
            strTestChar = Left(strTestString, 1)

            'Now, remove all QUOTE chars that might be in the string:
            '(Certainly not the best way, but it's the fastest to code.)

            'Strip QUOTES from the front of the string, if any exists:
            Do While strTestChar = Chr(34)
                ' The loop only runs when a character exists, so the length never goes below zero.
                ' Trimming after each quote also clears spaces between quotes, e.g. `" "x` becomes
                ' `x`.
                strTestString = Right(strTestString, Len(strTestString) - 1)
                strTestString = Trim(strTestString)
                strTestChar = Left(strTestString, 1)
            Loop

            'Now strip QUOTES from the END of the string:
            strTestChar = Right(strTestString, 1)
            Do While strTestChar = Chr(34)
                ' Same as the front loop; a string that was only quotes is already empty here and
                ' this loop does not run.
                strTestString = Left(strTestString, Len(strTestString) - 1)
                strTestString = Trim(strTestString)
                strTestChar = Right(strTestString, 1)
            Loop

            'Remove any extra spaces on this side of the string:
            strTestString = Trim(strTestString)

            'Return the cleaned-up string to the calling function:
            TrimQuotes = strTestString

        Catch oExcep As Exception
            'Pass any error message back to our caller:
            Err.Raise(Err.Number, "KB_StartApp-StartApp::TrimQuotes()", Err.Description)
        End Try
    End Function

    ''' <summary>
    ''' Must run before any form reads objResource. Errors are shown as a critical message and not
    ''' passed on.
    ''' </summary>
    Public Sub SetResource()
        Dim strStartAppRCPath As String
        Dim objChKLMKBuilder As KB_Utilities.CHKLMKBuilder
        Try
            objChKLMKBuilder = New KB_Utilities.CHKLMKBuilder
            strStartAppRCPath = objChKLMKBuilder.ClientPath
            ' With a client path of C:\KB\ the resources load from C:\KB\RC\DotNet.
            objResource = New Honeywell.International.Resources("KB_StartAppWANew", strStartAppRCPath & msRC_DOTNET_DIR)
        Catch oExcep As Exception
            MsgBox("StartApp:SetResource() - " & oExcep.Message, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Ids read by frmVersionInfo and the splash; each needs a matching "str" entry, e.g. gID_OK needs "str151".
    ''' </summary>
    Public Const gID_PRODUCT As Integer = 101
    Public Const gID_NAME As Integer = 102
    Public Const gID_COPYRIGHT As Integer = 103
    Public Const gIDS_ABOUTKB As Integer = 149
    Public Const gID_WARNING As Integer = 150
    Public Const gID_OK As Integer = 151
    Public Const gID_VERSION As Integer = 152

End Module
