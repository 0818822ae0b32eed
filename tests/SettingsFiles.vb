Friend Module SettingsFiles
    ''' <summary>Writes folder\comportsettings.xml as one table row holding the given field elements.</summary>
    Friend Sub WriteSettings(folder As String, fields As String)
        Directory.CreateDirectory(folder)
        File.WriteAllText(Path.Combine(folder, "comportsettings.xml"), "<NewDataSet><Table1>" & fields & "</Table1></NewDataSet>")
    End Sub
End Module
