'##ModelId=3FDCAC5101DA
Option Strict Off
Option Explicit On
Public Class COptions

	''' <summary>
	''' Constructing an options object runs Main and nothing else; no settings are cached here,
	''' because every property below opens its own CRegistry and reads or writes the per-user
	''' registry on each access.
	''' </summary>
	Public Sub New()

		Try
			' Any exception from Main is caught and shown, not rethrown, so the caller still gets
			' a constructed COptions even when Main fails.
			Main()
		Catch ex As Exception
			' Err.Number and Err.Description are filled from the caught exception and copied into
			' the shared globals, so other code can inspect the last error after the message box
			' closes.
			glngErrorNumber = Err.Number
			gstrErrorMessage = Err.Description
			gstrMsg = CStr(glngErrorNumber)
			' Unlike the property handlers, this message has no resource-string prefix: error 5
			' with description "X" is shown as "5: X".
			gstrMsg = gstrMsg & ": " & gstrErrorMessage
			MsgBox(gstrMsg, MsgBoxStyle.Exclamation, "KB Utilities - COptions::New()")
		End Try
	End Sub

    ' Theme
    '##ModelId=3FDCACC3029B
    Public Property Theme() As Boolean
        Get

            ' A fresh CRegistry is created for each get and set, so no registry handle is shared
            ' between calls or kept in the object.
            Dim objRegistry As CRegistry
            Dim strTemp As String
            Try
                objRegistry = New CRegistry
                ' Every setting here is per user.
                ' Theme shares gHKCU_Option_Key with FrameSize.
                strTemp = objRegistry.vGetValueName(gHKEY_CURRENT_USER, gHKCU_Option_Key, gHKCU_OPTION_THEME_VALUENAME)
                ' Only the exact strings "True" and "False" are recognised; a missing value, a
                ' read failure or any other text such as "true" leaves Theme unassigned, so the
                ' getter returns the Boolean default, False.
                If strTemp = "True" Then
                    Theme = True
                ElseIf strTemp = "False" Then
                    Theme = False
                End If
            Catch ex As Exception
                glngErrorNumber = Err.Number
                gstrErrorMessage = Err.Description
                gstrMsg = GetResString(gERRNUM_GET_OPTION) & " " & glngErrorNumber
                gstrMsg = gstrMsg & ": " & gstrErrorMessage
                MsgBox(gstrMsg, MsgBoxStyle.Exclamation, "KB Utilities - COptions::Get Theme()")
            End Try
        End Get
        Set(ByVal Value As Boolean)

            Dim objRegistry As CRegistry
            Dim strTemp As String
            Try
                objRegistry = New CRegistry
                ' The flag is stored as the text "True" or "False" so that the getter's exact
                ' string comparison reads it back unchanged.
                If Value = True Then
                    strTemp = "True"
                ElseIf Value = False Then
                    strTemp = "False"
                End If
                ' A failed write is reported in a message box and swallowed; the caller gets no
                ' exception and cannot tell that the setting was not saved.
                objRegistry.SetValueName(gHKEY_CURRENT_USER, gHKCU_Option_Key, gHKCU_OPTION_THEME_VALUENAME, strTemp)
            Catch ex As Exception
                glngErrorNumber = Err.Number
                gstrErrorMessage = Err.Description
                ' The message is a resource-string prefix, the error number, then the description:
                ' with prefix P, number 5 and description "X" it reads "P 5: X"; every property
                ' handler in this class uses this format.
                gstrMsg = GetResString(gERRNUM_SET_OPTION) & " " & glngErrorNumber
                gstrMsg = gstrMsg & ": " & gstrErrorMessage
                MsgBox(gstrMsg, MsgBoxStyle.Exclamation, "KB Utilities - COptions::Let Theme()")
            End Try
        End Set
    End Property

	'Background Color
    '##ModelId=3FDCACDE0182
    Public Property BackgroundColor() As Integer
        Get

            Try
                Dim objRegistry As CRegistry = New CRegistry
                ' Background colour lives under its own key, apart from the font and option keys;
                ' with Option Strict Off, the value read is converted to Integer implicitly, and a
                ' value that cannot convert throws inside the Try, so the getter reports it and
                ' returns 0.
                BackgroundColor = objRegistry.vGetValueName(gHKEY_CURRENT_USER, gHKCU_BgColor_Key, gHKCU_BGCOLOR_COLOR_VALUENAME)
            Catch ex As Exception
                glngErrorNumber = Err.Number
                gstrErrorMessage = Err.Description
                gstrMsg = GetResString(gERRNUM_GET_OPTION) & " " & glngErrorNumber
                gstrMsg = gstrMsg & ": " & gstrErrorMessage
                MsgBox(gstrMsg, MsgBoxStyle.Exclamation, "KB Utilities - COptions::Get BackgroundColor()")
            End Try
        End Get
        Set(ByVal Value As Integer)

            Try
                Dim objRegistry As CRegistry = New CRegistry
                ' The Integer is passed straight to SetValueName with no range check, so any
                ' colour number the caller gives is stored as is.
                objRegistry.SetValueName(gHKEY_CURRENT_USER, gHKCU_BgColor_Key, gHKCU_BGCOLOR_COLOR_VALUENAME, Value)
            Catch ex As Exception
                glngErrorNumber = Err.Number
                gstrErrorMessage = Err.Description
                gstrMsg = GetResString(gERRNUM_SET_OPTION) & " " & glngErrorNumber
                gstrMsg = gstrMsg & ": " & gstrErrorMessage
                MsgBox(gstrMsg, MsgBoxStyle.Exclamation, "KB Utilities - COptions::Let BackgroundColor()")
            End Try
        End Set
    End Property

	'Font Size
    '##ModelId=3FDCACF203A6
    Public Property FontSize() As Integer
        Get

            Try
                Dim objRegistry As CRegistry = New CRegistry
                ' Font size, type, colour and style all sit under gHKCU_Font_Key as separate value
                ' names, so each can be read or written alone; a failed read or conversion here
                ' returns 0.
                FontSize = objRegistry.vGetValueName(gHKEY_CURRENT_USER, gHKCU_Font_Key, gHKCU_FONT_SIZE_VALUENAME)
            Catch ex As Exception
                glngErrorNumber = Err.Number
                gstrErrorMessage = Err.Description
                gstrMsg = GetResString(gERRNUM_GET_OPTION) & " " & glngErrorNumber
                gstrMsg = gstrMsg & ": " & gstrErrorMessage
                MsgBox(gstrMsg, MsgBoxStyle.Exclamation, "KB Utilities - COptions::Get FontSize()")
            End Try
        End Get
        Set(ByVal Value As Integer)

            Try
                Dim objRegistry As CRegistry = New CRegistry
                objRegistry.SetValueName(gHKEY_CURRENT_USER, gHKCU_Font_Key, gHKCU_FONT_SIZE_VALUENAME, Value)
            Catch ex As Exception
                glngErrorNumber = Err.Number
                gstrErrorMessage = Err.Description
                gstrMsg = GetResString(gERRNUM_SET_OPTION) & " " & glngErrorNumber
                gstrMsg = gstrMsg & ": " & gstrErrorMessage
                MsgBox(gstrMsg, MsgBoxStyle.Exclamation, "KB Utilities - COptions::Let FontSize()")
            End Try
        End Set
    End Property

    ' Font Type
    '##ModelId=3FDCAD1500FA
    Public Property FontType() As String
        Get

            Try
                ' Assigning vbNullString before the read means a failed lookup returns Nothing
                ' rather than an empty string, so callers should test for Nothing.
                FontType = vbNullString
                Dim objRegistry As CRegistry = New CRegistry
                ' The string is returned exactly as stored, with no check that it names an
                ' installed font.
                FontType = objRegistry.vGetValueName(gHKEY_CURRENT_USER, gHKCU_Font_Key, gHKCU_FONT_TYPE_VALUENAME)
            Catch ex As Exception
                glngErrorNumber = Err.Number
                gstrErrorMessage = Err.Description
                gstrMsg = GetResString(gERRNUM_GET_OPTION) & " " & glngErrorNumber
                gstrMsg = gstrMsg & ": " & gstrErrorMessage
                MsgBox(gstrMsg, MsgBoxStyle.Exclamation, "KB Utilities - COptions::Get FontType()")
            End Try
        End Get
        Set(ByVal Value As String)
            Try
                Dim objRegistry As CRegistry = New CRegistry
                ' Value is written as given, so passing Nothing or an empty string stores that in
                ' place of a font name.
                objRegistry.SetValueName(gHKEY_CURRENT_USER, gHKCU_Font_Key, gHKCU_FONT_TYPE_VALUENAME, Value)
            Catch ex As Exception
                glngErrorNumber = Err.Number
                gstrErrorMessage = Err.Description
                gstrMsg = GetResString(gERRNUM_SET_OPTION) & " " & glngErrorNumber
                gstrMsg = gstrMsg & ": " & gstrErrorMessage
                MsgBox(gstrMsg, MsgBoxStyle.Exclamation, "KB Utilities - COptions::Let FontType()")
            End Try
        End Set
    End Property

	'Font Color
    '##ModelId=3FDCAD2E026D
    Public Property FontColor() As Integer
        Get

            Try
                Dim objRegistry As CRegistry = New CRegistry
                ' Font colour is read as an Integer from the font key, separate from the
                ' background colour key, so the two colours change independently.
                FontColor = objRegistry.vGetValueName(gHKEY_CURRENT_USER, gHKCU_Font_Key, gHKCU_FONT_COLOR_VALUENAME)
            Catch ex As Exception
                glngErrorNumber = Err.Number
                gstrErrorMessage = Err.Description
                gstrMsg = GetResString(gERRNUM_GET_OPTION) & " " & glngErrorNumber
                gstrMsg = gstrMsg & ": " & gstrErrorMessage
                MsgBox(gstrMsg, MsgBoxStyle.Exclamation, "KB Utilities - COptions::Get FontColor()")
            End Try
        End Get
        Set(ByVal Value As Integer)

            Try
                Dim objRegistry As CRegistry = New CRegistry
                objRegistry.SetValueName(gHKEY_CURRENT_USER, gHKCU_Font_Key, gHKCU_FONT_COLOR_VALUENAME, Value)
            Catch ex As Exception
                glngErrorNumber = Err.Number
                gstrErrorMessage = Err.Description
                gstrMsg = GetResString(gERRNUM_SET_OPTION) & " " & glngErrorNumber
                gstrMsg = gstrMsg & ": " & gstrErrorMessage
                MsgBox(gstrMsg, MsgBoxStyle.Exclamation, "KB Utilities - COptions::Let FontColor()")
            End Try
        End Set
    End Property

	'Frame Size
    '##ModelId=3FDCAD63013A
    Public Property FrameSize() As Integer
        Get

            Try
                Dim objRegistry As CRegistry = New CRegistry
                ' Frame size is read from the option key, not the font key; a read that fails or
                ' cannot convert is reported and the getter returns 0.
                FrameSize = objRegistry.vGetValueName(gHKEY_CURRENT_USER, gHKCU_Option_Key, gHKCU_FRAME_SIZE_VALUENAME)
            Catch ex As Exception
                glngErrorNumber = Err.Number
                gstrErrorMessage = Err.Description
                gstrMsg = GetResString(gERRNUM_GET_OPTION) & " " & glngErrorNumber
                gstrMsg = gstrMsg & ": " & gstrErrorMessage
                MsgBox(gstrMsg, MsgBoxStyle.Exclamation, "KB Utilities - COptions::Get FrameSize()")
            End Try
        End Get
        Set(ByVal Value As Integer)

            Try
                Dim objRegistry As CRegistry = New CRegistry
                ' Writing frame size touches only its own value name under the option key and does
                ' not change the stored Theme text.
                objRegistry.SetValueName(gHKEY_CURRENT_USER, gHKCU_Option_Key, gHKCU_FRAME_SIZE_VALUENAME, Value)
            Catch ex As Exception
                glngErrorNumber = Err.Number
                gstrErrorMessage = Err.Description
                gstrMsg = GetResString(gERRNUM_SET_OPTION) & " " & glngErrorNumber
                gstrMsg = gstrMsg & ": " & gstrErrorMessage
                MsgBox(gstrMsg, MsgBoxStyle.Exclamation, "KB Utilities - COptions::Let FrameSize()")
            End Try
        End Set
    End Property

	'Font Style
    '##ModelId=3FDCAD7C0261
    Public Property FontStyle() As Integer
        Get

            Try
                Dim objRegistry As CRegistry = New CRegistry
                ' Font style comes back as a plain Integer; this class gives no meaning to
                ' particular numbers and passes them through unchanged.
                FontStyle = objRegistry.vGetValueName(gHKEY_CURRENT_USER, gHKCU_Font_Key, gHKCU_FONT_STYLE_VALUENAME)
            Catch ex As Exception
                glngErrorNumber = Err.Number
                gstrErrorMessage = Err.Description
                gstrMsg = GetResString(gERRNUM_GET_OPTION) & " " & glngErrorNumber
                gstrMsg = gstrMsg & ": " & gstrErrorMessage
                MsgBox(gstrMsg, MsgBoxStyle.Exclamation, "KB Utilities - COptions::Get FontStyle()")
            End Try
        End Get
        Set(ByVal Value As Integer)

            Try
                Dim objRegistry As CRegistry = New CRegistry
                ' The style number is stored without validation, and a failed write ends in the
                ' same message-box path as the other setters, with no exception reaching the
                ' caller.
                objRegistry.SetValueName(gHKEY_CURRENT_USER, gHKCU_Font_Key, gHKCU_FONT_STYLE_VALUENAME, Value)
            Catch ex As Exception
                glngErrorNumber = Err.Number
                gstrErrorMessage = Err.Description
                gstrMsg = GetResString(gERRNUM_SET_OPTION) & " " & glngErrorNumber
                gstrMsg = gstrMsg & ": " & gstrErrorMessage
                MsgBox(gstrMsg, MsgBoxStyle.Exclamation, "KB Utilities - COptions::Let FontStyle()")
            End Try
        End Set
    End Property
End Class
