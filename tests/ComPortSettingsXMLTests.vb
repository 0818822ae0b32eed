''' <summary>
''' Tests for ComPortSettingsXML, which loads comportsettings.xml from the folder given to its
''' constructor and writes it back on Save. Each test gets its own empty folder under the temp path.
''' The constructor creates that folder, and Dispose deletes it with everything in it, so tests
''' share no files. Settings files are written with WriteSettings as a single Table1 row.
''' </summary>
Public Class ComPortSettingsXMLTests
    Implements IDisposable

    Private ReadOnly folder As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))

    Public Sub New()
        Directory.CreateDirectory(folder)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(folder, True)
    End Sub

    <Fact>
    Public Sub EachMissingOrUnreadableFieldTakesItsOwnDefault()
        ' The name, DTRasPTT and FSKforRTTY are missing, and RTSasPTT holds a value that is not a
        ' Boolean, so four fields fall back to their own defaults: the name to None, RTSasPTT and
        ' DTRasPTT to True, and FSKforRTTY to False.
        WriteSettings(folder, "<comportNumber>4</comportNumber><RTSasPTT>maybe</RTSasPTT><TXDasPTT>True</TXDasPTT>")

        Dim settings As New ComPortSettingsXML(folder)

        Assert.Equal("None", settings.ComPortName)
        Assert.Equal("4", settings.ComPortNumber)
        Assert.True(settings.RTSasPTT)
        Assert.True(settings.DTRasPTT)
        Assert.True(settings.TXDasPTT)
        Assert.False(settings.FSKforRTTY)
    End Sub

    <Fact>
    Public Sub SaveWritesThePropertiesBackWithTheSchemaInline()
        WriteSettings(folder, "<comportName>COM1</comportName><comportNumber>1</comportNumber><RTSasPTT>True</RTSasPTT>" &
                              "<DTRasPTT>True</DTRasPTT><TXDasPTT>False</TXDasPTT><FSKforRTTY>False</FSKforRTTY>")
        Dim settings As New ComPortSettingsXML(folder)
        settings.ComPortName = "COM9"
        settings.ComPortNumber = "9"
        settings.RTSasPTT = False
        settings.DTRasPTT = False
        settings.TXDasPTT = True
        settings.FSKforRTTY = True

        settings.Save()

        Dim text As String = File.ReadAllText(Path.Combine(folder, "comportsettings.xml"))
        Assert.Contains("<xs:schema", text)
        Assert.Contains("<RTSasPTT>False</RTSasPTT>", text)
        Assert.Contains("<FSKforRTTY>True</FSKforRTTY>", text)
        ' A second instance reads the saved file back, showing that each changed value survives
        ' the round trip.
        Dim reread As New ComPortSettingsXML(folder)
        Assert.Equal("COM9", reread.ComPortName)
        Assert.Equal("9", reread.ComPortNumber)
        Assert.False(reread.RTSasPTT)
        Assert.False(reread.DTRasPTT)
        Assert.True(reread.TXDasPTT)
        Assert.True(reread.FSKforRTTY)
    End Sub

    <Fact>
    Public Sub AFolderWithNoSettingsFileThrows()
        Assert.Throws(Of FileNotFoundException)(Function() New ComPortSettingsXML(folder))
    End Sub
End Class
