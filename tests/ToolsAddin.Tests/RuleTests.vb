Imports ToolsAddin

''' <summary>The rules the add-in's jobs rest on.</summary>
Public Class RuleTests

    <Fact>
    Public Sub ReleaseNotesHelpTakesTheBestFileOfTheSetupVersionAndLanguage()
        Dim folder As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "addin-help-" & Guid.NewGuid().ToString("N"))).FullName
        Dim setup As New Version(2, 3, 1)
        ' An empty folder gives an empty string.
        Assert.Equal("", Commands.GetReleaseNotesHelp(folder, setup, "de-DE"))
        For Each name In {"ReleaseInfo2.0.chm", "ReleaseInfo2.0_de.chm", "ReleaseInfo2.3.chm", "ReleaseInfo2.3_de.chm"}
            File.WriteAllText(Path.Combine(folder, name), "")
            ' Each file added becomes the new pick. 2.0 wins over nothing, 2.0_de over 2.0 for
            ' de-DE, 2.3 over both 2.0 files, so version outranks language, and 2.3_de over 2.3.
            Assert.Equal(Path.Combine(folder, name), Commands.GetReleaseNotesHelp(folder, setup, "de-DE"))
        Next
        ' A language with no file of its own falls back to the plain file of the best version.
        Assert.Equal(Path.Combine(folder, "ReleaseInfo2.3.chm"), Commands.GetReleaseNotesHelp(folder, setup, "en"))
    End Sub

    <Fact>
    Public Sub ButtonIconIsTheImageOfImagesElseOfTheMacroFolderElseTheCloud()
        ' GetIconPath is private and shared, so it is found by reflection and invoked with Nothing
        ' as target.
        Dim getIconPath = GetType(VALRETIAAddin).Assembly.GetType("ToolsAddin.Commands").GetMethod("GetIconPath", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static)
        Dim macroFolder As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "addin-macro-" & Guid.NewGuid().ToString("N"))).FullName
        File.WriteAllText(Path.Combine(macroFolder, "Macro.png"), "")
        Assert.Equal(AddinFolder & "\Images\Wolke.png", getIconPath.Invoke(Nothing, {"Wolke.png", macroFolder}))
        Assert.Equal(Path.Combine(macroFolder, "Macro.png"), getIconPath.Invoke(Nothing, {"Macro.png", macroFolder}))
        ' A name found in neither folder falls back to Images\Wolke.png.
        Assert.Equal(AddinFolder & "\Images\Wolke.png", getIconPath.Invoke(Nothing, {"Missing.png", macroFolder}))
    End Sub

    <Fact>
    Public Sub VersionListNamesNewerToolsAndSolidEdgeUpdatesOnly()
        Dim folder As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "addin-versions-" & Guid.NewGuid().ToString("N"))).FullName
        UseSettings("VersionListURL", New Uri(folder).AbsoluteUri & "/SETOOLS{0}.txt")
        ' No connection is made here, so the shared tool list that the version check reads is set
        ' directly.
        Commands.m_AddinTools = New VALRETIA.Tools.SEAddinTools(True)
        Dim tools As String = "", se As String = ""

        File.WriteAllText(Path.Combine(folder, "SETOOLS2.txt"), ";version:9.9" & vbLf & "version:2.1.0" & vbLf & "solidedge:224.0.5.12")
        ' The semicolon line is skipped, so 9.9 never counts. With tools and Solid Edge versions
        ' both equal to the list, the result is False.
        Assert.False(InternetHelper.NewVersionAvailable(New Version(2, 1, 0), New Version(224, 0, 5, 12), tools, se))
        File.WriteAllText(Path.Combine(folder, "SETOOLS2.txt"), "version:2.10.0" & vbLf & "solidedge:224.0.7.3")
        ' 2.10.0 beats 2.9.0 because the parts compare as numbers, 10 above 9, not as text.
        Assert.True(InternetHelper.NewVersionAvailable(New Version(2, 9, 0), New Version(224, 0, 5, 12), tools, se))
        Assert.Equal("2.10.0", tools)
        Assert.Equal("Update 7", se)
        ' A tools version 0 reads the list of the Solid Edge major version.
        File.WriteAllText(Path.Combine(folder, "SETOOLS224.txt"), "solidedge:224.0.6.1")
        Assert.True(InternetHelper.NewVersionAvailable(New Version(0, 0), New Version(224, 0, 5, 12), tools, se))
        Assert.Equal("Update 6", se)
    End Sub

End Class
