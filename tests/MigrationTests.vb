''' <summary>
''' Runs the built MigrateComport.exe under mono on a made-up Users tree, as a user would: Alice is
''' the current user, whose profile folder alice.CONTOSO has no application folder, station is the
''' station profile, bob has a settings file and a stale backup, and dave has the folder but no
''' settings file.
''' </summary>
Public Class MigrationTests
    Implements IDisposable

    ''' <summary>
    ''' The GUID folder above Users is unique to each instance, and Dispose deletes that parent
    ''' folder so nothing is left behind.
    ''' </summary>
    Private ReadOnly users As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"), "Users")
    ''' <summary>
    ''' This is set once in the constructor, which runs the program afresh for each test, so every
    ''' test checks a newly built tree.
    ''' </summary>
    Private ReadOnly exitCode As Integer
    ''' <summary>
    ''' This has no DTRasPTT, TXDasPTT or FSKforRTTY, so after the migration those fields take their
    ''' defaults rather than the values in the station's current file.
    ''' </summary>
    Private Const StationOld As String = "<comportName>COM7</comportName><comportNumber>7</comportNumber><RTSasPTT>False</RTSasPTT>"

    Public Sub New()
        Directory.CreateDirectory(Path.Combine(users, "alice.CONTOSO", "AppData", "Local"))
        Const flags As String = "<DTRasPTT>False</DTRasPTT><TXDasPTT>False</TXDasPTT><FSKforRTTY>False</FSKforRTTY>"
        WriteSettings(AppFolder("station"), "<comportName>COM1</comportName><comportNumber>1</comportNumber><RTSasPTT>True</RTSasPTT>" & flags)
        WriteSettings(AppFolder("station", "Old"), StationOld)
        WriteSettings(AppFolder("bob"), "<comportName>COM2</comportName><comportNumber>2</comportNumber><RTSasPTT>True</RTSasPTT>" & flags)
        ' Bob's stale backup is expected to be replaced by a copy of his current file.
        WriteSettings(AppFolder("bob", "Old"), "<comportName>STALE</comportName>")
        ' Dave's folder has no settings file; the run must still exit with 0 and must not create
        ' one.
        Directory.CreateDirectory(AppFolder("dave"))
        Dim exe As String = GetType(ComPortSettingsXML).Assembly.Location
        ' The assembly holding ComPortSettingsXML is the program that runs; its path is quoted so
        ' spaces survive, and station names the station profile.
        Dim start As New ProcessStartInfo("mono", """" & exe & """ station") With {.UseShellExecute = False}
        ' Alice's name differs from her profile folder alice.CONTOSO, and XDG_DATA_HOME points her
        ' local data folder there; MONO_IOMAP=all makes mono resolve paths without regard to case
        ' or backslashes.
        start.EnvironmentVariables("USER") = "Alice"
        start.EnvironmentVariables("XDG_DATA_HOME") = Path.Combine(users, "alice.CONTOSO", "AppData", "Local")
        start.EnvironmentVariables("MONO_IOMAP") = "all"
        Using run As Process = Process.Start(start)
            run.WaitForExit()
            exitCode = run.ExitCode
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(Path.GetDirectoryName(users), True)
    End Sub

    Private Function AppFolder(user As String, ParamArray below() As String) As String
        Return Path.Combine({users, user, "AppData", "Local", "Airlink Express"}.Concat(below).ToArray())
    End Function

    <Fact>
    Public Sub TheStationProfileTakesTheValuesOfItsOldFile()
        Assert.Equal(0, exitCode)

        Dim settings As New ComPortSettingsXML(AppFolder("station"))
        Assert.Equal("COM7", settings.ComPortName)
        Assert.Equal("7", settings.ComPortNumber)
        Assert.False(settings.RTSasPTT)
        ' DTRasPTT is True although the station's current file held False, because the old file
        ' lacks that field and so its default applies.
        Assert.True(settings.DTRasPTT)
        Assert.Contains("<xs:schema", File.ReadAllText(Path.Combine(AppFolder("station"), "comportsettings.xml")))
        Assert.Equal("<NewDataSet><Table1>" & StationOld & "</Table1></NewDataSet>",
                     File.ReadAllText(Path.Combine(AppFolder("station", "Old"), "comportsettings.xml")))
    End Sub

    <Fact>
    Public Sub OtherProfilesAreBackedUpAndRewrittenAndAFailingOneIsSkipped()
        Assert.Equal(0, exitCode)

        Dim settings As New ComPortSettingsXML(AppFolder("bob"))
        Assert.Equal("COM2", settings.ComPortName)
        Assert.Equal("2", settings.ComPortNumber)
        Assert.True(settings.RTSasPTT)
        Assert.Contains("<xs:schema", File.ReadAllText(Path.Combine(AppFolder("bob"), "comportsettings.xml")))
        Assert.Contains("<comportName>COM2</comportName>", File.ReadAllText(Path.Combine(AppFolder("bob", "Old"), "comportsettings.xml")))
        Assert.False(Directory.Exists(AppFolder("alice.CONTOSO")))
        Assert.False(File.Exists(Path.Combine(AppFolder("dave"), "comportsettings.xml")))
    End Sub
End Class
