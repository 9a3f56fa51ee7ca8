Imports Microsoft.Win32
Imports SolidEdge.StandIn
Imports ToolsAddin

''' <summary>The add-in's jobs, each run through the add-in as the stand-in Solid Edge connects it.</summary>
Public Class AddinTests

    <Fact>
    Public Sub ConnectLogsEachStepAndDisconnectEndsIt()
        UseSettings()
        Dim host = Connect()
        Dim log As String = LogText()
        Assert.Contains("OnConnection", log)
        Assert.Contains("Using language: en-US", log)
        Assert.Contains("Path exists: True", log)
        Assert.Contains("Licences: NoLicense", log)
        Assert.Contains("Load tools from", log)
        Assert.Contains("End Setup Environments [14]", log)
        Assert.Contains("Finish AddinOnConnection", log)
        Assert.Equal(vbLf & "SE Tools", host.AddIn.Description)
        Assert.NotNull(host.AddIn.CommandSink)
        Using links = Registry.CurrentUser.OpenSubKey("Software\Siemens\Solid Edge\Version 224\StartupPage\CurrentLinks")
            Assert.Equal("https://www.northwind.example", links.GetValue("Northwind Engineering"))
        End Using

        host.Disconnect()
        Assert.Contains("After terminate", LogText())
        Assert.Null(host.AddIn.CommandSink)
    End Sub

    <Fact>
    Public Sub NewerToolsVersionOpensVersionDialogOnceAndItsCheckBoxHidesIt()
        Dim folder As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "addin-versions-" & Guid.NewGuid().ToString("N"))).FullName
        File.WriteAllText(Path.Combine(folder, "SETOOLS1.txt"), "; version list" & vbLf & "version:1.2.0" & vbLf)
        UseSettings("VersionListURL", New Uri(folder).AbsoluteUri & "/SETOOLS{0}.txt")
        UseSetupVersion("1.0.0")
        Dim host = Connect(visible:=True)
        Dim doc As String = NewDocument("Part", ".par")

        Dim shown = DialogsShownBy(Sub() host.Application.Documents.Open(doc),
            Sub(dialog) CType(dialog.Controls("ChkHideThisDialog"), Windows.Forms.CheckBox).Checked = True)
        Assert.Equal(1, shown.Count)
        Assert.Contains("A newer version of the SE Tools is available: 1.2.0", shown(0))
        Assert.Contains("https://www.cadtools.example/tools/download", shown(0))
        Assert.Empty(DialogsShownBy(Sub() host.Application.Documents.Open(NewDocument("Draft", ".dft"))))
        host.Disconnect()

        Assert.Equal(1, Registry.CurrentUser.OpenSubKey(SettingsKey).GetValue("HideNewVersionMessage"))
        host = Connect(visible:=True)
        Assert.Empty(DialogsShownBy(Sub() host.Application.Documents.Open(doc)))
        Assert.Contains("Version info message is hidden", LogText())
        host.Disconnect()
    End Sub

    <Fact>
    Public Sub RegistrationWritesTheAddinKeysAndUnregistrationRemovesThem()
        Dim clsid As String = "CLSID\{" & GetType(VALRETIAAddin).GUID.ToString() & "}"
        VALRETIAAddin.RegisterFunction(GetType(VALRETIAAddin))
        Using key = Registry.ClassesRoot.OpenSubKey(clsid)
            Assert.Equal(1, key.GetValue("AutoConnect"))
            Assert.Equal("SE Tools Add-in", key.GetValue("409"))
            Assert.Equal("Loads the SE tools into Solid Edge and puts their commands on the ribbon", key.OpenSubKey("Summary").GetValue("409"))
            Assert.NotNull(key.OpenSubKey("Implemented Categories\{26B1D2D1-2B03-11d2-B589-080036E8B802}"))
            Assert.Equal(14, key.OpenSubKey("Environment Categories").GetSubKeyNames().Length)
        End Using
        VALRETIAAddin.UnregisterFunction(GetType(VALRETIAAddin))
        Assert.Null(Registry.ClassesRoot.OpenSubKey(clsid))
    End Sub

End Class
