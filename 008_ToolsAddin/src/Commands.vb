Imports System.Reflection
Imports log4net
Imports VALRETIA
Imports VALRETIA.Framework.Text
Imports VALRETIA.Tools

''' <summary>
''' Shared add-in state. InitCommands fills m_AddinTools, m_NLS, m_Environments and the logger, and
''' the other routines here read them, so InitCommands has to run before any of them.
''' </summary>
Friend Module Commands

    ''' <summary>
    ''' Prefix of each command's internal name. GenerateEnvironmentCommands appends the tool short
    ''' name and a two-digit command number to it.
    ''' </summary>
    Private Const ADDIN_CMD_NAME As String = "VALRETIA_TOOLS"
    ''' <summary>
    ''' Base name that GetReleaseNotesHelp extends with version numbers and a language code.
    ''' </summary>
    Private Const HELP_FILE_NAME As String = "ReleaseInfo"
    Private Const HELP_URL_BASE As String = ""
    ''' <summary>
    ''' Fallback icon, relative to the add-in directory. GetIconPath uses it when neither candidate
    ''' icon file exists.
    ''' </summary>
    Private Const DEFAULT_ICON As String = "\Images\Wolke.png"

    Friend m_AddinTools As SEAddinTools
    Friend m_NLS As VALRETIA.Framework.Text.NLS
    Friend AddinName As String
    Friend m_ReleasenotesHelpFile As String

    Friend m_Environments As EnvironmentInfos
    ''' <summary>
    ''' One entry per command of the environment last passed to GenerateEnvironmentCommands. It is
    ''' redimensioned on every call, so earlier texts are discarded.
    ''' </summary>
    Friend m_CommandText() As String
    Friend m_UseHTMLHelp As Boolean

    Dim logger As ILog

    ''' <summary>
    ''' Replaces the passed reference with a new collection of the fixed environment names and their
    ''' lowercased GUIDs. ByRef lets InitCommands pass the module field directly.
    ''' </summary>
    Friend Sub GetMyEnvironments(ByRef myEnvironments As EnvironmentInfos)
        myEnvironments = New EnvironmentInfos
        With myEnvironments
            .AddEnvironment("Application", "{26618394-09D6-11d1-BA07-080036230602}".ToLower)
            .AddEnvironment("Part", "{26618396-09D6-11d1-BA07-080036230602}".ToLower)
            .AddEnvironment("Sync Part", "{D9B0BB85-3A6C-4086-A0BB-88A1AAD57A58}".ToLower)
            .AddEnvironment("Assembly", "{26618395-09D6-11d1-BA07-080036230602}".ToLower)
            .AddEnvironment("Sync Assembly", "{2C3C2A72-3A4A-471d-98B5-E3A8CFA4A2BF}".ToLower)
            .AddEnvironment("SheetMetal", "{26618398-09D6-11D1-BA07-080036230602}".ToLower)
            .AddEnvironment("Sync SheetMetal", "{9CBF2809-FF80-4dbc-98F2-B82DABF3530F}".ToLower)
            .AddEnvironment("Sketch", "{0DDABC90-125E-4cfe-9CB7-DC97FB74CCF4}".ToLower)
            .AddEnvironment("3DSketch", "{07F05BA4-18CD-4B87-8E2F-49864E71B41F}".ToLower)
            .AddEnvironment("Draft", "{08244193-B78D-11D2-9216-00C04F79BE98}".ToLower)
            .AddEnvironment("Drawing View Edit", "{8DBC3B5F-02D6-4241-BE96-B12EAF83FAE6}".ToLower)
            .AddEnvironment("2D Model", "{F6031120-7D99-48a7-95FC-EEE8038D7996}".ToLower)
            .AddEnvironment("Edit Block View", "{892A1CDA-12AE-4619-BB69-C5156C929832}".ToLower)
            .AddEnvironment("Edit Block InPlace", "{308A1927-CDCE-4b92-B654-241362608CDE}".ToLower)
        End With
    End Sub

    ''' <summary>
    ''' The order of steps matters. Environments and licences are prepared before LoadPBUSETools
    ''' receives the licences and NLS object, and SetupEnvironments runs last, after the tools are
    ''' loaded.
    ''' </summary>
    Public Sub InitCommands(ByVal CurrentSeVersion As Integer, ByVal SEAppl As SolidEdgeFramework_VALRETIA.Application,
                            ByVal SEAddin As SolidEdgeFramework_VALRETIA.ISEAddInEx)
        m_AddinTools = New SEAddinTools(True)
        ' Both the tools folder and the language folder sit under the add-in's install directory,
        ' for example "<dir>\Tools" and "<dir>\Languages".
        m_AddinTools.ToolPath = My.Application.Info.DirectoryPath + "\Tools"
        m_NLS = New VALRETIA.Framework.Text.NLS("VALRETIAToolsAddin", m_AddinTools.Culture, My.Application.Info.DirectoryPath & "\Languages")
        AddinName = My.Application.Info.Title

        ' The logger is assigned only here, so the logging in the later routines depends on this
        ' call having happened.
        logger = LogManager.GetLogger(MethodBase.GetCurrentMethod.DeclaringType)
        logger.Info($"Addin for Solid Edge V{CStr(m_AddinTools.SEMainVersion)} ({My.Application.Info.Version.ToString})")
        If m_AddinTools.TestMode Then
            logger.Debug(m_AddinTools.CultureResult)
        End If
        logger.Info("Using language: " & m_AddinTools.Culture)
        logger.InfoFormat("Use global Preferences path='{0}' ", m_AddinTools.GlobalPreferencesPath)
        logger.InfoFormat("Saved path: '{0}' ", m_AddinTools.SavedGlobalPreferencesPath)
        logger.InfoFormat("Path exists: {0}, Offline: {1}, since {2} hours", m_AddinTools.GlobalPathExists, m_AddinTools.GlobalPathIsOffline, m_AddinTools.OfflineHours)
        ' A missing global preferences path only produces a warning; startup continues.
        If Not m_AddinTools.GlobalPathExists Then
            MsgBox(m_NLS.GetNLString("VALRETIAToolsAddin.GlobalPrefencesPathNotFound", 0, m_AddinTools.GlobalPreferencesPath), MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
        End If
        ' The offline message needs more than 23 hours. For example, 24 hours offline shows it and
        ' 23 hours does not.
        If m_AddinTools.GlobalPathIsOffline AndAlso m_AddinTools.OfflineHours > 23 Then
            MsgBox(m_NLS.GetNLString("VALRETIAToolsAddin.GlobalPrefencesOffline", 0, m_AddinTools.SavedGlobalPreferencesPath, m_AddinTools.OfflineHours),
                   MsgBoxStyle.Information, My.Application.Info.ProductName)
        End If
        GetMyEnvironments(m_Environments)
        Dim licFile = New VALRETIATools_Licenses
        licFile.ReadAllLicenses(m_AddinTools.SEMainVersion)
        logger.Info(licFile.ToString)

        m_AddinTools.LoadPBUSETools(SEAppl, SEAddin, licFile, True, m_NLS)

        logger.Info($"Help file path: {m_AddinTools.HelpPath}")
        logger.Info($"HTML Help URL: {m_AddinTools.HelpURLBase}")
        ' HTML help is switched on unconditionally.
        m_UseHTMLHelp = True
        ' This is an empty string when no matching release-notes file is found.
        m_ReleasenotesHelpFile = GetReleaseNotesHelp(m_AddinTools.HelpPath, m_AddinTools.SetupVersion, m_AddinTools.Culture)
        m_Environments.SetupEnvironments()
    End Sub

    ''' <summary>
    ''' Returns False and changes nothing when the environment name is not a key. Otherwise it
    ''' resizes m_CommandText and every per-command array of that environment to CommandCount. It
    ''' then fills them group by group and command by command, so index n in each array describes
    ''' the same command.
    ''' </summary>
    Public Function GenerateEnvironmentCommands(ByVal CurrentEnvironment As String) As Boolean
        Dim CommandCount As Integer
        Dim myEnvironment As EnvironmentInfo

        GenerateEnvironmentCommands = m_Environments.ContainsKey(CurrentEnvironment)
        CommandCount = 0
        If GenerateEnvironmentCommands Then
            myEnvironment = m_Environments.Item(CurrentEnvironment)
            With myEnvironment
                ' A CommandCount of zero gives ReDim with an upper bound of -1, which is an empty
                ' array.
                ReDim m_CommandText(.CommandCount - 1)
                ReDim .CommandIcons(.CommandCount - 1)
                ReDim .CommandStyles(.CommandCount - 1)
                ReDim .CommandIds(.CommandCount - 1)
                ReDim .SECommandIds(.CommandCount - 1)
                ReDim .Buttons(.CommandCount - 1)
                ReDim .GroupNames(.CommandCount - 1)
                ReDim .CommandHelpFile(.CommandCount - 1)
                ReDim .CommandHelpIndex(.CommandCount - 1)
                Dim StatusBarText As String

                ' CommandCount runs on across groups. For example, a first group with 3 commands
                ' fills indexes 0 to 2, and the next group starts at 3.
                For iGroup As Integer = 0 To .Groups.Count - 1
                    For iCommand As Integer = 0 To .Groups.Values(iGroup).CmdList.Count - 1
                        .GroupNames(CommandCount) = .Groups.Values(iGroup).GroupName
                        ' The combined ID is stored twice. CallToolCommand, UpdateToolCommand and
                        ' GetHelpURL later split such an ID back with CommandByKey.
                        .CommandIds(CommandCount) = .Groups.Values(iGroup).CmdList.Values(iCommand).CombinedID
                        .SECommandIds(CommandCount) = .CommandIds(CommandCount)
                        Dim tmpToolIndex As Integer = .Groups.Values(iGroup).CmdList.Values(iCommand).ToolID
                        Dim tmpCommandID As Short = .Groups.Values(iGroup).CmdList.Values(iCommand).CommandID
                        ' The text is line-feed separated. The first line is an internal name such
                        ' as "VALRETIA_TOOLS" + short name + "07", since Format "00" pads 7 to
                        ' "07"; the caption follows on the next line.
                        m_CommandText(CommandCount) = ADDIN_CMD_NAME & m_AddinTools.Item(tmpToolIndex).ToolShortName &
                            Format(tmpCommandID, "00") & vbLf & m_AddinTools.Item(tmpToolIndex).Commands(tmpCommandID)
                        StatusBarText = m_AddinTools.Item(tmpToolIndex).StatusBarTexts(tmpCommandID)
                        Dim ExtMacroPath As String = ""
                        ' A status bar text that contains a line feed marks an external macro
                        ' entry. The whole text is appended instead of the description and
                        ' tooltip, and its third line supplies the directory that is also searched
                        ' for the icon.
                        If StatusBarText.Contains(vbLf) Then
                            'VALRETIA_ExternalMacro
                            m_CommandText(CommandCount) &= vbLf & StatusBarText
                            ExtMacroPath = GetExternalProgramPath(StatusBarText)
                        Else
                            m_CommandText(CommandCount) &= vbLf & StatusBarText
                            m_CommandText(CommandCount) &= vbLf & m_AddinTools.Item(tmpToolIndex).ToolTipTexts(tmpCommandID)
                        End If
                        ' For ordinary commands ExtMacroPath stays empty, so only the Images
                        ' folder and the default icon are real candidates.
                        .CommandIcons(CommandCount) = GetIconPath(m_AddinTools.Item(tmpToolIndex).Icons(tmpCommandID), ExtMacroPath)
                        .CommandStyles(CommandCount) = m_AddinTools.Item(tmpToolIndex).CommandStyles(tmpCommandID)
                        .CommandHelpFile(CommandCount) = m_AddinTools.Item(tmpToolIndex).ToolHelpFile
                        .CommandHelpIndex(CommandCount) = m_AddinTools.Item(tmpToolIndex).HelpContexts(tmpCommandID)
                        CommandCount += 1
                    Next
                Next
            End With
        End If
    End Function

    ''' <summary>
    ''' Only tools flagged as initialised are asked to terminate. An exception from one tool is
    ''' swallowed so the remaining tools are still processed, and the TerminateTool result is
    ''' ignored.
    ''' </summary>
    Public Sub TerminateCommands()
        For i As Integer = 0 To m_AddinTools.Count - 1
            If m_AddinTools.Values(i).IsInitalised Then
                Try
                    If m_AddinTools.TestMode Then
                        logger.Debug("Terminate Tool: " & m_AddinTools.Values(i).ToolName)
                    End If
                    If CBool(m_AddinTools.Values(i).Tool.TerminateTool()) Then

                    End If
                    If m_AddinTools.TestMode Then
                        logger.Debug("Terminated tool finished: " & m_AddinTools.Values(i).ToolName)
                    End If
                Catch ex As Exception

                End Try
            End If
        Next
    End Sub

    ''' <summary>
    ''' Splits the combined ID into tool and command and does nothing if the tool key is not loaded.
    ''' An exception from StartCommand is logged with the tool and command numbers only and is not
    ''' rethrown.
    ''' </summary>
    Public Sub CallToolCommand(ByRef ToolCommandID As Integer, ByRef ActiveDoc As Object)
        Dim ToolIndex As Integer
        Dim ToolCommandIndex As Short
        'Get tool from key
        CommandByKey(ToolCommandID, ToolIndex, ToolCommandIndex)

        If m_AddinTools.ContainsKey(ToolIndex) Then
            Try
                ' ActiveDoc may be Nothing; the log line then shows an empty document name.
                logger.Debug("Start Tool " & ToolIndex.ToString & " command " & ToolCommandIndex.ToString & " for " & If(ActiveDoc Is Nothing, "", CType(ActiveDoc, SolidEdgeFramework_VALRETIA.SolidEdgeDocument).Name))
                logger.InfoFormat("Start Tool '{0}' command {1}", m_AddinTools.Item(ToolIndex).ToolName, ToolCommandIndex)
                m_AddinTools.Item(ToolIndex).Tool.StartCommand(ToolCommandIndex, ActiveDoc)
            Catch ex As Exception
                logger.ErrorFormat("Error start tool {0} command {1}", ToolIndex, ToolCommandIndex)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Returns the tool's UI state for the command. When the tool key is unknown, the function
    ''' result stays at its default of 0.
    ''' </summary>
    Public Function UpdateToolCommand(ByRef ToolCommandID As Integer) As Integer
        Dim ToolIndex As Integer
        Dim ToolCommandIndex As Short
        'GetTool
        CommandByKey(ToolCommandID, ToolIndex, ToolCommandIndex)
        If m_AddinTools.ContainsKey(ToolIndex) Then
            UpdateToolCommand = m_AddinTools.Item(ToolIndex).Tool.GetUpdatedUICommand(ToolCommandIndex)
        End If
    End Function

    ''' <summary>
    ''' Asks the tool for its current caption, tooltip, status text and icon, and returns only the
    ''' values that differ from the cached ones as key=value lines joined by CRLF, for example
    ''' "caption=Open" + CRLF + "tooltip=Opens a file". Each changed value is written back into the
    ''' tool's cache, so a second call with unchanged texts returns an empty string.
    ''' </summary>
    Friend Function GetCommandUpdateText(ByVal ToolCommandID) As String
        Dim sb As New Text.StringBuilder
        Dim ToolIndex As Integer
        Dim ToolCommandIndex As Short
        Dim CaptionText As String = ""
        Dim TooltipText As String = ""
        Dim StatusBarText As String = ""
        Dim IconPath As String = ""

        CommandByKey(ToolCommandID, ToolIndex, ToolCommandIndex)

        If m_AddinTools.Item(ToolIndex).GetCurrentToolTexts(ToolCommandIndex, CaptionText, TooltipText, StatusBarText, IconPath) Then

            If CaptionText <> m_AddinTools.Item(ToolIndex).Commands(ToolCommandIndex) Then
                sb.AppendFormat("caption={0}", CaptionText)
                m_AddinTools.Item(ToolIndex).Commands(ToolCommandIndex) = CaptionText
            End If
            If TooltipText <> m_AddinTools.Item(ToolIndex).ToolTipTexts(ToolCommandIndex) Then
                ' The separator is added only when an earlier entry exists, so the result never
                ' starts with a line break.
                If sb.Length > 0 Then sb.Append(vbCrLf)
                sb.AppendFormat("tooltip={0}", TooltipText)
                m_AddinTools.Item(ToolIndex).ToolTipTexts(ToolCommandIndex) = TooltipText
            End If
            If StatusBarText <> m_AddinTools.Item(ToolIndex).StatusBarTexts(ToolCommandIndex) Then
                If sb.Length > 0 Then sb.Append(vbCrLf)
                sb.AppendFormat("description={0}", StatusBarText)
                m_AddinTools.Item(ToolIndex).StatusBarTexts(ToolCommandIndex) = StatusBarText
            End If
            ' An empty icon path is never reported. The reported value is the resolved full path,
            ' while the cache keeps the bare icon name that later calls compare against.
            If IconPath <> "" And IconPath <> m_AddinTools.Item(ToolIndex).Icons(ToolCommandIndex) Then
                If sb.Length > 0 Then sb.Append(vbCrLf)
                sb.AppendFormat("imagefile={0}", GetIconPath(IconPath, ""))
                m_AddinTools.Item(ToolIndex).Icons(ToolCommandIndex) = IconPath
            End If
        End If
        Return sb.ToString
    End Function

    ''' <summary>
    ''' Tries up to four file names in HelpPath and returns the first existing one combined with
    ''' HelpPath. For version 3.2 and culture "de-DE" the order is ReleaseInfo3.2_de.chm,
    ''' ReleaseInfo3.2.chm, ReleaseInfo3.0_de.chm, ReleaseInfo3.0.chm. The result is empty when the
    ''' directory or all four files are missing.
    ''' </summary>
    Friend Function GetReleaseNotesHelp(ByVal HelpPath As String, ByVal ToolsSetupVersion As Version,
                                        ByVal CultureName As String) As String
        Dim HelpFile As String = ""
        Dim CheckName As String = ""
        Dim MajMinSub As String = "{0}{1}.{2}_{3}.chm"
        Dim MajMin As String = "{0}{1}.{2}.chm"
        ''first remove the Subculture name if existing
        If CultureName.Contains("-") Then
            ' Only the language part is kept, for example "en-US" becomes "en".
            CultureName = CultureName.Substring(0, CultureName.IndexOf("-"c))
        End If
        If IO.Directory.Exists(HelpPath) Then
            CheckName = HELP_FILE_NAME & ToolsSetupVersion.Major & "." & ToolsSetupVersion.Minor & "_" & CultureName & ".chm"
            ' This format call overwrites the name built on the previous line with the same
            ' major.minor_culture pattern.
            CheckName = String.Format(MajMinSub, HELP_FILE_NAME, ToolsSetupVersion.Major, ToolsSetupVersion.Minor, CultureName)
            If IO.File.Exists(IO.Path.Combine(HelpPath, CheckName)) Then
                HelpFile = CheckName
            Else
                CheckName = String.Format(MajMin, HELP_FILE_NAME, ToolsSetupVersion.Major, ToolsSetupVersion.Minor)
                If IO.File.Exists(IO.Path.Combine(HelpPath, CheckName)) Then
                    HelpFile = CheckName
                Else
                    CheckName = String.Format(MajMinSub, HELP_FILE_NAME, ToolsSetupVersion.Major, 0, CultureName)
                    If IO.File.Exists(IO.Path.Combine(HelpPath, CheckName)) Then
                        HelpFile = CheckName
                    Else
                        CheckName = String.Format(MajMin, HELP_FILE_NAME, ToolsSetupVersion.Major, 0)
                        If IO.File.Exists(IO.Path.Combine(HelpPath, CheckName)) Then
                            HelpFile = CheckName
                        End If
                    End If
                End If
            End If
            If HelpFile <> "" Then Return IO.Path.Combine(HelpPath, HelpFile)
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Tool indexes of 100 or more get the local help URL. Other tools get a command help URL built
    ''' from the short name, help file, assembly build number and an optional function tag. The
    ''' result is empty for an unknown tool key.
    ''' </summary>
    Friend Function GetHelpURL(ByVal ToolCommandID As Integer) As String
        Dim ToolIndex As Integer
        Dim ToolCommandIndex As Short
        Dim ToolHelpLink As String = ""
        'Get tool from key
        CommandByKey(ToolCommandID, ToolIndex, ToolCommandIndex)
        If m_AddinTools.ContainsKey(ToolIndex) Then
            Dim ToolShortName = m_AddinTools.Item(ToolIndex).ToolShortName
            Dim ToolHelpFile = m_AddinTools.Item(ToolIndex).ToolHelpFile
            Dim IsVALRETIATool As Boolean = (ToolIndex >= 100)
            ' The Version constructor throws if AsmVersionNumber is not a valid version string.
            Dim ToolVer As New Version(m_AddinTools.Item(ToolIndex).AsmVersionNumber)
            Dim CommandFunct As String = ""
            ' The function tag is used only when the tool has more than one help context, for
            ' example context 12 gives "function12".
            If m_AddinTools.Item(ToolIndex).HelpContexts.Count > 1 Then
                CommandFunct = "function" & m_AddinTools.Item(ToolIndex).HelpContexts(ToolCommandIndex).ToString
            End If
            Dim HelpUrl As String = ""
            If IsVALRETIATool Then
                HelpUrl = m_AddinTools.GetLocalHelpURL(ToolShortName, ToolHelpFile)
            Else
                HelpUrl = m_AddinTools.GetCommandHelpURL(ToolShortName, ToolHelpFile, ToolVer.Build, CommandFunct, ToolHelpLink)
                ' Only the non-local branch logs the resolved URL.
                logger.DebugFormat("Help for {0} Ver={1}, Funct={2} >>> {3}", ToolShortName, ToolVer, CommandFunct, HelpUrl)
            End If
            Return HelpUrl
        End If
        Return ""
    End Function

    Private Sub CommandByKey(ByVal Key As Integer, ByRef ToolIndex As Integer, ByRef ToolCommandIndex As Short)
        ' This reverses CombineCommandID for tool IDs of 0 or more and command indexes below 100;
        ' for example, key 305 gives tool 3 and command 5. A command index of 100 or more would
        ' carry into the tool part, for example 3 × 100 + 105 = 405 decodes as tool 4, command 5.
        ToolIndex = Key \ 100
        ' VB's Mod keeps the sign of the dividend, so a negative key such as -5 gives tool 0 and
        ' command -5.
        ToolCommandIndex = CShort(Key Mod 100)
    End Sub

    ''' <summary>
    ''' Icons are searched in the add-in's Images folder first, then in MacroPath, then the default
    ''' icon is used. With an empty MacroPath, Path.Combine returns the bare icon name, which is
    ''' checked relative to the current directory.
    ''' </summary>
    Private Function GetIconPath(ByVal IconName As String, ByVal MacroPath As String) As String
        Dim addinPath As String = My.Application.Info.DirectoryPath
        Dim tmpPath As String = addinPath & "\Images\" & IconName
        If Not My.Computer.FileSystem.FileExists(tmpPath) Then
            tmpPath = System.IO.Path.Combine(MacroPath, IconName)
            If Not My.Computer.FileSystem.FileExists(tmpPath) Then
                tmpPath = addinPath & DEFAULT_ICON
            End If
        End If
        Return tmpPath
    End Function

    ''' <summary>check and return the path of an external program</summary>
    ''' <param name="StatusBarText">[PFAD des Programms]\n[filename]\n</param>
    ''' <returns>Full name and path to start program, if valid path</returns>
    Private Function GetExternalProgramPath(ByVal StatusBarText As String) As String
        'We need at least  2 linebreaks in StatusBarText to get the full filename of the program to start
        Dim CmdInfos() As String = StatusBarText.Split(CChar(vbLf))
        ' Returns the directory part of the third line-separated entry, for example "a" LF "b" LF
        ' "C:\Macros\run.exe" gives "C:\Macros". It returns an empty string when there are fewer
        ' than three parts or that directory does not exist.
        If CmdInfos.Count >= 3 Then
            Dim PrgPath As String = IO.Path.GetDirectoryName(CmdInfos(2))
            If IO.Directory.Exists(PrgPath) Then
                Return PrgPath
            Else
                Return ""
            End If
        Else
            Return ""
        End If
    End Function

End Module
