Imports System.IO
Imports System.Text.RegularExpressions
Module MainModule

    Sub Main(ByVal args() As String)
        Dim stationName As String = args(0)
        Dim envString As String = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData)
        ' Splitting the local app data path on the current user name gives the users root and the
        ' per-user suffix. For example, C:\Users\<name>\AppData\Local gives "C:\Users\" and
        ' "\AppData\Local". The profile folder may differ from the name in case or carry a suffix
        ' such as ".DOMAIN", so the split takes the whole folder.
        Dim strSplit() As String = Regex.Split(envString, "(?<=[\\/])" & Regex.Escape(Environment.UserName) & "(?:\.[^\\/]*)?(?=[\\/])", RegexOptions.IgnoreCase)
        Dim userDirRoot As String = strSplit(0)
        Dim userDirPost As String = strSplit(1)
        Dim usersDir As New System.IO.DirectoryInfo(userDirRoot)
        Dim userInfo As System.IO.DirectoryInfo
        For Each userInfo In usersDir.GetDirectories
            Dim userDir As String = userDirRoot & userInfo.Name & userDirPost & "\Airlink Express"
            ' A failure in one profile is swallowed, so the remaining profiles are still
            ' processed.
            Try
                ' The station profile is converted from its existing Old copy, which is not
                ' refreshed first.
                If userInfo.Name = stationName Then
                    ConvertComportSettings(userDir)
                Else
                    If System.IO.Directory.Exists(userDir) Then
                        If Not System.IO.Directory.Exists(userDir & "\Old") Then
                            System.IO.Directory.CreateDirectory(userDir & "\Old")
                        End If
                        If System.IO.File.Exists(userDir & "\comportsettings.xml") Then
                            ' Overwrites any earlier backup, so Old holds the file as it was just
                            ' before this conversion.
                            System.IO.File.Copy(userDir & "\comportsettings.xml", userDir & "\Old\comportsettings.xml", True)
                        End If
                        ConvertComportSettings(userDir)
                    End If

                End If
            Catch ex As Exception

            End Try
        Next
    End Sub

    ''' <summary>
    ''' Both files are read before anything is written. Only the file in userDir is saved, and the
    ''' Old copy is left as it was read.
    ''' </summary>
    Private Sub ConvertComportSettings(ByVal userDir As String)
        Dim newComportSettingsXML As New ComPortSettingsXML(userDir)
        Dim oldComportSettingsXML As New ComPortSettingsXML(userDir & "\Old")

        newComportSettingsXML.ComPortName = oldComportSettingsXML.ComPortName
        newComportSettingsXML.ComPortNumber = oldComportSettingsXML.ComPortNumber
        newComportSettingsXML.DTRasPTT = oldComportSettingsXML.DTRasPTT
        newComportSettingsXML.RTSasPTT = oldComportSettingsXML.RTSasPTT
        newComportSettingsXML.TXDasPTT = oldComportSettingsXML.TXDasPTT
        newComportSettingsXML.FSKforRTTY = oldComportSettingsXML.FSKforRTTY
        newComportSettingsXML.Save()

    End Sub

End Module
