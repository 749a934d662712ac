' Gathers settings from an XML document and from the current user's registry into shared global
' variables. CContentHandlerImpl receives SAX callbacks. Each start tag records the element name,
' and the text that follows is routed by that name into the gstrMaster* globals or into a row of
' gstrFiles, whose row index gintNumberOfFiles advances at each file element. CContent reads and
' writes semicolon-joined lists and "True"/"False" flags under gHKCU_Content_Key through
' CRegistry. It also reorders a slash-separated date into the user's short date field order. Every
' public member reports failures in a message box instead of raising them.
Imports KB_Utilities.DynHelpGlobalVariable
Imports Microsoft.Win32

''' <summary>
''' Keeps per-element state between SAX callbacks and writes results only to globals, so callers
''' read them after parsing, and a second parse adds to the same counters and gstrTemp.
''' </summary>
Friend Class CContentHandlerImpl
    Implements Interop.MSXML2.IVBSAXContentHandler
    ''' <summary>
    ''' Local name of the most recently started element; characters uses it to decide which global
    ''' receives the text.
    ''' </summary>
    Dim strCurrentLocation As String
    ''' <summary>
    ''' True from a start tag until the next end tag, in any element.
    ''' </summary>
    Dim boolOK As Boolean
    ''' <summary>
    ''' Text gathered so far for the current element, since one element's text may arrive in several
    ''' characters calls.
    ''' </summary>
    Dim strCurrentText As String

    Private Sub IVBSAXContentHandler_startElement(ByRef strNamespaceURI As String, ByRef strLocalName As String, ByRef strQName As String, ByVal attributes As Interop.MSXML2.IVBSAXAttributes) Implements Interop.MSXML2.IVBSAXContentHandler.startElement
        ' Errors in this handler are skipped statement by statement, so a failing attribute read
        ' does not stop parsing.
        On Error Resume Next

        ' Resetting here means text never carries over from one element to the next.
        boolOK = True
        strCurrentText = Nothing

        ' Each file element opens a new row, so the Name, FullName and FileLocation children that
        ' follow write into the row numbered by the new count.
        If strLocalName = "DeviceDefFile" Or strLocalName = "BlockDefFile" Or strLocalName = "IncludeFile" Or strLocalName = "OtherFile" Then
            gintNumberOfFiles = gintNumberOfFiles + 1
        End If

        Dim i As Short

        ' Every attribute of every element is appended to gstrTemp as a leading space plus
        ' name="value", so attributes a=1 and b=2 add ` a="1" b="2"`.
        For i = 0 To attributes.length - 1
            gstrTemp = gstrTemp & " " & attributes.getLocalName(i) & "=" & """" & attributes.getValue(i) & """"
        Next i

        strCurrentLocation = strLocalName
    End Sub

    Private Sub IVBSAXContentHandler_endElement(ByRef strNamespaceURI As String, ByRef strLocalName As String, ByRef strQName As String) Implements Interop.MSXML2.IVBSAXContentHandler.endElement
        ' Clearing on any end tag means text after a nested child's close, such as the trailing
        ' whitespace of a parent, is not gathered.
        boolOK = False
    End Sub

    Private Sub IVBSAXContentHandler_characters(ByRef strText As String) Implements Interop.MSXML2.IVBSAXContentHandler.characters
        On Error Resume Next
        ' The parser delivers bare line feeds, and they are turned into CR LF pairs before being
        ' stored.
        strText = Replace(strText, vbLf, vbCrLf)

        ' boolOK is set in startElement and cleared at the end tag. So the chunks of an element's
        ' text are gathered, and text that follows a child's end tag is ignored.
        If boolOK Then
            strCurrentText = strCurrentText & strText
            ' The ByRef parameter is overwritten with the full text so far, and each matching
            ' global is reassigned on every chunk, so chunks "Ab" and "cd" leave the global
            ' holding "Abcd".
            strText = strCurrentText
            If strCurrentLocation = "MasterVendor" Then
                gstrMasterVendor = strText
            End If
            If strCurrentLocation = "MasterDevice" Then
                gstrMasterDevice = strText
            End If
            If strCurrentLocation = "MasterModel" Then
                gstrMasterModel = strText
            End If
            If strCurrentLocation = "MasterRevision" Then
                gstrMasterRevision = strText
            End If
            If strCurrentLocation = "MasterNode" Then
                gstrMasterNode = strText
            End If
            If strCurrentLocation = "MasterRelease" Then
                gstrMasterRelease = strText
            End If
            ' Columns 1, 2 and 3 of the current gstrFiles row take the name, full name and
            ' location text, whichever of the three file kinds is open.
            If strCurrentLocation = "DefName" Or strCurrentLocation = "IncludeName" Or strCurrentLocation = "OtherName" Then
                gstrFiles(gintNumberOfFiles, 1) = strText
            ElseIf strCurrentLocation = "DefFullName" Or strCurrentLocation = "IncludeFullName" Or strCurrentLocation = "OtherFullName" Then
                gstrFiles(gintNumberOfFiles, 2) = strText
            ElseIf strCurrentLocation = "DefFileLocation" Or strCurrentLocation = "IncludeFileLocation" Or strCurrentLocation = "OtherFileLocation" Then
                gstrFiles(gintNumberOfFiles, 3) = strText
            End If
        End If
    End Sub

    ''' <summary>
    ''' The interface requires the members below. They keep nothing, so the locator, document
    ''' boundaries, prefixes, ignorable whitespace, instructions and skipped entities have no effect
    ''' on the gathered state.
    ''' </summary>
    Private WriteOnly Property IVBSAXContentHandler_documentLocator() As Interop.MSXML2.IVBSAXLocator Implements Interop.MSXML2.IVBSAXContentHandler.documentLocator
        Set(ByVal Value As Interop.MSXML2.IVBSAXLocator)
        End Set
    End Property

    Private Sub IVBSAXContentHandler_endDocument() Implements Interop.MSXML2.IVBSAXContentHandler.endDocument
    End Sub

    Private Sub IVBSAXContentHandler_endPrefixMapping(ByRef strPrefix As String) Implements Interop.MSXML2.IVBSAXContentHandler.endPrefixMapping
    End Sub

    Private Sub IVBSAXContentHandler_ignorableWhitespace(ByRef strChars As String) Implements Interop.MSXML2.IVBSAXContentHandler.ignorableWhitespace
    End Sub

    Private Sub IVBSAXContentHandler_processingInstruction(ByRef target As String, ByRef data As String) Implements Interop.MSXML2.IVBSAXContentHandler.processingInstruction
    End Sub

    Private Sub IVBSAXContentHandler_skippedEntity(ByRef strName As String) Implements Interop.MSXML2.IVBSAXContentHandler.skippedEntity
    End Sub

    Private Sub IVBSAXContentHandler_startDocument() Implements Interop.MSXML2.IVBSAXContentHandler.startDocument
    End Sub

    Private Sub IVBSAXContentHandler_startPrefixMapping(ByRef strPrefix As String, ByRef strURI As String) Implements Interop.MSXML2.IVBSAXContentHandler.startPrefixMapping
    End Sub
