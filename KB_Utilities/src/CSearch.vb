' Stores and reads search preferences in the current user's registry, under the one key
' gHKCU_Search_Key, with CRegistry doing the reads and writes. Each property getter reads one
' named value and each setter writes it back; nothing is cached, so every access makes a new
' CRegistry and goes to the registry. Flags are kept as the strings "True" and "False", numbers
' are passed through as they are, and the hidden-book-set list is kept as one semicolon-delimited
' string that checkBookSetHidden reads through HideKB. Errors are not thrown to callers: most
' members copy Err into the global error variables and show a message box, and the caller then
' gets the member's default value.
Option Strict Off
Option Explicit On

Imports KB.Resource.ResourceIds

''' <summary>
''' Every instance reads and writes the same registry values, so two instances see each other's
''' changes as soon as they are written.
''' </summary>
Public Class CSearch

#Region "Constructor/Destructor"

    '-----------------------------------------------------------------------------------------
    ' Procedure:    New 
    ' Date/Time:    2/18/1999
    '               10/13/2004: Added Utilities.Main call
    '-----------------------------------------------------------------------------------------
    Public Sub New()
        ' The constructor runs Utilities.Main each time a CSearch is created, not once per
        ' process, so whatever Main sets up is redone on every construction.
        Try
            Call Utilities.Main()

        Catch ex As Exception
            ' In a Catch block the runtime also fills the Err object, so Err.Number and
            ' Err.Description describe the caught exception. They are copied into the global error
            ' variables, and the dialog text has the form "number: description". The object is
            ' still constructed after the message box closes.
            glngErrorNumber = Err.Number
            gstrErrorMessage = Err.Description
            gstrMsg = CStr(glngErrorNumber)
            gstrMsg = gstrMsg & ": " & gstrErrorMessage
            MsgBox(gstrMsg, MsgBoxStyle.Exclamation + MsgBoxStyle.OKOnly, "KB Utilities - CSearch::New()")

        End Try

    End Sub

#End Region

