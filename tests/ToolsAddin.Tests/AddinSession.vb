Imports System.Reflection
Imports System.Windows.Forms
Imports log4net
Imports log4net.Appender
Imports Microsoft.Win32
Imports SolidEdge.StandIn

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Plays Solid Edge for the add-in in the tests: its settings, the stand-in application and documents,
''' the log (SEToolsAddinLogConfig.xml beside the add-in keeps it in memory) and the dialogs it shows.
''' </summary>
Friend Module AddinSession

    Friend ReadOnly AddinFolder As String = Path.GetDirectoryName(GetType(ToolsAddin.VALRETIAAddin).Assembly.Location)
    Friend Const SettingsKey As String = "Software\VALRETIA\SE Tools\Version 224"
    Friend Const SetupKey As String = "Software\Microsoft\Windows\CurrentVersion\Uninstall\VALRETIA_SE Tools"

    ''' <summary>Starts from the given add-in settings (name, value pairs) and no setup entry.</summary>
    Friend Sub UseSettings(ParamArray nameValues() As Object)
        Registry.CurrentUser.DeleteSubKeyTree(SettingsKey, False)
        Registry.LocalMachine.DeleteSubKeyTree(SetupKey, False)
        Using key = Registry.CurrentUser.CreateSubKey(SettingsKey)
            For i As Integer = 0 To nameValues.Length - 1 Step 2
                key.SetValue(CStr(nameValues(i)), nameValues(i + 1))
            Next
        End Using
    End Sub

    Friend Sub UseSetupVersion(version As String)
        Using key = Registry.LocalMachine.CreateSubKey(SetupKey)
            key.SetValue("DisplayVersion", version)
        End Using
    End Sub

    ''' <summary>The stand-in Solid Edge with the add-in connected as Solid Edge connects it.</summary>
    Friend Function Connect(Optional visible As Boolean = False) As StandInAddInHost
        ClearLog()
        Dim app As New StandInApplication With {.Visible = visible}
        Return StandInAddInHost.Connect(app, Path.Combine(AddinFolder, "ToolsAddin.dll"))
    End Function

    Friend Function NewDocument(kind As String, ext As String) As String
        Dim file As String = Path.Combine(Path.GetTempPath(), "addin-test-" & Guid.NewGuid().ToString("N") & ext)
        IO.File.WriteAllText(file, "<SolidEdgeDocument Type=""" & kind & """/>")
        Return file
    End Function

    Private Function Memory() As MemoryAppender
        Return LogManager.GetRepository().GetAppenders().OfType(Of MemoryAppender)().First()
    End Function

    Friend Sub ClearLog()
        If LogManager.GetRepository().Configured Then Memory().Clear()
    End Sub

    Friend Function LogText() As String
        Return String.Join(vbLf, Memory().GetEvents().Select(Function(e) e.RenderedMessage))
    End Function

    ''' <summary>Runs the action; each dialog it shows is handed to onDialog (which may change it) and closed.
    ''' Returns "caption: text" of each.</summary>
    Friend Function DialogsShownBy(action As Action, Optional onDialog As Action(Of Form) = Nothing) As List(Of String)
        Dim shown As New List(Of String)
        Dim timer As New Timer With {.Interval = 100}
        AddHandler timer.Tick,
            Sub()
                For Each dialog As Form In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Modal).ToList()
                    Dim field = dialog.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                    Dim text As String = If(field IsNot Nothing, CStr(field.GetValue(dialog)),
                        String.Join(" | ", dialog.Controls.Cast(Of Control)().Select(Function(c) c.Text)))
                    shown.Add(dialog.Text & ": " & text)
                    If onDialog IsNot Nothing Then onDialog(dialog)
                    dialog.Close()
                Next
            End Sub
        timer.Start()
        Try
            action()
        Finally
            timer.Dispose()
        End Try
        Return shown
    End Function

End Module