End Class

Public Class CContent

    'First time through - the class is initialized
    '--------------------------------------------------------------------------------------------------------------------------
    Public Sub New()
        ' A failure in Main is shown to the user and the object is still constructed.
        Try
            Main()
        Catch ex As Exception
            glngErrorNumber = Err.Number
            gstrErrorMessage = Err.Description
            gstrMsg = glngErrorNumber
            gstrMsg = gstrMsg & ": " & gstrErrorMessage
            MsgBox(gstrMsg, MsgBoxStyle.Exclamation + MsgBoxStyle.OKOnly, "KB Utilities - CContent::New()")
        End Try
    End Sub

    Public Property HideKB() As Collection
        Get
            Dim strKey As String
            Dim x() As String
            Dim coll As New Collection

            Try
                Dim reg As New CRegistry
                ' The stored value is one string of items, each followed by a semicolon, as
                ' written by the setter below.
                strKey = reg.vGetValueName(HKEY_CURRENT_USER, gHKCU_Content_Key, gHKCU_CONTENT_HIDEKB_VALUENAME)
                ' A trailing semicolon yields an empty last element, and empty elements are
                ' skipped, so "A;B;" gives the collection A, B.
                x = Split(strKey, ";")
                Dim i As Integer
                For i = 0 To CShort(UBound(x))
                    If x(i) <> vbNullString Then coll.Add(x(i))
                Next

                ' The loop leaves i one past UBound, so whenever Split returns any element the
                ' collection is returned, possibly empty. Otherwise, and after a caught error, the
                ' getter ends without Return and yields Nothing.
                If i > 0 Then
                    Return coll
                End If
            Catch ex As Exception
                glngErrorNumber = Err.Number
                gstrErrorMessage = Err.Description
                gstrMsg = GetResString(gERRNUM_GET_CONTENT) & " " & glngErrorNumber
                gstrMsg = gstrMsg & ": " & gstrErrorMessage
                MsgBox(gstrMsg, MsgBoxStyle.Exclamation + MsgBoxStyle.OKOnly, "KB Utilities - CContent::Get HideKB()")
            End Try
        End Get

        Set(ByVal Value As Collection)
            Dim i As Integer
            Try
                Dim reg As New CRegistry
                Dim strKey As String = Nothing
                ' A Nothing collection skips the loop and passes a Nothing string to SetValueName.
                If Not Value Is Nothing Then
                    Dim j As Integer = Value.Count()
                    For i = 1 To j
                        ' Items are joined with a semicolon after each one, so A, B is stored as
                        ' "A;B;", the form the getter splits.
                        strKey = strKey & Value.Item(i) & ";"
                    Next
                End If
                reg.SetValueName(HKEY_CURRENT_USER, gHKCU_Content_Key, gHKCU_CONTENT_HIDEKB_VALUENAME, strKey)
            Catch ex As Exception
                glngErrorNumber = Err.Number
                gstrErrorMessage = Err.Description
                gstrMsg = GetResString(gERRNUM_SET_CONTENT) & " " & glngErrorNumber
                gstrMsg = gstrMsg & ": " & gstrErrorMessage
                MsgBox(gstrMsg, MsgBoxStyle.Exclamation + MsgBoxStyle.OKOnly, "KB Utilities - CContent::Let HideKB()")
            End Try
        End Set
    End Property

    Public Property HideTopics() As Collection
        Get
            Dim strKey As String
            Dim x() As String
            Dim coll As New Collection
            Dim i As Integer

            Try
                Dim reg As New CRegistry
                strKey = reg.vGetValueName(HKEY_CURRENT_USER, gHKCU_Content_Key, gHKCU_CONTENT_HIDETOPIC_VALUENAME)
                ' Parsed the same way as HideKB: empty pieces are dropped and the collection is
                ' returned once the loop has run.
                x = Split(strKey, ";")

                For i = 0 To UBound(x)
                    If x(i) <> vbNullString Then coll.Add(x(i))
                Next

                If i > 0 Then
                    Return coll
                End If
            Catch ex As Exception
                glngErrorNumber = Err.Number
                gstrErrorMessage = Err.Description
                gstrMsg = GetResString(gERRNUM_GET_CONTENT) & " " & glngErrorNumber
                gstrMsg = gstrMsg & ": " & gstrErrorMessage
                MsgBox(gstrMsg, MsgBoxStyle.Exclamation + MsgBoxStyle.OKOnly, "KB Utilities - CContent::Get HideTopics()")
            End Try
        End Get

        Set(ByVal Value As Collection)
            Try
                Dim i As Short
                Dim reg As New CRegistry
                Dim strKey As String = Nothing
                ' Unlike HideKB, Value is not tested for Nothing here; a Nothing collection raises
                ' an exception that reaches the message box below, and no value is written.
                For i = 1 To Value.Count()
                    strKey = strKey & Value.Item(i) & ";"
                Next

                reg.SetValueName(HKEY_CURRENT_USER, gHKCU_Content_Key, gHKCU_CONTENT_HIDETOPIC_VALUENAME, strKey)
            Catch ex As Exception
                glngErrorNumber = Err.Number
                gstrErrorMessage = Err.Description
                gstrMsg = GetResString(gERRNUM_SET_CONTENT) & " " & glngErrorNumber
                gstrMsg = gstrMsg & ": " & gstrErrorMessage
                MsgBox(gstrMsg, MsgBoxStyle.Exclamation + MsgBoxStyle.OKOnly, "KB Utilities - CContent::Let HideTopics()")
            End Try
        End Set
    End Property

    Public Property HideIcons() As Boolean
        Get
            Dim bHideIcons As Boolean
            Try
                Dim reg As New CRegistry
                Dim strKey As String

                strKey = reg.vGetValueName(HKEY_CURRENT_USER, gHKCU_Content_Key, gHKCU_CONTENT_HIDEICONS_VALUENAME)

                ' Only the exact string "True" gives True. A missing value, different casing or
                ' any other text leaves the default False.
                If strKey = "True" Then
                    bHideIcons = True
                ElseIf strKey = "False" Then
                    bHideIcons = False
                End If
            Catch ex As Exception
                glngErrorNumber = Err.Number
                gstrErrorMessage = Err.Description
                gstrMsg = GetResString(gERRNUM_GET_CONTENT) & " " & glngErrorNumber
                gstrMsg = gstrMsg & ": " & gstrErrorMessage
                MsgBox(gstrMsg, MsgBoxStyle.Exclamation + MsgBoxStyle.OKOnly, "KB Utilities - CContent::Get HideIcons()")
            End Try
            Return bHideIcons
        End Get
        Set(ByVal Value As Boolean)
            Try
                Dim reg As New CRegistry
                Dim strKey As String = Nothing

                ' The flag is stored as the text "True" or "False", the only strings the getter
                ' compares against.
                If Value = True Then
                    strKey = "True"
                ElseIf Value = False Then
                    strKey = "False"
                End If

                reg.SetValueName(HKEY_CURRENT_USER, gHKCU_Content_Key, gHKCU_CONTENT_HIDEICONS_VALUENAME, strKey)
            Catch ex As Exception
                glngErrorNumber = Err.Number
                gstrErrorMessage = Err.Description
                gstrMsg = GetResString(gERRNUM_SET_CONTENT) & " " & glngErrorNumber
                gstrMsg = gstrMsg & ": " & gstrErrorMessage
                MsgBox(gstrMsg, MsgBoxStyle.Exclamation + MsgBoxStyle.OKOnly, "KB Utilities - CContent::Let HideIcons()")
            End Try
        End Set
    End Property

    Public Property HideFavorites() As Boolean
        Get
            Dim bHideFavorites As Boolean
            Try
                Dim reg As New CRegistry
                Dim strKey As String

                ' Read the same way as HideIcons: anything but "True" yields False.
                strKey = reg.vGetValueName(HKEY_CURRENT_USER, gHKCU_Content_Key, gHKCU_CONTENT_HIDEFAVORITES_VALUENAME)

                If strKey = "True" Then
                    bHideFavorites = True
                ElseIf strKey = "False" Then
                    bHideFavorites = False
                End If
            Catch ex As Exception
                glngErrorNumber = Err.Number
                gstrErrorMessage = Err.Description
                gstrMsg = GetResString(gERRNUM_GET_CONTENT) & " " & glngErrorNumber
                gstrMsg = gstrMsg & ": " & gstrErrorMessage
                MsgBox(gstrMsg, MsgBoxStyle.Exclamation + MsgBoxStyle.OKOnly, "KB Utilities - CContent::Get HideFavorites()")
            End Try
            Return bHideFavorites
        End Get
        Set(ByVal Value As Boolean)
            Try
                Dim reg As New CRegistry
                Dim strKey As String = Nothing

                If Value = True Then
                    strKey = "True"
                ElseIf Value = False Then
                    strKey = "False"
                End If

                reg.SetValueName(HKEY_CURRENT_USER, gHKCU_Content_Key, gHKCU_CONTENT_HIDEFAVORITES_VALUENAME, strKey)
            Catch ex As Exception
                glngErrorNumber = Err.Number
                gstrErrorMessage = Err.Description
                gstrMsg = GetResString(gERRNUM_SET_CONTENT) & " " & glngErrorNumber
                gstrMsg = gstrMsg & ": " & gstrErrorMessage
                MsgBox(gstrMsg, MsgBoxStyle.Exclamation + MsgBoxStyle.OKOnly, "KB Utilities - CContent::Let HideFavorites()")
            End Try
        End Set
    End Property

    Public Function checkBookSetHidden(ByVal strBookSetName As String) As Boolean
        Try
            Dim bHideBookSet As Boolean = False
            Dim i As Integer
            ' Each call reads the registry again through the HideKB getter. A Nothing result, from
            ' a read error, means no set counts as hidden.
            Dim arrItems As Collection = HideKB

            If Not arrItems Is Nothing Then
                For i = 1 To arrItems.Count()
                    ' The comparison ignores case, so "Sample" matches a stored "sample".
                    If (StrComp(strBookSetName, arrItems.Item(i), CompareMethod.Text) = 0) Then
                        bHideBookSet = True
                        Exit For
                    End If
                Next
            End If
            Return bHideBookSet
        Catch ex As Exception
            glngErrorNumber = Err.Number
            gstrErrorMessage = Err.Description
            gstrMsg = GetResString(gERRNUM_GET_CONTENT) & " " & glngErrorNumber
            gstrMsg = gstrMsg & ": " & gstrErrorMessage
            MsgBox(gstrMsg, MsgBoxStyle.Exclamation + MsgBoxStyle.OKOnly, "KB Utilities - CContent::checkBookSetHidden")

        End Try
    End Function

    ''' <summary>
    ''' Takes a date whose fields are in month/day/year order split on "/", and returns the same
    ''' three fields in the order of the user's short date format, joined with the user's date
    ''' separator. The order is found by formatting known dates and seeing which field changes.
    ''' </summary>
    Public Function strFormatDate(ByVal strDate As String) As String
        Try
            Dim strDateArray() As String
            Dim strNow() As String
            Dim strNextYear() As String
            Dim d As Date
            Dim di As Date
            Dim regkey As RegistryKey
            Dim strRetDate As String
            Dim strNY As String
            Dim strNextDate As String
            Dim strRegKey As String

            strDateArray = Split(strDate, "/")

            ' A missing key or value raises an exception, which the final Catch turns into
            ' returning the input unchanged.
            regkey = Registry.CurrentUser.OpenSubKey("Control Panel\International", False)

            strRegKey = regkey.GetValue("sDate")
            regkey.Close()

            ' The first of this month, so adding a month changes no day field.
            d = System.DateTime.Today.AddDays(1 - System.DateTime.Today.Day)
            ' One year later in the short date format differs from d only in the year field, which
            ' locates the year position.
            di = d.AddYears(1)

            strNY = d.ToShortDateString()
            strNextDate = di.ToShortDateString()

            ' ToShortDateString follows the current culture. If its separator is not the registry
            ' one, the split gives one piece, indexing (1) fails, and the input comes back
            ' unchanged.
            strNow = Split(strNY, strRegKey)
            strNextYear = Split(strNextDate, strRegKey)

            strRetDate = ""

            ' Once the year position is known, adding one month changes only the month field among
            ' the other two, since the day stays 1. The remaining position is the day. Year-field
            ' changes at December are ignored because only the other two positions are compared.
            If strNow(0) <> strNextYear(0) Then
                di = d.AddMonths(1)
                strNextDate = di.ToShortDateString()
                strNextYear = Split(strNextDate, strRegKey)
                If strNow(1) <> strNextYear(1) Then
                    ' Year first, month second: output is year, month, day from input positions 2,
                    ' 0, 1. For input fields m/d/y with separator "-", the result is y-m-d.
                    strRetDate = strDateArray(2) & strRegKey & strDateArray(0) & strRegKey & strDateArray(1)
                Else
                    If strNow(2) <> strNextYear(2) Then
                        strRetDate = strDateArray(2) & strRegKey & strDateArray(1) & strRegKey & strDateArray(0)
                    End If
                End If
            ElseIf strNow(1) <> strNextYear(1) Then
                di = d.AddMonths(1)
                strNextDate = di.ToShortDateString()
                strNextYear = Split(strNextDate, strRegKey)
                If strNow(0) <> strNextYear(0) Then
                    ' Year in the middle: the month is at position 0 here, so the output is month,
                    ' year, day.
                    strRetDate = strDateArray(0) & strRegKey & strDateArray(2) & strRegKey & strDateArray(1)
                Else
                    If strNow(2) <> strNextYear(2) Then
                        strRetDate = strDateArray(1) & strRegKey & strDateArray(2) & strRegKey & strDateArray(0)
                    End If
                End If
            ElseIf strNow(2) <> strNextYear(2) Then
                di = d.AddMonths(1)
                strNextDate = di.ToShortDateString()
                strNextYear = Split(strNextDate, strRegKey)
                If strNow(0) <> strNextYear(0) Then
                    ' Year last with month first: the input order already matches, and only the
                    ' separator changes, so m/d/y gives m.d.y when the separator is ".".
                    strRetDate = strDateArray(0) & strRegKey & strDateArray(1) & strRegKey & strDateArray(2)
                Else
                    If strNow(1) <> strNextYear(1) Then
                        strRetDate = strDateArray(1) & strRegKey & strDateArray(0) & strRegKey & strDateArray(2)
                    End If
                End If
            End If
            ' Empty only if no field differed in the comparisons above. An input with fewer than
            ' three fields fails on indexing instead.
            Return strRetDate
        Catch
            Return strDate
        End Try
    End Function

End Class