#Region "Properties"

    '-----------------------------------------------------------------------------------------
    ' Procedure:    HideKB - (Get)
    ' Date/Time:    2/18/99
    '-----------------------------------------------------------------------------------------
    Property HideKB() As Collection
        Get
            ' The getter rebuilds the hidden list from the stored string. It returns a Collection
            ' of the non-empty entries, in the order they were stored.
            Dim colTemp As Collection
            Dim strTemp As String
            Dim strArray() As String
            Dim i As Short

            Try
                Dim doCRegistry As New CRegistry
                colTemp = New Collection

                ' The value is one string made by the setter below, with each entry followed by a
                ' semicolon.
                strTemp = doCRegistry.vGetValueName(HKEY_CURRENT_USER, gHKCU_Search_Key, gHKCU_SEARCH_HIDEKB_VALUENAME)
                ' Split keeps empty pieces. For example, "Alpha;Beta;" gives {"Alpha", "Beta",
                ' ""}, and the trailing empty piece comes from the final semicolon.
                strArray = Split(strTemp, ";")

                ' i is a Short, so the loop index and the number of pieces are limited to the
                ' Short range.
                For i = 0 To UBound(strArray)
                    ' Empty pieces, from the trailing semicolon or from doubled ";;", are skipped,
                    ' so the collection holds only real names. "Alpha;;Beta;" still gives two
                    ' items.
                    If strArray(i) <> vbNullString Then
                        colTemp.Add(strArray(i))
                    End If
                Next i

                ' When the loop ends, i is UBound + 1. So whenever Split returned at least one
                ' element, HideKB is set, even if every piece was empty and the collection has no
                ' items. It stays Nothing only if an error is raised first.
                If i > 0 Then HideKB = colTemp

            Catch ex As Exception
                ' Set the error information into variables.
                glngErrorNumber = Err.Number
                gstrErrorMessage = Err.Description
                ' The dialog text is the resource string for the search "get" error, a space, the
                ' error number, ": " and the description. With error 13 and description D it reads
                ' "<resource text> 13: D".
                gstrMsg = GetResString(gERRNUM_GET_SEARCH) & " " & CStr(glngErrorNumber)
                gstrMsg = gstrMsg & ": " & gstrErrorMessage
                MsgBox(gstrMsg, MsgBoxStyle.Exclamation + MsgBoxStyle.OKOnly, "KB Utilities - CSearch::Get HideKB()")

            End Try

        End Get
        Set(ByVal Value As Collection)
            Try
                Dim i As Short
                Dim upper As Short
                Dim strTemp As String

                Dim doCRegistry As New CRegistry
                ' Starting from the null string means a Nothing or empty collection writes an
                ' empty value, which the getter reads back as an empty collection.
                strTemp = vbNullString

                If Not Value Is Nothing Then
                    upper = Value.Count
                    ' Collection indexes start at 1, so the loop runs from 1 to Count. With a
                    ' count of zero, the loop body never runs.
                    For i = 1 To upper
                        ' Each item is followed by ";", so {"Alpha", "Beta"} becomes
                        ' "Alpha;Beta;". The getter's Split then yields a trailing empty piece,
                        ' which it drops. Items are concatenated as they are, so an item that
                        ' contains ";" reads back as two entries.
                        strTemp = strTemp & Value.Item(i) & ";"
                    Next i
                End If

                ' The whole list is written in one value, replacing what was there. Callers that
                ' add a single name must first get HideKB, add to it, and set the full collection
                ' back.
                doCRegistry.SetValueName(HKEY_CURRENT_USER, gHKCU_Search_Key, gHKCU_SEARCH_HIDEKB_VALUENAME, strTemp)

            Catch ex As Exception
                ' Set the error information into variables.
                glngErrorNumber = Err.Number
                gstrErrorMessage = Err.Description
                gstrMsg = GetResString(gERRNUM_SET_SEARCH) & " " & CStr(glngErrorNumber)
                gstrMsg = gstrMsg & ": " & gstrErrorMessage
                MsgBox(gstrMsg, MsgBoxStyle.Exclamation + MsgBoxStyle.OKOnly, "KB Utilities - CSearch::Let HideKB()")

            End Try

        End Set
    End Property

    '-----------------------------------------------------------------------------------------
    ' Procedure:    InAnyOrder - (Get)
    ' Date/Time:    2/18/99
    '-----------------------------------------------------------------------------------------
    Property InAnyOrder() As Boolean
        Get
            ' If the stored value is neither "True" nor "False", for example because it is
            ' missing, neither branch runs and the getter returns the Boolean default, False.
            Dim strTemp As String

            Try
                Dim doCRegistry As New CRegistry
                strTemp = doCRegistry.vGetValueName(HKEY_CURRENT_USER, gHKCU_Search_Key, gHKCU_SEARCH_INANYORDER_VALUENAME)

                ' Only the exact strings written by the setter are recognised.
                If strTemp = "True" Then
                    InAnyOrder = True

                ElseIf strTemp = "False" Then
                    InAnyOrder = False

                End If

            Catch ex As Exception
                glngErrorNumber = Err.Number
                gstrErrorMessage = Err.Description
                gstrMsg = GetResString(gERRNUM_GET_SEARCH) & " " & CStr(glngErrorNumber)
                gstrMsg = gstrMsg & ": " & gstrErrorMessage
                MsgBox(gstrMsg, MsgBoxStyle.Exclamation + MsgBoxStyle.OKOnly, "KB Utilities - CSearch::Get InAnyOrder()")

            End Try

        End Get
        Set(ByVal Value As Boolean)
            ' A Boolean can only be True or False, so one of the two branches always assigns
            ' strTemp before it is written.
            Dim doCRegistry As CRegistry
            Dim strTemp As String

            Try
                doCRegistry = New CRegistry

                If Value = True Then
                    strTemp = "True"

                ElseIf Value = False Then
                    strTemp = "False"

                End If

                ' The flag is stored as text, so the getter's string comparisons match exactly
                ' what this setter writes.
                doCRegistry.SetValueName(HKEY_CURRENT_USER, gHKCU_Search_Key, gHKCU_SEARCH_INANYORDER_VALUENAME, strTemp)

            Catch ex As Exception
                glngErrorNumber = Err.Number
                gstrErrorMessage = Err.Description
                gstrMsg = GetResString(gERRNUM_SET_SEARCH) & " " & CStr(glngErrorNumber)
                gstrMsg = gstrMsg & ": " & gstrErrorMessage
                MsgBox(gstrMsg, MsgBoxStyle.Exclamation + MsgBoxStyle.OKOnly, "KB Utilities - CSearch::Let InAnyOrder()")

            End Try
        End Set
    End Property

    '-----------------------------------------------------------------------------------------
    ' Procedure:    ShowAdvance - (Get)
    ' Date/Time:    2/18/99
    '-----------------------------------------------------------------------------------------
    Property ShowAdvance() As Boolean
        Get
            Dim doCRegistry As CRegistry
            Dim strTemp As String
            ' Setting False first makes the fallback explicit: a missing or unexpected stored
            ' value, or an error caught below, leaves the result False.
            ShowAdvance = False

            Try
                doCRegistry = New CRegistry
                ' The ShowAdvance flag is read as a string and mapped the same way as the other
                ' flags.
                strTemp = doCRegistry.vGetValueName(HKEY_CURRENT_USER, gHKCU_Search_Key, gHKCU_SEARCH_SHOWADVANCED_VALUENAME)

                If strTemp = "True" Then
                    ShowAdvance = True

                ElseIf strTemp = "False" Then
                    ShowAdvance = False

                End If

            Catch ex As Exception
                glngErrorNumber = Err.Number
                gstrErrorMessage = Err.Description
                gstrMsg = GetResString(gERRNUM_GET_SEARCH) & " " & CStr(glngErrorNumber)
                gstrMsg = gstrMsg & ": " & gstrErrorMessage
                MsgBox(gstrMsg, MsgBoxStyle.Exclamation + MsgBoxStyle.OKOnly, "KB Utilities - CSearch::Get ShowAdvance()")

            End Try

        End Get
        Set(ByVal Value As Boolean)
            Dim doCRegistry As CRegistry
            Dim strTemp As String

            Try
                doCRegistry = New CRegistry

                ' The same two-way mapping as the other Boolean setters, so ShowAdvance reads back
                ' exactly as it was written.
                If Value = True Then
                    strTemp = "True"

                ElseIf Value = False Then
                    strTemp = "False"

                End If

                doCRegistry.SetValueName(HKEY_CURRENT_USER, gHKCU_Search_Key, gHKCU_SEARCH_SHOWADVANCED_VALUENAME, strTemp)

            Catch ex As Exception
                glngErrorNumber = Err.Number
                gstrErrorMessage = Err.Description
                gstrMsg = GetResString(gERRNUM_SET_SEARCH) & " " & CStr(glngErrorNumber)
                gstrMsg = gstrMsg & ": " & gstrErrorMessage
                MsgBox(gstrMsg, MsgBoxStyle.Exclamation + MsgBoxStyle.OKOnly, "KB Utilities - CSearch::Let ShowAdvance()")

            End Try

        End Set
    End Property

    '-----------------------------------------------------------------------------------------
    ' Procedure:    MatchCase - (Get)
    ' Date/Time:    2/18/99
    '-----------------------------------------------------------------------------------------
    Property MatchCase() As Boolean
        Get
            Dim doCRegistry As CRegistry
            Dim strTemp As String
            ' This default covers a stored value other than "True" or "False", and also the error
            ' path.
            MatchCase = False

            Try
                doCRegistry = New CRegistry
                ' MatchCase only stores the choice. The code that uses it for comparisons is not
                ' in this class.
                strTemp = doCRegistry.vGetValueName(HKEY_CURRENT_USER, gHKCU_Search_Key, gHKCU_SEARCH_MATCHCASE_VALUENAME)

                If strTemp = "True" Then
                    MatchCase = True

                ElseIf strTemp = "False" Then
                    MatchCase = False

                End If

            Catch ex As Exception
                glngErrorNumber = Err.Number
                gstrErrorMessage = Err.Description
                gstrMsg = GetResString(gERRNUM_GET_SEARCH) & " " & CStr(glngErrorNumber)
                gstrMsg = gstrMsg & ": " & gstrErrorMessage
                MsgBox(gstrMsg, MsgBoxStyle.Exclamation + MsgBoxStyle.OKOnly, "KB Utilities - CSearch::Get MatchCase()")

            End Try

        End Get
        Set(ByVal Value As Boolean)
            Dim doCRegistry As CRegistry
            Dim strTemp As String

            Try
                doCRegistry = New CRegistry

                ' Writes "True" or "False" for MatchCase, the only two strings the getter above
                ' recognises.
                If Value = True Then
                    strTemp = "True"

                ElseIf Value = False Then
                    strTemp = "False"

                End If

                doCRegistry.SetValueName(HKEY_CURRENT_USER, gHKCU_Search_Key, gHKCU_SEARCH_MATCHCASE_VALUENAME, strTemp)

            Catch ex As Exception
                glngErrorNumber = Err.Number
                gstrErrorMessage = Err.Description
                gstrMsg = GetResString(gERRNUM_SET_SEARCH) & " " & CStr(glngErrorNumber)
                gstrMsg = gstrMsg & ": " & gstrErrorMessage
                MsgBox(gstrMsg, MsgBoxStyle.Exclamation + MsgBoxStyle.OKOnly, "KB Utilities - CSearch::Let MatchCase()")

            End Try

        End Set
    End Property

    '-----------------------------------------------------------------------------------------
    ' Procedure:    AnyPart - (Get)
    ' Date/Time:    2/18/99
    '-----------------------------------------------------------------------------------------
    Property AnyPart() As Boolean
        Get
            Dim doCRegistry As CRegistry
            Dim strTemp As String
            ' AnyPart defaults to False when the value is absent or unreadable.
            AnyPart = False

            Try
                doCRegistry = New CRegistry
                ' AnyPart is read as text and mapped to a Boolean with the same rules as the other
                ' flags.
                strTemp = doCRegistry.vGetValueName(HKEY_CURRENT_USER, gHKCU_Search_Key, gHKCU_SEARCH_ANYPART_VALUENAME)

                If strTemp = "True" Then
                    AnyPart = True

                ElseIf strTemp = "False" Then
                    AnyPart = False

                End If

            Catch ex As Exception
                glngErrorNumber = Err.Number
                gstrErrorMessage = Err.Description
                gstrMsg = GetResString(gERRNUM_GET_SEARCH) & " " & CStr(glngErrorNumber)
                gstrMsg = gstrMsg & ": " & gstrErrorMessage
                MsgBox(gstrMsg, MsgBoxStyle.Exclamation + MsgBoxStyle.OKOnly, "KB Utilities - CSearch::Get AnyPart()")

            End Try
        End Get
        Set(ByVal Value As Boolean)
            Dim doCRegistry As CRegistry
            Dim strTemp As String

            Try
                doCRegistry = New CRegistry

                If Value = True Then
                    strTemp = "True"

                ElseIf Value = False Then
                    strTemp = "False"

                End If

                ' The AnyPart value is overwritten with the text form of Value.
                doCRegistry.SetValueName(HKEY_CURRENT_USER, gHKCU_Search_Key, gHKCU_SEARCH_ANYPART_VALUENAME, strTemp)

            Catch ex As Exception
                glngErrorNumber = Err.Number
                gstrErrorMessage = Err.Description
                gstrMsg = GetResString(gERRNUM_SET_SEARCH) & " " & CStr(glngErrorNumber)
                gstrMsg = gstrMsg & ": " & gstrErrorMessage
                MsgBox(gstrMsg, MsgBoxStyle.Exclamation + MsgBoxStyle.OKOnly, "KB Utilities - CSearch::Let AnyPart()")

            End Try

        End Set
    End Property

    '-----------------------------------------------------------------------------------------
    ' Procedure:    FuzzySearch - (Get)
    ' Date/Time:    2/18/99
    '-----------------------------------------------------------------------------------------
    Property FuzzySearch() As Boolean
        Get
            ' There is no explicit default here, but the return value of a Boolean property starts
            ' as False. A missing or unknown value therefore still gives False.
            Dim doCRegistry As CRegistry
            Dim strTemp As String

            Try
                doCRegistry = New CRegistry
                strTemp = doCRegistry.vGetValueName(HKEY_CURRENT_USER, gHKCU_Search_Key, gHKCU_SEARCH_FUZZYSEARCH_VALUENAME)

                ' FuzzySearch stores only the on/off choice; the degree is kept separately in
                ' FuzzyLevel.
                If strTemp = "True" Then
                    FuzzySearch = True

                ElseIf strTemp = "False" Then
                    FuzzySearch = False

                End If

            Catch ex As Exception
                glngErrorNumber = Err.Number
                gstrErrorMessage = Err.Description
                gstrMsg = GetResString(gERRNUM_GET_SEARCH) & " " & CStr(glngErrorNumber)
                gstrMsg = gstrMsg & ": " & gstrErrorMessage
                MsgBox(gstrMsg, MsgBoxStyle.Exclamation + MsgBoxStyle.OKOnly, "KB Utilities - CSearch::Get FuzzySearch()")

            End Try

        End Get
        Set(ByVal Value As Boolean)
            Dim doCRegistry As CRegistry
            Dim strTemp As String

            Try
                doCRegistry = New CRegistry

                If Value = True Then
                    strTemp = "True"

                ElseIf Value = False Then
                    strTemp = "False"

                End If

                ' Writes the FuzzySearch flag as "True" or "False".
                doCRegistry.SetValueName(HKEY_CURRENT_USER, gHKCU_Search_Key, gHKCU_SEARCH_FUZZYSEARCH_VALUENAME, strTemp)

            Catch ex As Exception
                glngErrorNumber = Err.Number
                gstrErrorMessage = Err.Description
                gstrMsg = GetResString(gERRNUM_SET_SEARCH) & " " & CStr(glngErrorNumber)
                gstrMsg = gstrMsg & ": " & gstrErrorMessage
                MsgBox(gstrMsg, MsgBoxStyle.Exclamation + MsgBoxStyle.OKOnly, "KB Utilities - CSearch::Let FuzzySearch()")

            End Try
        End Set
    End Property

    '-----------------------------------------------------------------------------------------
    ' Procedure:    FuzzyLevel - (Get)
    ' Date/Time:    2/18/99
    '-----------------------------------------------------------------------------------------
    Property FuzzyLevel() As Integer
        Get
            Try
                Dim doCRegistry As New CRegistry
                ' With Option Strict Off, the registry result is converted to Integer implicitly.
                ' If the stored text cannot be converted, the error is reported in the Catch and
                ' the getter returns 0, the Integer default.
                FuzzyLevel = doCRegistry.vGetValueName(HKEY_CURRENT_USER, gHKCU_Search_Key, gHKCU_SEARCH_FUZZYLEVEL_VALUENAME)

                ' Exit Property returns the value already assigned to FuzzyLevel.
                Exit Property

            Catch ex As Exception
                glngErrorNumber = Err.Number
                gstrErrorMessage = Err.Description
                gstrMsg = GetResString(gERRNUM_GET_SEARCH) & " " & CStr(glngErrorNumber)
                gstrMsg = gstrMsg & ": " & gstrErrorMessage
                MsgBox(gstrMsg, MsgBoxStyle.Exclamation + MsgBoxStyle.OKOnly, "KB Utilities - CSearch::Get FuzzyLevel()")

                Exit Property

            End Try

        End Get
        Set(ByVal Value As Integer)
            Try
                Dim doCRegistry As New CRegistry
                ' Value is passed to SetValueName as an Integer, not turned into "True"/"False"
                ' text. How it is stored depends on CRegistry.SetValueName.
                doCRegistry.SetValueName(HKEY_CURRENT_USER, gHKCU_Search_Key, gHKCU_SEARCH_FUZZYLEVEL_VALUENAME, Value)

                Exit Property

            Catch ex As Exception
                glngErrorNumber = Err.Number
                gstrErrorMessage = Err.Description
                gstrMsg = GetResString(gERRNUM_SET_SEARCH) & " " & CStr(glngErrorNumber)
                gstrMsg = gstrMsg & ": " & gstrErrorMessage
                MsgBox(gstrMsg, MsgBoxStyle.Exclamation + MsgBoxStyle.OKOnly, "KB Utilities - CSearch::Let FuzzyLevel()")

                Exit Property

            End Try
        End Set
    End Property

    '-----------------------------------------------------------------------------------------
    ' Procedure:    ByRelease - (Get)
    ' Date/Time:    2/18/99
    '-----------------------------------------------------------------------------------------
    Property ByRelease() As Boolean
        Get
            ' Same flag pattern: only "True" yields True, and any other stored text gives the
            ' default False.
            Dim doCRegistry As CRegistry
            Dim strTemp As String

            Try
                doCRegistry = New CRegistry
                strTemp = doCRegistry.vGetValueName(HKEY_CURRENT_USER, gHKCU_Search_Key, gHKCU_SEARCH_BYRELEASE_VALUENAME)

                If strTemp = "True" Then
                    ByRelease = True

                ElseIf strTemp = "False" Then
                    ByRelease = False

                End If

            Catch ex As Exception
                glngErrorNumber = Err.Number
                gstrErrorMessage = Err.Description
                gstrMsg = GetResString(gERRNUM_GET_SEARCH) & " " & CStr(glngErrorNumber)
                gstrMsg = gstrMsg & ": " & gstrErrorMessage
                MsgBox(gstrMsg, MsgBoxStyle.Exclamation + MsgBoxStyle.OKOnly, "KB Utilities - CSearch::Get ByRelease()")

            End Try

        End Get
        Set(ByVal Value As Boolean)
            Dim doCRegistry As CRegistry
            Dim strTemp As String

            Try
                doCRegistry = New CRegistry

                If Value = True Then
                    strTemp = "True"

                ElseIf Value = False Then
                    strTemp = "False"

                End If

                ' The ByRelease value is written as "True" or "False".
                doCRegistry.SetValueName(HKEY_CURRENT_USER, gHKCU_Search_Key, gHKCU_SEARCH_BYRELEASE_VALUENAME, strTemp)

            Catch ex As Exception
                glngErrorNumber = Err.Number
                gstrErrorMessage = Err.Description
                gstrMsg = GetResString(gERRNUM_SET_SEARCH) & " " & CStr(glngErrorNumber)
                gstrMsg = gstrMsg & ": " & gstrErrorMessage
                MsgBox(gstrMsg, MsgBoxStyle.Exclamation + MsgBoxStyle.OKOnly, "KB Utilities - CSearch::Let ByRelease()")

            End Try

        End Set
    End Property

    '-----------------------------------------------------------------------------------------
    ' Procedure:    HitHighlightColor - (Get)
    ' Date/Time:    2/18/99
    '-----------------------------------------------------------------------------------------
    Property HitHighlightColor() As Integer
        Get
            Try
                Dim doCRegistry As New CRegistry
                ' The colour number is converted implicitly like FuzzyLevel. A value that cannot
                ' be converted gives 0 after the error dialog.
                HitHighlightColor = doCRegistry.vGetValueName(HKEY_CURRENT_USER, gHKCU_Search_Key, gHKCU_SEARCH_HIGHLIGHT_VALUENAME)

                Exit Property

            Catch ex As Exception
                glngErrorNumber = Err.Number
                gstrErrorMessage = Err.Description
                gstrMsg = GetResString(gERRNUM_GET_SEARCH) & " " & CStr(glngErrorNumber)
                gstrMsg = gstrMsg & ": " & gstrErrorMessage
                MsgBox(gstrMsg, MsgBoxStyle.Exclamation + MsgBoxStyle.OKOnly, "KB Utilities - CSearch::Get HitHighlightColor()")

                Exit Property

            End Try

        End Get
        Set(ByVal Value As Integer)
            Try
                Dim doCRegistry As New CRegistry
                ' The Integer colour is stored as given, with no range check, so any Integer the
                ' caller passes is written.
                doCRegistry.SetValueName(HKEY_CURRENT_USER, gHKCU_Search_Key, gHKCU_SEARCH_HIGHLIGHT_VALUENAME, Value)

                Exit Property

            Catch ex As Exception
                glngErrorNumber = Err.Number
                gstrErrorMessage = Err.Description
                gstrMsg = GetResString(gERRNUM_SET_SEARCH) & " " & CStr(glngErrorNumber)
                gstrMsg = gstrMsg & ": " & gstrErrorMessage
                MsgBox(gstrMsg, MsgBoxStyle.Exclamation + MsgBoxStyle.OKOnly, "KB Utilities - CSearch::Let HitHighlightColor()")

                Exit Property

            End Try
        End Set
    End Property

    '-----------------------------------------------------------------------------------------
    ' Procedure:    MultiWord - (Get)
    ' Date/Time:    2/18/99
    '-----------------------------------------------------------------------------------------
    Property MultiWord() As Integer
        Get
            Try
                Dim doCRegistry As New CRegistry
                ' MultiWord is an Integer setting, not a flag. It is read and converted like the
                ' other numeric values, and falls back to 0 on error.
                MultiWord = doCRegistry.vGetValueName(HKEY_CURRENT_USER, gHKCU_Search_Key, gHKCU_SEARCH_MULTIWORD_VALUENAME)

                Exit Property

            Catch ex As Exception
                glngErrorNumber = Err.Number
                gstrErrorMessage = Err.Description
                gstrMsg = GetResString(gERRNUM_GET_SEARCH) & " " & CStr(glngErrorNumber)
                gstrMsg = gstrMsg & ": " & gstrErrorMessage
                MsgBox(gstrMsg, MsgBoxStyle.Exclamation + MsgBoxStyle.OKOnly, "KB Utilities - CSearch::Get MultiWord()")

                Exit Property

            End Try

        End Get
        Set(ByVal Value As Integer)
            Try
                Dim doCRegistry As New CRegistry
                ' Stores MultiWord unchanged. Any meaning of its numbers is decided by the code
                ' that reads it.
                doCRegistry.SetValueName(HKEY_CURRENT_USER, gHKCU_Search_Key, gHKCU_SEARCH_MULTIWORD_VALUENAME, Value)

                Exit Property

            Catch ex As Exception
                glngErrorNumber = Err.Number
                gstrErrorMessage = Err.Description
                gstrMsg = GetResString(gERRNUM_SET_SEARCH) & " " & CStr(glngErrorNumber)
                gstrMsg = gstrMsg & ": " & gstrErrorMessage
                MsgBox(gstrMsg, MsgBoxStyle.Exclamation + MsgBoxStyle.OKOnly, "KB Utilities - CSearch::Let MultiWord()")

                Exit Property

            End Try
        End Set
    End Property

    '-----------------------------------------------------------------------------------------
    ' Procedure:    ShowResultGrid - (Get)
    ' Date/Time:    2/18/99
    '-----------------------------------------------------------------------------------------
    Property ShowResultGrid() As Boolean
        Get
            Dim doCRegistry As CRegistry
            Dim strTemp As String
            ' ShowResultGrid defaults to False unless the registry holds exactly "True".
            ShowResultGrid = False

            Try
                doCRegistry = New CRegistry
                strTemp = doCRegistry.vGetValueName(HKEY_CURRENT_USER, gHKCU_Search_Key, gHKCU_SEARCH_RESULTGRID_VALUENAME)

                If strTemp = "True" Then
                    ShowResultGrid = True

                ElseIf strTemp = "False" Then
                    ShowResultGrid = False

                End If

            Catch ex As Exception
                glngErrorNumber = Err.Number
                gstrErrorMessage = Err.Description
                gstrMsg = GetResString(gERRNUM_GET_SEARCH) & " " & CStr(glngErrorNumber)
                gstrMsg = gstrMsg & ": " & gstrErrorMessage
                MsgBox(gstrMsg, MsgBoxStyle.Exclamation + MsgBoxStyle.OKOnly, "KB Utilities - CSearch::Get ShowResultGrid()")

            End Try

        End Get
        Set(ByVal Value As Boolean)
            Dim doCRegistry As CRegistry
            Dim strTemp As String

            Try
                doCRegistry = New CRegistry

                If Value = True Then
                    strTemp = "True"

                ElseIf Value = False Then
                    strTemp = "False"

                End If

                ' The ShowResultGrid value is replaced with "True" or "False".
                doCRegistry.SetValueName(HKEY_CURRENT_USER, gHKCU_Search_Key, gHKCU_SEARCH_RESULTGRID_VALUENAME, strTemp)

            Catch ex As Exception
                glngErrorNumber = Err.Number
                gstrErrorMessage = Err.Description
                gstrMsg = GetResString(gERRNUM_SET_SEARCH) & " " & CStr(glngErrorNumber)
                gstrMsg = gstrMsg & ": " & gstrErrorMessage
                MsgBox(gstrMsg, MsgBoxStyle.Exclamation + MsgBoxStyle.OKOnly, "KB Utilities - CSearch::Let ShowResultGrid()")

            End Try
        End Set
    End Property

    '-----------------------------------------------------------------------------------------
    ' Procedure:    ShowKeywordIndexGrid - (Get)
    ' Date/Time:    2/18/99
    '-----------------------------------------------------------------------------------------
    Property ShowKeywordIndexGrid() As Boolean
        Get
            Dim doCRegistry As CRegistry
            Dim strTemp As String
            ' ShowKeywordIndexGrid also defaults to False unless the registry holds exactly
            ' "True".
            ShowKeywordIndexGrid = False

            Try
                doCRegistry = New CRegistry
                strTemp = doCRegistry.vGetValueName(HKEY_CURRENT_USER, gHKCU_Search_Key, gHKCU_SEARCH_KEYWORDINDEXGRID_VALUENAME)

                If strTemp = "True" Then
                    ShowKeywordIndexGrid = True

                ElseIf strTemp = "False" Then
                    ShowKeywordIndexGrid = False

                End If

            Catch ex As Exception
                glngErrorNumber = Err.Number
                gstrErrorMessage = Err.Description
                gstrMsg = GetResString(gERRNUM_GET_SEARCH) & " " & CStr(glngErrorNumber)
                gstrMsg = gstrMsg & ": " & gstrErrorMessage
                MsgBox(gstrMsg, MsgBoxStyle.Exclamation + MsgBoxStyle.OKOnly, "KB Utilities - CSearch::Get ShowKeywordIndexGrid()")

            End Try

        End Get
        Set(ByVal Value As Boolean)
            Dim doCRegistry As CRegistry
            Dim strTemp As String

            Try
                doCRegistry = New CRegistry

                If Value = True Then
                    strTemp = "True"

                ElseIf Value = False Then
                    strTemp = "False"

                End If

                ' Writes the keyword-index grid flag as text, like the other flags.
                doCRegistry.SetValueName(HKEY_CURRENT_USER, gHKCU_Search_Key, gHKCU_SEARCH_KEYWORDINDEXGRID_VALUENAME, strTemp)

            Catch ex As Exception
                glngErrorNumber = Err.Number
                gstrErrorMessage = Err.Description
                gstrMsg = GetResString(gERRNUM_SET_SEARCH) & " " & CStr(glngErrorNumber)
                gstrMsg = gstrMsg & ": " & gstrErrorMessage
                MsgBox(gstrMsg, MsgBoxStyle.Exclamation + MsgBoxStyle.OKOnly, "KB Utilities - CSearch::Let ShowKeywordIndexGrid()")

            End Try

        End Set
    End Property

    '-----------------------------------------------------------------------------------------
    ' Procedure:    HitColumnWidth - (Get)
    ' Date/Time:    2/18/99
    '-----------------------------------------------------------------------------------------
    Property HitColumnWidth() As Integer
        Get
            Try
                Dim doCRegistry As New CRegistry
                ' The width is converted implicitly to Integer. A value that cannot be converted
                ' shows the error dialog and returns 0.
                HitColumnWidth = doCRegistry.vGetValueName(HKEY_CURRENT_USER, gHKCU_Search_Key, gHKCU_SEARCH_HIT_COLUMN_WIDTH)

                Exit Property


            Catch ex As Exception
                glngErrorNumber = Err.Number
                gstrErrorMessage = Err.Description
                gstrMsg = GetResString(gERRNUM_GET_SEARCH) & " " & CStr(glngErrorNumber)
                gstrMsg = gstrMsg & ": " & gstrErrorMessage
                MsgBox(gstrMsg, MsgBoxStyle.Exclamation + MsgBoxStyle.OKOnly, "KB Utilities - CSearch::Get HitColumnWidth()")

                Exit Property

            End Try

        End Get
        Set(ByVal Value As Integer)
            Try
                Dim doCRegistry As New CRegistry
                ' The width is written as given. Nothing here limits it to a positive or minimum
                ' value.
                doCRegistry.SetValueName(HKEY_CURRENT_USER, gHKCU_Search_Key, gHKCU_SEARCH_HIT_COLUMN_WIDTH, Value)

                Exit Property

            Catch ex As Exception
                glngErrorNumber = Err.Number
                gstrErrorMessage = Err.Description
                gstrMsg = GetResString(gERRNUM_SET_SEARCH) & " " & CStr(glngErrorNumber)
                gstrMsg = gstrMsg & ": " & gstrErrorMessage
                MsgBox(gstrMsg, MsgBoxStyle.Exclamation + MsgBoxStyle.OKOnly, "KB Utilities - CSearch::Let HitColumnWidth()")

                Exit Property

            End Try
        End Set
    End Property

    '-----------------------------------------------------------------------------------------
    ' Procedure:    HitCountColumnWidth - (Get)
    ' Date/Time:    2/18/99
    '-----------------------------------------------------------------------------------------
    Property HitCountColumnWidth() As Integer
        Get
            Try
                Dim doCRegistry As New CRegistry
                ' Read and converted the same way as HitColumnWidth, with 0 returned after a
                ' failure.
                HitCountColumnWidth = doCRegistry.vGetValueName(HKEY_CURRENT_USER, gHKCU_Search_Key, gHKCU_SEARCH_HIT_COUNT_COLUMN_WIDTH)

                Exit Property

            Catch ex As Exception
                glngErrorNumber = Err.Number
                gstrErrorMessage = Err.Description
                gstrMsg = GetResString(gERRNUM_GET_SEARCH) & " " & CStr(glngErrorNumber)
                gstrMsg = gstrMsg & ": " & gstrErrorMessage
                MsgBox(gstrMsg, MsgBoxStyle.Exclamation + MsgBoxStyle.OKOnly, "KB Utilities - CSearch::Get HitCountColumnWidth()")

                Exit Property

            End Try
        End Get
        Set(ByVal Value As Integer)
            Try
                Dim doCRegistry As New CRegistry
                ' The width is written unchanged, next to HitColumnWidth under the same key.
                doCRegistry.SetValueName(HKEY_CURRENT_USER, gHKCU_Search_Key, gHKCU_SEARCH_HIT_COUNT_COLUMN_WIDTH, Value)

                Exit Property

            Catch ex As Exception
                glngErrorNumber = Err.Number
                gstrErrorMessage = Err.Description
                gstrMsg = GetResString(gERRNUM_SET_SEARCH) & " " & CStr(glngErrorNumber)
                gstrMsg = gstrMsg & ": " & gstrErrorMessage
                MsgBox(gstrMsg, MsgBoxStyle.Exclamation + MsgBoxStyle.OKOnly, "KB Utilities - CSearch::Let HitCountColumnWidth()")

                Exit Property

            End Try
        End Set
    End Property

    '-----------------------------------------------------------------------------------------
    ' Procedure:    ExactPhrase - (Get)
    ' Date/Time:    2/18/99
    '-----------------------------------------------------------------------------------------
    Property ExactPhrase() As Boolean
        Get
            Try
                Dim doCRegistry As New CRegistry
                Dim strTemp As String = doCRegistry.vGetValueName(HKEY_CURRENT_USER, gHKCU_Search_Key, gHKCU_SEARCH_EXACTPHRASE_VALUENAME)

                ' Unlike the other flags, this uses Else, so every stored value other than "True",
                ' including a missing one, sets False outright. The result is the same as the
                ' other getters' default.
                If strTemp = "True" Then
                    ExactPhrase = True

                Else
                    ExactPhrase = False

                End If

            Catch ex As Exception
                glngErrorNumber = Err.Number
                gstrErrorMessage = Err.Description
                gstrMsg = GetResString(gERRNUM_GET_SEARCH) & " " & CStr(glngErrorNumber)
                gstrMsg = gstrMsg & ": " & gstrErrorMessage
                MsgBox(gstrMsg, MsgBoxStyle.Exclamation + MsgBoxStyle.OKOnly, "KB Utilities - CSearch::Get ExactPhrase()")

            End Try

        End Get
        Set(ByVal Value As Boolean)
            Try
                Dim doCRegistry As New CRegistry
                Dim strTemp As String

                ' Else covers the only other Boolean value, so strTemp is always "True" or
                ' "False".
                If Value = True Then
                    strTemp = "True"

                Else
                    strTemp = "False"

                End If

                doCRegistry.SetValueName(HKEY_CURRENT_USER, gHKCU_Search_Key, gHKCU_SEARCH_EXACTPHRASE_VALUENAME, strTemp)


            Catch ex As Exception
                glngErrorNumber = Err.Number
                gstrErrorMessage = Err.Description
                gstrMsg = GetResString(gERRNUM_SET_SEARCH) & " " & CStr(glngErrorNumber)
                gstrMsg = gstrMsg & ": " & gstrErrorMessage
                MsgBox(gstrMsg, MsgBoxStyle.Exclamation + MsgBoxStyle.OKOnly, "KB Utilities - CSearch::Let ExactPhrase()")

            End Try

        End Set
    End Property

