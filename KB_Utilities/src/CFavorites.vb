''' <summary>
''' Keeps three per-user favorites settings in the Windows registry under HKEY_CURRENT_USER, at the
''' key held in gHKCU_Favorites_Key, and exposes them as properties. Each accessor creates its own
''' CRegistry and reads or writes one value name. The instance keeps no copy of these values, so
''' every get reads the registry again. Booleans are stored as the strings "True" and "False", and
''' Location is stored as given. Errors are caught, written into the shared globals glngErrorNumber,
''' gstrErrorMessage and gstrMsg, and shown in a message box rather than thrown, so a failed get
''' returns the type's default value.
''' </summary>
Public Class CFavorites

	Public Sub New() 
        Try

            ' Constructing the class runs Main() first, and a failure there is only reported, so
            ' the object is still created.
            Main()

        Catch ex As Exception
            glngErrorNumber = Err.Number
            gstrErrorMessage = Err.Description
            ' The error number becomes the start of the message text, then the description is
            ' appended; unlike the property handlers, no resource text goes in front.
            gstrMsg = glngErrorNumber

            gstrMsg = gstrMsg & ": " & gstrErrorMessage
            MsgBox(gstrMsg, MsgBoxStyle.Exclamation, "KB Utilities - CFavorites::New()")
            Err.Clear()
        End Try

    End Sub

    Public Property HideIcons() As Boolean
        Get

            Dim lstrDataTmp As String
            Dim lobjRegistry As CRegistry

            Try
                lobjRegistry = New CRegistry

                ' The registry value comes back as text, and only the exact strings "True" and
                ' "False" are checked below.
                lstrDataTmp = lobjRegistry.vGetValueName(HKEY_CURRENT_USER, gHKCU_Favorites_Key, gHKCU_FAVORITES_ICONS_VALUENAME)

                ' Any other text, such as an empty or unset value, matches neither branch, so the
                ' getter returns the Boolean default False.
                If lstrDataTmp = "True" Then
                    HideIcons = True
                ElseIf lstrDataTmp = "False" Then

                    HideIcons = False
                End If
            Catch ex As Exception
                glngErrorNumber = Err.Number
                gstrErrorMessage = Err.Description
                ' The message starts with resource text for a read error. After the message box
                ' the getter returns False, so callers cannot tell a failed read from a stored
                ' "False".
                gstrMsg = GetResString(gERRNUM_GET_FAVORITES) & " " & glngErrorNumber

                gstrMsg = gstrMsg & ": " & gstrErrorMessage
                MsgBox(gstrMsg, MsgBoxStyle.Exclamation, "KB Utilities - CFavorites::Get HideIcons()")
                Err.Clear()
            End Try
        End Get
        Set(ByVal value As Boolean)
            Dim lobjRegistry As CRegistry
            Dim strBoolean As String

            Try
                lobjRegistry = New CRegistry

                ' The flag is written as the literal text "True" or "False", the same strings the
                ' getter compares, so a value set here reads back unchanged.
                If value = True Then

                    strBoolean = "True"
                ElseIf value = False Then

                    strBoolean = "False"
                End If

                lobjRegistry.SetValueName(HKEY_CURRENT_USER, gHKCU_Favorites_Key, gHKCU_FAVORITES_ICONS_VALUENAME, strBoolean)
            Catch ex As Exception
                ' A failed write is reported in a message box and not rethrown, so the caller
                ' carries on as if the set had worked.
                glngErrorNumber = Err.Number
                gstrErrorMessage = Err.Description
                gstrMsg = GetResString(gERRNUM_SET_FAVORITES) & " " & glngErrorNumber

                gstrMsg = gstrMsg & ": " & gstrErrorMessage
                MsgBox(gstrMsg, MsgBoxStyle.Exclamation, "KB Utilities - CFavorites::Let HideIcons()")
                Err.Clear()
            End Try
        End Set

    End Property

    Public Property HideFavorites() As Boolean
        Get

            Dim lstrDataTmp As String
            Dim lobjRegistry As CRegistry

            Try
                lobjRegistry = New CRegistry

                ' This follows the same steps as HideIcons but uses its own value name, so the two
                ' flags are stored and read independently.
                lstrDataTmp = lobjRegistry.vGetValueName(HKEY_CURRENT_USER, gHKCU_Favorites_Key, gHKCU_FAVORITES_FAVORITE_VALUENAME)

                If lstrDataTmp = "True" Then
                    HideFavorites = True
                ElseIf lstrDataTmp = "False" Then

                    HideFavorites = False
                End If
            Catch ex As Exception
                glngErrorNumber = Err.Number
                gstrErrorMessage = Err.Description
                ' The same read-error resource text is used for all three getters; only the
                ' message box title shows which property failed.
                gstrMsg = GetResString(gERRNUM_GET_FAVORITES) & " " & glngErrorNumber

                gstrMsg = gstrMsg & ": " & gstrErrorMessage
                MsgBox(gstrMsg, MsgBoxStyle.Exclamation, "KB Utilities - CFavorites::Get HideFavorites()")
                Err.Clear()
            End Try
        End Get
        Set(ByVal value As Boolean)
            Dim lobjRegistry As CRegistry
            Dim strBoolean As String

            Try
                lobjRegistry = New CRegistry

                If value = True Then

                    strBoolean = "True"
                ElseIf value = False Then

                    strBoolean = "False"
                End If

                lobjRegistry.SetValueName(HKEY_CURRENT_USER, gHKCU_Favorites_Key, gHKCU_FAVORITES_FAVORITE_VALUENAME, strBoolean)
            Catch ex As Exception
                glngErrorNumber = Err.Number
                gstrErrorMessage = Err.Description
                gstrMsg = GetResString(gERRNUM_SET_FAVORITES) & " " & glngErrorNumber

                gstrMsg = gstrMsg & ": " & gstrErrorMessage
                MsgBox(gstrMsg, MsgBoxStyle.Exclamation, "KB Utilities - CFavorites::Let HideFavorites()")
                Err.Clear()
            End Try
        End Set

    End Property

    Public Property Location() As String
        Get
            Try
                Dim lobjRegistry As CRegistry
                lobjRegistry = New CRegistry

                ' The stored string is returned as read, with no check. If the read throws, the
                ' getter returns Nothing.
                Location = lobjRegistry.vGetValueName(HKEY_CURRENT_USER, gHKCU_Favorites_Key, gHKCU_FAVORITES_LOCATION_VALUENAME)

            Catch ex As Exception
                glngErrorNumber = Err.Number
                gstrErrorMessage = Err.Description
                gstrMsg = GetResString(gERRNUM_GET_FAVORITES) & " " & glngErrorNumber

                gstrMsg = gstrMsg & ": " & gstrErrorMessage
                MsgBox(gstrMsg, MsgBoxStyle.Exclamation, "KB Utilities - CFavorites::Get Location()")
                Err.Clear()
            End Try
        End Get
        Set(ByVal value As String)
            Try
                Dim lobjRegistry As CRegistry
                lobjRegistry = New CRegistry

                ' The value is written without any change or check, so an empty string is stored
                ' as it is.
                lobjRegistry.SetValueName(HKEY_CURRENT_USER, gHKCU_Favorites_Key, gHKCU_FAVORITES_LOCATION_VALUENAME, value)

            Catch ex As Exception
                glngErrorNumber = Err.Number
                gstrErrorMessage = Err.Description
                gstrMsg = GetResString(gERRNUM_SET_FAVORITES) & " " & glngErrorNumber

                gstrMsg = gstrMsg & ": " & gstrErrorMessage
                MsgBox(gstrMsg, MsgBoxStyle.Exclamation, "KB Utilities - CFavorites::Let Location()")
                Err.Clear()
            End Try
        End Set

    End Property

End Class
