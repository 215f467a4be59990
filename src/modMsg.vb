''' <summary>
''' Turns a numeric message code into a dialog for a firmware updater and returns the user's
''' response as a Short. SubMsg is the single entry point. It reads the main form's caption for the
''' title and picks the text and icon style from the code. Some messages insert the model name
''' chosen by the shared DEF_TARGET setting. The detail message also reads the shared
''' strSelectDestination and strSelectComPort values, so callers should set those before asking for
''' it.
''' </summary>
Module modMsg

    ''' <summary>
    ''' Only intMsg affects the result; strMsg is never read. Select Case stops at the first arm
    ''' whose constant equals intMsg, so if two MSG_ constants shared a value, only the earlier arm
    ''' could ever run.
    ''' </summary>
    Public Function SubMsg(ByRef intMsg As Short, ByRef strMsg As String) As Short
        Dim intStyle As Microsoft.VisualBasic.MsgBoxStyle
        Dim strTitle As String

        Dim strMsgMain As String = ""

        ' Any runtime error jumps to ErrorHandler and skips the box. The function then returns 0, which no
        ' MsgBoxResult value uses (Ok is 1), so callers can tell that nothing was shown.
        On Error GoTo ErrorHandler

        ' The title is read before any text is built. If frmMain cannot be reached, control goes
        ' straight to ErrorHandler and no box is shown.
        strTitle = frmMain.Text

        ' Each matched arm sets both strMsgMain and intStyle. An unmatched code leaves strMsgMain
        ' empty and intStyle at its default 0 (MsgBoxStyle.OkOnly), so a blank OK box is still
        ' shown rather than an error.
        Select Case intMsg
            ' Completion arms build two lines joined by vbCrLf: the fixed new version, then a
            ' prompt to check it on the device. Information adds the information icon to a single
            ' OK button.
            Case MSG_COMPLETE_CYRAVAN_B01
                strMsgMain = "Firmware of CYRAVAN-B01 was updated to 1.31." & vbCrLf
                strMsgMain = strMsgMain & "Please confirm a version from a VERSION menu of CYRAVAN-B01."
                intStyle = MsgBoxStyle.Information
            Case MSG_COMPLETE_DWR_S01D
                strMsgMain = "Firmware of DWR-S01D was updated to 1.10." & vbCrLf
                strMsgMain = strMsgMain & "Please confirm a version from a VERSION menu of DWR-S01D."
                intStyle = MsgBoxStyle.Information
            Case MSG_COMPLETE_CYRAVAN_P01
                strMsgMain = "Firmware of CYRAVAN-P01 was updated to 1.21." & vbCrLf
                strMsgMain = strMsgMain & "Please confirm a version from a VERSION menu of CYRAVAN-P01."
                intStyle = MsgBoxStyle.Information
            Case MSG_COMPLETE_DWM_01
                strMsgMain = "Firmware of DWM-01 was updated to 1.11." & vbCrLf
                strMsgMain = strMsgMain & "Please confirm a version from a VERSION menu of DWM-01."
                intStyle = MsgBoxStyle.Information
            ' The _E codes report the 2.xx firmware line for the same model name as the matching
            ' code without _E. For example, the CYRAVAN-B01 arms differ only in 1.31 versus 2.22.
            Case MSG_COMPLETE_CYRAVAN_B01_E
                strMsgMain = "Firmware of CYRAVAN-B01 was updated to 2.22." & vbCrLf
                strMsgMain = strMsgMain & "Please confirm a version from a VERSION menu of CYRAVAN-B01."
                intStyle = MsgBoxStyle.Information
            Case MSG_COMPLETE_CYRAVAN_P01_E
                strMsgMain = "Firmware of CYRAVAN-P01 was updated to 2.11." & vbCrLf
                strMsgMain = strMsgMain & "Please confirm a version from a VERSION menu of CYRAVAN-P01."
                intStyle = MsgBoxStyle.Information
            Case MSG_COMPLETE_CYRAVAN_B01N
                strMsgMain = "Firmware of CYRAVAN-B01N was updated to 1.01." & vbCrLf
                strMsgMain = strMsgMain & "Please confirm a version from a VERSION menu of CYRAVAN-B01N."
                intStyle = MsgBoxStyle.Information
            Case MSG_COMPLETE_DWM_02N
                strMsgMain = "Firmware of DWM-02N was updated to 1.04." & vbCrLf
                strMsgMain = strMsgMain & "Please confirm a version from a VERSION menu of DWM-02N."
                intStyle = MsgBoxStyle.Information
            Case MSG_COMPLETE_DWR_S02DN
                strMsgMain = "Firmware of DWR-S02DN was updated to 1.01." & vbCrLf
                strMsgMain = strMsgMain & "Please confirm a version from a VERSION menu of DWR-S02DN."
                intStyle = MsgBoxStyle.Information
            Case MSG_COMPLETE_DWR_P01DN
                strMsgMain = "Firmware of DWR-P01DN was updated to 1.02." & vbCrLf
                strMsgMain = strMsgMain & "Please confirm a version from a VERSION menu of DWR-P01DN."
                intStyle = MsgBoxStyle.Information
            Case MSG_COMPLETE_DWM_03N
                strMsgMain = "Firmware of DWM-03N was updated to 1.10." & vbCrLf
                strMsgMain = strMsgMain & "Please confirm a version from a VERSION menu of DWM-03N."
                intStyle = MsgBoxStyle.Information
            Case MSG_COMPLETE_CYRAVAN_B03R
                strMsgMain = "Firmware of CYRAVAN-B03R was updated to 1.03." & vbCrLf
                strMsgMain = strMsgMain & "Please confirm a version from a VERSION menu of CYRAVAN-B03R."
                intStyle = MsgBoxStyle.Information

            ' The version box is a short title-style line. Cases 1 and 3 differ from the others by
            ' listing two updater lines separated by an indented "and" line with blank lines
            ' around it.
            Case MSG_VERSION
                ' DEF_TARGET is 14, so only the Case 14 arm runs here and the text
                ' is always the CYRAVAN-B03R line. Any other selector value with no matching arm would
                ' leave strMsgMain empty.
                Select Case DEF_TARGET
                    Case 1
                        strMsgMain = "Version 1.31 Updater" & _
                                                " for CYRAVAN-B01 Version 1.XX unit." & vbCrLf & vbCrLf
                        strMsgMain = strMsgMain & "                               and" & vbCrLf & vbCrLf
                        strMsgMain = strMsgMain & "Version 2.22 Updater" & _
                                                " for CYRAVAN-B01 Version 2.XX unit."

                    Case 2
                        strMsgMain = "DWR-S01D 1.10 Updater"

                    Case 3
                        strMsgMain = "Version 1.21 Updater for CYRAVAN-P01 Version 1.XX unit." & vbCrLf & vbCrLf
                        strMsgMain = strMsgMain & "                               and" & vbCrLf & vbCrLf
                        strMsgMain = strMsgMain & "Version 2.11 Updater for CYRAVAN-P01 Version 2.XX unit."

                    Case 4
                        strMsgMain = "DWM-01 1.11 Updater"

                    Case 9
                        strMsgMain = "CYRAVAN-B01N 1.01 Updater"

                    Case 10
                        strMsgMain = "DWM-02N 1.04 Updater"

                    Case 11
                        strMsgMain = "DWR-S02DN 1.01 Updater"

                    Case 12
                        strMsgMain = "DWR-P01DN 1.02 Updater"

                    Case 13
                        strMsgMain = "DWM-03N 1.10 Updater"

                    Case 14
                        strMsgMain = "CYRAVAN-B03R 1.03 Updater"
                End Select
                ' OkOnly is 0, so this box shows no icon, unlike the completion and error boxes.
                intStyle = MsgBoxStyle.OkOnly

            ' The connection error has three parts: a fixed lead-in, the model name from
            ' DEF_TARGET, then " and PC." and a driver hint on a second line. A DEF_TARGET with no
            ' arm here would leave a double space where the model belongs.
            Case MSG_ERR_CONNECT
                strMsgMain = "Please identify connection between "

                ' DEF_TARGET is 14, so the model name inserted is always CYRAVAN-B03R.
                Select Case DEF_TARGET
                    Case 1
                        strMsgMain = strMsgMain & "CYRAVAN-B01"
                    Case 2
                        strMsgMain = strMsgMain & "DWR-S01D"
                    Case 3
                        strMsgMain = strMsgMain & "CYRAVAN-P01"
                    Case 4
                        strMsgMain = strMsgMain & "DWM-01"
                    Case 9
                        strMsgMain = strMsgMain & "CYRAVAN-B01N"
                    Case 10
                        strMsgMain = strMsgMain & "DWM-02N"
                    Case 11
                        strMsgMain = strMsgMain & "DWR-S02DN"
                    Case 12
                        strMsgMain = strMsgMain & "DWR-P01DN"
                    Case 13
                        strMsgMain = strMsgMain & "DWM-03N"
                    Case 14
                        strMsgMain = strMsgMain & "CYRAVAN-B03R"
                End Select

                ' Traced for Case 14, the final text is "Please identify connection between
                ' CYRAVAN-B03R and PC." then a line break and "Or please install USB driver."
                strMsgMain = strMsgMain & " and PC." & _
                                        vbCrLf

                strMsgMain = strMsgMain & "Or please install USB driver."
                intStyle = MsgBoxStyle.Critical

            ' This text is fixed and does not name the model or the destination value.
            Case MSG_ERR_DESTINATION
                strMsgMain = "Unknown destination was detected."
                intStyle = MsgBoxStyle.Critical

            ' Built the same way as the connection error. For Case 14 the full text is "An error
            ' occurred during update. After rebooting CYRAVAN-B03R, please update it again."
            Case MSG_ERR_UPDATE
                strMsgMain = "An error occurred during update. After rebooting "

                ' DEF_TARGET is 14, so the sentence always names CYRAVAN-B03R.
                Select Case DEF_TARGET
                    Case 1
                        strMsgMain = strMsgMain & "CYRAVAN-B01"
                    Case 2
                        strMsgMain = strMsgMain & "DWR-S01D"
                    Case 3
                        strMsgMain = strMsgMain & "CYRAVAN-P01"
                    Case 4
                        strMsgMain = strMsgMain & "DWM-01"
                    Case 9
                        strMsgMain = strMsgMain & "CYRAVAN-B01N"
                    Case 10
                        strMsgMain = strMsgMain & "DWM-02N"
                    Case 11
                        strMsgMain = strMsgMain & "DWR-S02DN"
                    Case 12
                        strMsgMain = strMsgMain & "DWR-P01DN"
                    Case 13
                        strMsgMain = strMsgMain & "DWM-03N"
                    Case 14
                        strMsgMain = strMsgMain & "CYRAVAN-B03R"
                End Select
                strMsgMain = strMsgMain & ", please update it again."

                ' Critical shows the stop icon with a single OK button, as for the other error
                ' codes.
                intStyle = MsgBoxStyle.Critical

            Case MSG_VERSION_DETAIL
                ' DEF_TARGET is 14, so the header is always the CYRAVAN-B03R line. Each arm
                ' ends with a blank line, which separates the header from the details below.
                Select Case DEF_TARGET
                    Case 1
                        strMsgMain = "CYRAVAN-B01 Version 1.31/2.22 Updater" & vbCrLf & vbCrLf

                    Case 2
                        strMsgMain = "DWR-S01D Version 1.10 Updater" & vbCrLf & vbCrLf

                    Case 3
                        strMsgMain = "CYRAVAN-P01 Version 1.21/2.11 Updater" & vbCrLf & vbCrLf

                    Case 4
                        strMsgMain = "DWM-01 Version 1.11 Updater" & vbCrLf & vbCrLf

                    Case 9
                        strMsgMain = "CYRAVAN-B01N Version 1.01 Updater" & vbCrLf & vbCrLf

                    Case 10
                        strMsgMain = "DWM-02N Version 1.04 Updater" & vbCrLf & vbCrLf

                    Case 11
                        strMsgMain = "DWR-S02DN Version 1.01 Updater" & vbCrLf & vbCrLf

                    Case 12
                        strMsgMain = "DWR-P01DN Version 1.02 Updater" & vbCrLf & vbCrLf

                    Case 13
                        strMsgMain = "DWM-03N Version 1.10 Updater" & vbCrLf & vbCrLf

                    Case 14
                        strMsgMain = "CYRAVAN-B03R Version 1.03 Updater" & vbCrLf & vbCrLf
                End Select

                ' The GUI version and date lines are fixed text. Each detail line is followed by a
                ' blank line, so the fields appear double-spaced.
                strMsgMain = strMsgMain & "GUI Version: 1.00" & vbCrLf & vbCrLf
                strMsgMain = strMsgMain & "Date: 200121A" & vbCrLf & vbCrLf
                ' The destination is inserted unchanged. VB's & treats a Nothing string as empty,
                ' so an unset destination leaves "Destination: " with nothing after it rather than
                ' raising an error.
                strMsgMain = strMsgMain & "Destination: " & strSelectDestination & vbCrLf & vbCrLf
                strMsgMain = strMsgMain & "COM Port: "

                ' VB's string <> treats Nothing as equal to "", so an unset port and an empty port
                ' both show the word "Nothing".
                If strSelectComPort <> "" Then
                    strMsgMain = strMsgMain & strSelectComPort
                Else
                    strMsgMain = strMsgMain & "Nothing"
                End If

                intStyle = MsgBoxStyle.OkOnly

            ' Both old-firmware messages are fixed, name the model directly and do not depend on
            ' DEF_TARGET.
            Case MSG_ERR_OLD_CYRAVAN_B01
                strMsgMain = "Connected CYRAVAN-B01 does not support this software."
                intStyle = MsgBoxStyle.Critical

            Case MSG_ERR_OLD_CYRAVAN_P01
                strMsgMain = "Connected CYRAVAN-P01 does not support this software."
                intStyle = MsgBoxStyle.Critical

        End Select
        ' The MsgBoxResult is converted to Short for the return value. Every style chosen above
        ' gives only an OK button, so a shown box returns MsgBoxResult.Ok (1) whether the user
        ' clicks OK or closes it.
        SubMsg = MsgBox(strMsgMain, intStyle, strTitle)
        ' Exit Function keeps the normal path from falling into ErrorHandler. The label is empty
        ' now, but any code added under it would otherwise also run after every successful box.
        Exit Function
ErrorHandler:
    End Function


End Module