#End Region

#Region "Methods"

    '-----------------------------------------------------------------------------------------
    ' Procedure:    checkBookSetHidden
    ' Date/Time:    2/18/99
    '-----------------------------------------------------------------------------------------
    Function checkBookSetHidden(ByVal strBookSetName As String) As Boolean
        ' doFound starts as False, so the function returns False unless a matching entry is found.
        Dim doFound As Boolean
        Dim colRet As Collection
        Dim i As Integer

        Try
            checkBookSetHidden = False
            ' Each call reads the hidden list from the registry again through the HideKB getter,
            ' so a change made through the setter is seen on the next call.
            colRet = HideKB

            ' HideKB can be Nothing after an error in its getter. The check avoids reading Count
            ' on Nothing, and the result stays False.
            If Not colRet Is Nothing Then
                For i = 1 To colRet.Count
                    ' CompareMethod.Text makes the match case-insensitive, and StrComp returns 0
                    ' on a match. "manuals" matches a stored "Manuals". The search stops at the
                    ' first match, so duplicate entries do not change the result.
                    If StrComp(strBookSetName, colRet.Item(i), CompareMethod.Text) = 0 Then
                        doFound = True
                        Exit For
                    End If
                Next
            End If

            ' Returns the match result. When the list is empty, or HideKB is Nothing, this is
            ' False.
            checkBookSetHidden = doFound

        Catch ex As Exception
            ' Set the error information into variables.
            glngErrorNumber = Err.Number
            gstrErrorMessage = Err.Description
            ' A failure here uses the same "get" error resource as the property getters, and the
            ' function then returns False.
            gstrMsg = GetResString(gERRNUM_GET_SEARCH) & " " & CStr(glngErrorNumber)
            gstrMsg = gstrMsg & ": " & gstrErrorMessage
            MsgBox(gstrMsg, MsgBoxStyle.Exclamation + MsgBoxStyle.OKOnly, "KB Utilities - CSearch::checkBookSetHidden")

        End Try
    End Function

