Imports Microsoft.Win32
Imports SolidEdge.StandIn
Imports ToolsAddin

''' <summary>The add-in's jobs, each run through the add-in as the stand-in Solid Edge connects it.</summary>
Public Class AddinTests
    Implements IDisposable

    ''' <summary>No setting or setup entry of a test stays behind.</summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Called with no pairs, UseSettings deletes both the settings key and the setup key and
        ' then recreates an empty settings key, so whatever a test wrote is gone before the next
        ' test starts.
        UseSettings()
    End Sub

    <Fact>
    Public Sub ConnectLogsEachStepAndDisconnectEndsIt()
        UseSettings()
        ' Connect clears the in-memory log first, so LogText below holds only what this connection
        ' wrote.
        Dim host = Connect()
        Dim log As String = LogText()
        Assert.Contains("OnConnection", log)
        Assert.Contains("Using language: en-US", log)
        Assert.Contains("Path exists: True", log)
        Assert.Contains("Licences: NoLicense", log)
        Assert.Contains("Found tool CamMod 'CAM Modeler' in VALRETIASEToolCamModeler.dll: index 5", log)
        ' Each tool line gives name, code, index, interface version and file version. Both tools
        ' report licensed False because the empty settings carry no licence.
        Assert.Contains("Tool CAM Modeler (CamMod, index 5, v2, 1.0.0.0): initialised True, enabled True, licensed False, 1 commands", log)
        ' A tool of interface 1 is initialised with the application.
        Assert.Contains("Found tool ExpERP 'Export ERP' in VALRETIASEToolExpERP.dll: index 12", log)
        Assert.Contains("Tool Export ERP (ExpERP, index 12, v1, 1.0.0.0): initialised True, enabled True, licensed False, 1 commands", log)
        ' This count of 14 matches the 14 environment category subkeys that registration writes in
        ' the last test.
        Assert.Contains("End Setup Environments [14]", log)
        Assert.Contains("Finish AddinOnConnection", log)
        Assert.Equal(vbLf & "SE Tools", host.AddIn.Description)
        Assert.NotNull(host.AddIn.CommandSink)
        ' Connecting also writes a start-page link under the Solid Edge version 224 user key, the
        ' same version number that SettingsKey carries.
        Using links = Registry.CurrentUser.OpenSubKey("Software\Siemens\Solid Edge\Version 224\StartupPage\CurrentLinks")
            Assert.Equal("https://www.northwind.example", links.GetValue("Northwind Engineering"))
        End Using

        ' After Disconnect the add-in must have released its command sink and logged its terminate
        ' step, which the next two asserts check.
        host.Disconnect()
        Assert.Contains("After terminate", LogText())
        Assert.Null(host.AddIn.CommandSink)
    End Sub

    <Fact>
    Public Sub WithoutLicenceNoToolGetsAButtonAndTheFirstVisibleSwitchSaysSoOnce()
        UseSettings()
        ' Visible matters here: the licence notice appears only when the application is visible.
        ' The second connection below opens a part with visible False and gets no dialog.
        Dim host = Connect(visible:=True)
        Dim app = host.Application
        ' m_AddinTools and m_Environments are shared fields of Commands, read directly to prove
        ' that no tool is licensed and no environment got a command or a ribbon button.
        Assert.False(Commands.m_AddinTools.Values.Any(Function(t) t.IsLicensed))
        For Each env As StandInEnvironment In app.Environments
            Assert.Equal(0, Commands.m_Environments.Item(env.CATID).CommandCount)
            Assert.Empty(env.Buttons)
        Next

        ' Two documents open in one run, yet exactly one dialog is expected. The notice comes with
        ' the first switch of environment only, not once per document.
        Dim shown = DialogsShownBy(Sub()
                                       app.Documents.Open(NewDocument("Part", ".par"))
                                       app.Documents.Open(NewDocument("Draft", ".dft"))
                                   End Sub)
        Assert.Equal({"SE Tools: Invalid License" & vbLf & "No licence file " & VALRETIA.Tools.VALRETIATools_Licenses.LicenseFileFor(224)}, shown)
        host.Disconnect()

        host = Connect(visible:=False)
        Assert.Empty(DialogsShownBy(Sub() host.Application.Documents.Open(NewDocument("Part", ".par"))))
        host.Disconnect()
    End Sub

    <Fact>
    Public Sub OnLineHelpGivesTheToolsHelpPageForItsCommandIds()
        ' The help address is the HelpURLBase followed by the tool code, a 0 segment and
        ' index.htm. Ids 500 and 501 both land on CamMod's page.
        UseSettings("HelpURLBase", "https://help.example/se")
        Dim host = Connect()
        Assert.Equal("https://help.example/se/CamMod/0/index.htm", host.OnLineHelp(500))
        Assert.Equal("https://help.example/se/CamMod/0/index.htm", host.OnLineHelp(501))
        ' No tool 7: Solid Edge's own address stays.
        Assert.Equal("", host.OnLineHelp(700))
        host.Disconnect()
    End Sub

    <Fact>
    Public Sub DisconnectTerminatesEachInitialisedTool()
        UseSettings("TestMode", 1)
        Dim host = Connect()
        ' Connect cleared the log, so the terminate line can only come from this Disconnect of the
        ' initialised CAM Modeler.
        host.Disconnect()
        Assert.Contains("Terminated tool finished: CAM Modeler", LogText())
    End Sub

    <Fact>
    Public Sub NewerToolsVersionOpensVersionDialogOnceAndItsCheckBoxHidesIt()
        Dim folder As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "addin-versions-" & Guid.NewGuid().ToString("N"))).FullName
        File.WriteAllText(Path.Combine(folder, "SETOOLS1.txt"), "; version list" & vbLf & "version:1.2.0" & vbLf)
        ' With setup version 1.0.0, the {0} in the list address becomes 1 and SETOOLS1.txt is
        ' read. Its version:1.2.0 is newer, while the line starting with a semicolon is skipped.
        UseSettings("VersionListURL", New Uri(folder).AbsoluteUri & "/SETOOLS{0}.txt")
        UseSetupVersion("1.0.0")
        Dim host = Connect(visible:=True)
        Dim doc As String = NewDocument("Part", ".par")

        ' onDialog ticks the hide check box before DialogsShownBy closes the version dialog. That
        ' tick is what stores HideNewVersionMessage, checked after Disconnect.
        Dim shown = DialogsShownBy(Sub() host.Application.Documents.Open(doc),
            Sub(dialog) If dialog.Name = "VersionDialog" Then CType(dialog.Controls("ChkHideThisDialog"), Windows.Forms.CheckBox).Checked = True)
        Assert.Equal(2, shown.Count)
        Assert.StartsWith("SE Tools: Invalid License", shown(0))
        ' The version dialog has no msgbox_text field, so its text is its controls' texts joined
        ' with " | ". That is why Contains is used instead of Equal.
        Assert.Contains("A newer version of the SE Tools is available: 1.2.0", shown(1))
        Assert.Contains("https://www.cadtools.example/tools/download", shown(1))
        ' A second document in the same connection brings neither dialog back.
        Assert.Empty(DialogsShownBy(Sub() host.Application.Documents.Open(NewDocument("Draft", ".dft"))))
        host.Disconnect()

        ' The check box state outlives Disconnect as the value 1 in the settings key, which the
        ' next connection reads.
        Assert.Equal(1, Registry.CurrentUser.OpenSubKey(SettingsKey).GetValue("HideNewVersionMessage"))
        host = Connect(visible:=True)
        Assert.Equal(1, DialogsShownBy(Sub() host.Application.Documents.Open(doc)).Count)   ' the licence notice only
        Assert.Contains("Version info message is hidden", LogText())
        host.Disconnect()
    End Sub

    <Fact>
    Public Sub RegistrationWritesTheAddinKeysAndUnregistrationRemovesThem()
        ' The key name is the class GUID in braces under CLSID, the form COM registration uses in
        ' the classes root.
        Dim clsid As String = "CLSID\{" & GetType(VALRETIAAddin).GUID.ToString() & "}"
        VALRETIAAddin.RegisterFunction(GetType(VALRETIAAddin))
        Using key = Registry.ClassesRoot.OpenSubKey(clsid)
            Assert.Equal(1, key.GetValue("AutoConnect"))
            ' 409 is the English (United States) locale id, under which both the name and the
            ' summary are stored.
            Assert.Equal("SE Tools Add-in", key.GetValue("409"))
            Assert.Equal("Loads the SE tools into Solid Edge and puts their commands on the ribbon", key.OpenSubKey("Summary").GetValue("409"))
            Assert.NotNull(key.OpenSubKey("Implemented Categories\{26B1D2D1-2B03-11d2-B589-080036E8B802}"))
            Assert.Equal(14, key.OpenSubKey("Environment Categories").GetSubKeyNames().Length)
        End Using
        VALRETIAAddin.UnregisterFunction(GetType(VALRETIAAddin))
        ' Unregistration removes the whole CLSID key, not just the values registration wrote.
        Assert.Null(Registry.ClassesRoot.OpenSubKey(clsid))
    End Sub

End Class