#End Region

    ''' <summary>
    ''' The number of lines of search results to be displayed.
    ''' </summary>
    ''' <value>An integer value.</value>
    ''' <returns>An integer value.</returns>
    ''' <remarks>Expects the registry to be around with a value.</remarks>
    Property SearchResultLength() As Integer
        Get
            Try
                Dim doCRegistry As New CRegistry
                ' The registry result is converted to Integer on return, because Option Strict is
                ' Off.
                Return doCRegistry.vGetValueName(HKEY_CURRENT_USER, gHKCU_Search_Key, gHKCU_SEARCH_SEARCH_RESULT_LENGTH)

            Catch ex As Exception
                ' This Catch shows only the exception message and does not fill the global error
                ' variables. The caption comes from GetCurrentMethod, which gives the accessor's
                ' name, such as get_SearchResultLength. After the dialog the getter returns 0.
                MessageBox.Show(ex.Message, Reflection.MethodInfo.GetCurrentMethod.Name)

            End Try
        End Get
        Set(ByVal value As Integer)
            Try
                Dim doCRegistry As New CRegistry
                ' The line count is stored as given, with no range check.
                doCRegistry.SetValueName(HKEY_CURRENT_USER, gHKCU_Search_Key, gHKCU_SEARCH_SEARCH_RESULT_LENGTH, value)

            Catch ex As Exception
                ' Reports a write failure with the setter's accessor name as the caption, and does
                ' not fill the global error variables.
                MessageBox.Show(ex.Message, Reflection.MethodInfo.GetCurrentMethod.Name)

            End Try
        End Set
    End Property


End Class
