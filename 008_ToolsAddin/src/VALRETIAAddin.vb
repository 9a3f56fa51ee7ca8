' Solid Edge COM add-in that connects the shared tool and environment data to the host. On
' connection it sets up logging, registers the tools' commands, adds a startup page link, sets the
' GUI version, and subscribes to application and add-in command events. Each time an environment
' connects, it passes that environment's command table to Solid Edge and creates the ribbon
' buttons on the first connection. On later connections it sets a flag so that the next UI update
' reloads the button faces. Disconnection terminates the commands and drops every event
' subscription. The shared RegisterFunction and UnregisterFunction write and remove the COM
' registry keys under this class's GUID.
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.Runtime.InteropServices.ComTypes
Imports Microsoft.Win32
Imports SolidEdgeFramework_VALRETIA
Imports log4net
Imports log4net.Config

''' <summary>
''' RegisterFunction and UnregisterFunction use this GUID through t.GUID, so changing it moves the
''' add-in to a different CLSID key.
''' </summary>
<Guid("535F00BD-BC62-472e-9ED2-0F8D397947EF")>
<ProgId("VALRETIATools.Addin")>
<System.Runtime.InteropServices.ComVisible(True)>
Public Class VALRETIAAddin
    Inherits SolidEdgeAddin
    ' Implements ISEAddInEventsEx Interface for handling command events.
    Implements ISEAddInEventsEx


#Region "Private Declarations"

    ''' <summary>
    ''' Module handle from api_LoadLibrary on this assembly's own file, passed to SetAddInInfo as
    ''' the resource handle.
    ''' </summary>
    Private ResourceHandle As Integer
    ''' <summary>
    ''' Set when an environment reconnects after its first time. OnCommandUpdateUI clears it once it
    ''' finds at least one of the environment's buttons, so the reload runs again on each update
    ''' until a button is found.
    ''' </summary>
    Private _DoInitButtons As Boolean
    ''' <summary>
    ''' Once a setup version is known, this limits the online version check to one run per session.
    ''' </summary>
    Private _VersionUpdateShown As Boolean = False

#End Region

    ' Register your command buttons with the Command Manager.
#Region "Addin Registration"
    Private _application As SolidEdgeFramework_VALRETIA.Application
    Private _addinEx As ISEAddInEx
    ''' <summary>
    ''' Each advised connection point with the cookie returned by Advise; UnhookAllEvents needs the
    ''' cookie to unadvise.
    ''' </summary>
    Private _connectionPointDictionary As New Dictionary(Of IConnectionPoint, Integer)

    ''' <summary>
    ''' WithEvents lets the Handles clause below attach when the field is assigned in
    ''' AddinOnConnection; setting it to Nothing on disconnection detaches it.
    ''' </summary>
    Private WithEvents EdgeAppEvents As SolidEdgeFramework_VALRETIA.ISEApplicationEvents_Event

    Private Sub EdgeAppEvents_AfterEnvironmentActivate(theEnvironment As Object) Handles EdgeAppEvents.AfterEnvironmentActivate
        Dim env As SolidEdgeFramework_VALRETIA.Environment = TryCast(theEnvironment, SolidEdgeFramework_VALRETIA.Environment)
        ' Messages appear only for real document environments in a visible application. Each
        ' message method keeps its own flag, so neither message repeats on every activation.
        If env IsNot Nothing AndAlso env.Name <> "Application" And _application.Visible Then
            ShowLicenseTimeLeft()
            ShowNewVersionMessage()
        End If
    End Sub

    ''' <summary>
    ''' The order matters: logging must be set up before the first logger call, because the logger
    ''' field is Nothing until InitLogging runs.
    ''' </summary>
    Public Overrides Sub AddinOnConnection(application As SolidEdgeFramework_VALRETIA.Application, ConnectMode As SeConnectMode, AddInInstance As AddIn)
        MyBase.AddinOnConnection(application, ConnectMode, AddInInstance)


        Me._application = application
        Me._addinEx = AddInInstance


        Dim version() As String
        Dim VersionNumber As Integer
        ' Only the major part is used. For example, "7.12" gives 7. A non-numeric part makes CInt
        ' throw, and VersionNumber stays 0.
        version = _application.Version.Split("."c)

        Try
            VersionNumber = CInt(version(0))

        Catch ex As Exception

        End Try
        version = Nothing

        InitLogging(Me.GetType().Namespace)

        logger.Info("-------------------------------------------------------")
        logger.Info("--- OnConnection: Northwind SE TOOLS Addin for Solid Edge")
        logger.Info("-------------------------------------------------------")

        logger.Info("Solid Edge Version: " & _application.Version)
        logger.Info(".NET Version: " & System.Environment.Version.ToString)

        'Add the command button(s) to Solid Edge
        InitCommands(VersionNumber, _application, _addinEx)
        ' The description is a line feed followed by the ribbon tab name read from m_AddinTools
        ' after InitCommands.
        AddInInstance.Description = vbLf & m_AddinTools.RibbonTabName
        If m_AddinTools.TestMode Then logger.Debug("After InitCommands, Addin Tab: " & AddInInstance.Description)

        If m_AddinTools.TestMode Then logger.Debug("Start add links to StartupPage")
        ' The integer major version becomes the registry version key; for example, 7 gives Version
        ' 7. Failures are logged inside and do not stop the connection.
        AddVALRETIAUserLink(VersionNumber)
        If m_AddinTools.TestMode Then logger.Debug("End add links to StartupPage")

        ' If the Addin is designed to automatically update the preference file, then force the SE GUI update here. 
        If m_AddinTools.AutoUpdatePrefs Then logger.Info("Force SE to update UI for this AddIn")

        ' Tell SE to update the GUI.
        AddInInstance.GuiVersion = m_AddinTools.GetToolsHashCode(m_AddinTools.AutoUpdatePrefs)

        logger.Debug("The addin GUI Version is " & AddInInstance.GuiVersion)
        'add ID & description of other events
        logger.Debug("The addin assigned GUID is " & AddInInstance.GUID)

        ' Assigning the WithEvents field attaches EdgeAppEvents_AfterEnvironmentActivate.
        EdgeAppEvents = _application.ApplicationEvents

        If m_AddinTools.TestMode Then logger.Debug("Hook to events")
        ' Advising the add-in instance's ISEAddInEventsEx connection point makes Solid Edge call
        ' OnCommand, OnCommandUpdateUI and the help methods of this class.
        HookEvents(Me._addinEx, GetType(ISEAddInEventsEx).GUID)

        logger.Info("Finish AddinOnConnection")
    End Sub

    Public Overrides Sub AddinOnDisconnection(DisconnectMode As SeDisconnectMode)
        MyBase.AddinOnDisconnection(DisconnectMode)

        logger.Info("-------------------------------------------------------")
        logger.Info("--- OnDisconnection")
        logger.Info("-------------------------------------------------------")
        logger.Info("terminate command")
        ' Commands are terminated before the connection points are unadvised, and finally the
        ' application event field is released.
        TerminateCommands()

        UnhookAllEvents()
        EdgeAppEvents = Nothing

        logger.Info("After terminate")
    End Sub

    Public Overrides Sub AddinOnConnectToEnvironment(environment As SolidEdgeFramework_VALRETIA.Environment, firstTime As Boolean)
        MyBase.AddinOnConnectToEnvironment(environment, firstTime)


        If m_AddinTools.TestMode Then logger.Debug("OnConnectToEnvironment for " & environment.CATID)

        ' Nothing happens for an environment that GenerateEnvironmentCommands rejects. The CATID
        ' lookup into m_Environments works in any casing because its keys are lowercased.
        If GenerateEnvironmentCommands(environment.CATID) Then
            logger.Info("SetAddinInfo for " & m_Environments.Item(environment.CATID).Name & " (" & environment.CATID & ")")

            Dim filename As String = System.Reflection.Assembly.GetExecutingAssembly().Location
            Dim path As String = My.Application.Info.DirectoryPath
            ResourceHandle = api_LoadLibrary(filename)

            Dim SeEnvInfos As EnvironmentInfo = m_Environments.Item(environment.CATID)

            ' The command table is passed only when the environment has commands. A failure is
            ' logged, and button creation below still proceeds.
            If SeEnvInfos.CommandCount > 0 Then


                Try
                    _addinEx.SetAddInInfo(ResourceHandle, environment.CATID, m_AddinTools.RibbonTabName, -1, -1, -1, -1, SeEnvInfos.CommandCount, m_CommandText, SeEnvInfos.SECommandIds)

                Catch ex As Exception
                    logger.Error("Failed to set SetAddInInfo")

                End Try

            End If

            If firstTime = True Then

                logger.InfoFormat("Create {0} command bar buttons for environment. ", SeEnvInfos.CommandCount)

                For idx As Integer = 0 To SeEnvInfos.CommandCount - 1

                    Try
                        ' The group path is the tab name, a line feed and the command's group
                        ' name; for example, tab Tools with group Edit gives Tools, line feed,
                        ' Edit.
                        Dim GroupName As String = String.Format("{0}" & vbLf & "{1}", m_AddinTools.RibbonTabName, SeEnvInfos.GroupNames(idx))

                        SeEnvInfos.Buttons(idx) = _addinEx.AddCommandBarButton(environment.CATID, GroupName, SeEnvInfos.CommandIds(idx))

                        SeEnvInfos.Buttons(idx).LoadFace(SeEnvInfos.CommandIcons(idx))
                        SeEnvInfos.Buttons(idx).Style = SeEnvInfos.CommandStyles(idx)
                        If (m_UseHTMLHelp = False) Then
                            If (SeEnvInfos.CommandHelpFile(idx) = "") Then
                                SeEnvInfos.Buttons(idx).HelpFile = m_ReleasenotesHelpFile
                                ' Without a per-command help file, the context ID is the command
                                ' ID rounded down to a whole hundred; for example, 1234 \ 100 *
                                ' 100 gives 1200.
                                SeEnvInfos.Buttons(idx).HelpContextId = SeEnvInfos.CommandIds(idx) \ 100 * 100
                            Else
                                SeEnvInfos.Buttons(idx).HelpFile = SeEnvInfos.CommandHelpFile(idx)
                                SeEnvInfos.Buttons(idx).HelpContextId = SeEnvInfos.CommandHelpIndex(idx)
                            End If
                        End If
                    Catch ex As Exception
                        ' Each button fails on its own; the loop continues with the next command.
                        logger.Error("Failed to set CommandBarButton")

                    End Try

                Next

            Else

                ' run first command update process
                ' set flag for reinilization of command bar buttons
                logger.InfoFormat("Environment has {0} command bar buttons. ", SeEnvInfos.CommandCount)
                ' Buttons from the first connection already exist, so instead of adding new ones,
                ' the flag makes OnCommandUpdateUI reload their faces, styles and help.
                _DoInitButtons = True

            End If
            SeEnvInfos = Nothing
        End If
    End Sub

#End Region

#Region "SolidEdge command event handler"
    ''' <summary>
    ''' Execute the specified command.
    ''' </summary>
    ''' <param name="CommandID">Specifies the ID of the command to execute.</param>
    Public Sub OnCommand(CommandID As Integer) Implements ISEAddInEventsEx.OnCommand
        If m_AddinTools.TestMode Then logger.Debug("OnCommand:  " & CommandID)
        ' Execute the specific command.
        Dim vDoc As Object = _application.ActiveDocument
        ' The command ID and the active document object are handed to CallToolCommand, which
        ' dispatches to the owning tool.
        CallToolCommand(CommandID, vDoc)
    End Sub


    Public Sub OnCommand1(CommandID As Integer) Implements ISEAddInEventsEx.OnCommand1
    End Sub


    ''' <summary>
    ''' Updates a command prior to display. The CommandFlags
    ''' and MenuItemText parameters contain the default values
    ''' passed to SolidEdge.Framework.AddIn.AddCommand.  The  
    ''' values can be modified, if desired.
    ''' The BitmapID should not be modified. Modifying these
    ''' parameters is an alternative to calling the
    ''' SolidEdgeCommandBarManager manual update methods.
    ''' </summary>
    ''' <param name="CommandID"></param>
    ''' <param name="nCmdFlags"></param>
    ''' <param name="MenuItemText"></param>
    ''' <param name="nIDBitmap"></param>
    Public Sub OnCommandUpdateUI(CommandID As Integer, ByRef nCmdFlags As Integer, ByRef MenuItemText As String, ByRef nIDBitmap As Integer) Implements ISEAddInEventsEx.OnCommandUpdateUI


        ' Get the active environment.
        Dim theEnvironment As SolidEdgeFramework_VALRETIA.Environment = _application.Environments.Item(_application.ActiveEnvironment)

        ' Each SE command ID of the active environment is searched in its command bars, and every
        ' button found gets the same face, style and help settings as in
        ' AddinOnConnectToEnvironment.
        If _DoInitButtons Then


            Dim cmdBtn2 As SolidEdgeFramework_VALRETIA.CommandBarButton = Nothing
            logger.Debug("OnCommandUpdateUI: Reset loading for buttons")
            ' If uninitalised find all commands that belong to this add in and initialise them
            Dim cmdBars As SolidEdgeFramework_VALRETIA.CommandBars = Nothing
            cmdBars = theEnvironment.CommandBars
            Dim SeEnvInfos As EnvironmentInfo = m_Environments.Item(theEnvironment.CATID)

            For idx As Integer = 0 To SeEnvInfos.CommandIds.Count - 1
                cmdBtn2 = cmdBars.FindControl(SeControlType.seControlTypeCommandBarButton, SeEnvInfos.SECommandIds(idx), Type.Missing, Type.Missing)
                If Not cmdBtn2 Is Nothing Then
                    ' Finding any one button counts as done; if none is found, the flag stays set
                    ' and the search repeats on the next update call.
                    _DoInitButtons = False
                    cmdBtn2.LoadFace(SeEnvInfos.CommandIcons(idx))
                    cmdBtn2.Style = SeEnvInfos.CommandStyles(idx)
                    If (m_UseHTMLHelp = False) Then
                        If (SeEnvInfos.CommandHelpFile(idx) = "") Then
                            cmdBtn2.HelpFile = m_ReleasenotesHelpFile
                            cmdBtn2.HelpContextId = SeEnvInfos.CommandIds(idx) \ 100 * 100
                        Else
                            cmdBtn2.HelpFile = SeEnvInfos.CommandHelpFile(idx)
                            cmdBtn2.HelpContextId = SeEnvInfos.CommandHelpIndex(idx)
                        End If
                    End If


                End If
            Next
            SeEnvInfos = Nothing

            ReleaseCOM(cmdBars)
            ReleaseCOM(cmdBtn2)
            ReleaseCOM(theEnvironment)
        End If


        ' Execute the specific command.
        nCmdFlags = UpdateToolCommand(CommandID)
        ' When a tool supplies update text, it replaces the menu text, and the flags become the
        ' fixed value 1024 instead of the UpdateToolCommand result, which is only logged.
        Dim txt As String = GetCommandUpdateText(CommandID)
        If Not String.IsNullOrEmpty(txt) Then
            logger.DebugFormat("Command active={0}, {1}={2}", (nCmdFlags <> 0), CommandID, txt)
            nCmdFlags = 1024
            MenuItemText = txt
        End If
    End Sub

    Public Sub OnCommandUpdateUI1(CommandID As Integer, ByRef CommandFlags As Integer, ByRef MenuItemText As String, ByRef BitmapID As Integer) Implements ISEAddInEventsEx.OnCommandUpdateUI1
    End Sub


    Public Sub OnCommandHelp(hFrameWindow As Integer, nHelpCmdID As Integer, nCmdID As Integer) Implements ISEAddInEventsEx.OnCommandHelp
        ' Shows the raw window handle and IDs in a message box.
        MsgBox("Command Help: Window: " & hFrameWindow & ", HelpID: " & nHelpCmdID & ", CommandID: " & nCmdID)
    End Sub

    Public Sub OnCommandHelp1(hFrameWnd As Integer, HelpCommandID As Integer, CommandID As Integer) Implements ISEAddInEventsEx.OnCommandHelp1
    End Sub

    ''' <summary>
    ''' Solid Edge's default URL stays unless GetHelpURL returns a non-empty one for this command.
    ''' </summary>
    Public Sub OnCommandOnLineHelp(HelpCmdID As Integer, CmdID As Integer, ByRef HelpURL As String) Implements ISEAddInEventsEx.OnCommandOnLineHelp
        Dim newURL As String = GetHelpURL(CmdID)
        If newURL <> "" Then
            HelpURL = newURL
        End If
    End Sub

#End Region

#Region "Helper methods"
    ''' <summary>
    ''' Shared by all instance methods and Nothing until InitLogging runs.
    ''' </summary>
    Private logger As ILog = Nothing

    ''' <summary>
    ''' An external SEToolsAddinLogConfig.xml next to the assembly is preferred. If configuring from
    ''' it leaves the repository unconfigured, or the file is absent, the embedded resource
    ''' namespace.log4netConfig.xml is used.
    ''' </summary>
    Private Sub InitLogging(ByVal configEmbeddedNamespace As String)
        Dim asm As Reflection.Assembly = Reflection.Assembly.GetExecutingAssembly
        Dim configFile As String = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(asm.Location), "SEToolsAddinLogConfig.xml")

        If System.IO.File.Exists(configFile) Then
            XmlConfigurator.Configure(New System.IO.FileInfo(configFile))
            If Not LogManager.GetRepository().Configured Then
                LoadEmbeddedConfig(configEmbeddedNamespace, "log4netConfig.xml", asm)
            End If
            logger = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)
            logger.Info("Start logging. Use log config from : " & configFile)
        Else
            LoadEmbeddedConfig(configEmbeddedNamespace, "log4netConfig.xml", asm)
            logger = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)
            logger.Info("Start logging. Use log config embedded")
        End If

    End Sub

    Private Sub ShowLicenseTimeLeft()
        ' Prefix for message keys, e.g. "VALRETIAToolsAddin.LicensePeriod".
        Const NLS As String = "VALRETIAToolsAddin"

        ' The message shows at most once per session for limited licenses, because the flag is set
        ' after the check even when nothing was shown. In Normal mode the flag is never set, but
        ' nothing is shown either.
        If (m_AddinTools.LicenseWarningShown = False) Then
            Select Case m_AddinTools.ToolLicenseMode
                Case VALRETIATools_Licenses.ELicenseForm.Normal
                    ' Nothing to do
                Case VALRETIATools_Licenses.ELicenseForm.LicenseTimeLimited, VALRETIATools_Licenses.ELicenseForm.LicenseCountLimited
                    ' For example, with a threshold of 14, 0 or fewer days shows the expiry
                    ' message, 10 days shows the warning, and 20 days shows nothing.
                    If m_AddinTools.LicenseDaysLeft <= 0 Then
                        MsgBox(m_AddinTools.GetNlsWithDefault(m_NLS, NLS & ".LicensePeriod", "License period expired"), vbExclamation, My.Application.Info.ProductName)
                    ElseIf (m_AddinTools.LicenseDaysLeft <= m_AddinTools.LicenseWarnThreshold) Then
                        ' The extra arguments are the days left and the license count, in the same
                        ' order as the \(0) and \(1) placeholders of the default text.
                        MsgBox(m_AddinTools.GetNlsWithDefault(m_NLS, NLS & ".LicensePeriodDaysLeft", "License period will end in \(0) days!\nLicense count = \(1)", m_AddinTools.LicenseDaysLeft.ToString(), m_AddinTools.LicenseCount.ToString()), vbExclamation, My.Application.Info.ProductName)
                    End If
                    m_AddinTools.LicenseWarningShown = True
                Case Else
                    ' Other license modes warn only when some tool needs a license, and the error
                    ' text is passed along with the message key.
                    If m_AddinTools.NeedsAnyLicense Then
                        MsgBox(m_AddinTools.GetNlsWithDefault(m_NLS, NLS & ".LicenseInvalid", "Invalid License", m_AddinTools.LicenseErrorText), vbExclamation, My.Application.Info.ProductName)
                        m_AddinTools.LicenseWarningShown = True
                    End If
            End Select
        End If
    End Sub

    Private Sub ShowNewVersionMessage()

        ' After one check, whether it found a new version or the check was hidden, the flag blocks
        ' further checks. With no setup version, the flag stays clear and the error is logged on
        ' each activation.
        If (_VersionUpdateShown = False) Then

            If (Not m_AddinTools.SetupVersion Is Nothing) Then


                If (m_AddinTools.HideNewVersionMessage = False) Then
                    Dim NewVersion As String = ""
                    Dim NewSeVersion As String = ""

                    ' NewVersion and NewSeVersion are passed ByRef and receive the available
                    ' versions when the check succeeds.
                    If (InternetHelper.NewVersionAvailable(m_AddinTools.SetupVersion, m_AddinTools.SEVersion, NewVersion, NewSeVersion)) Then
                        logger.InfoFormat("New version is available: Tools={0}, Solid Edge={1}", NewVersion, NewSeVersion)
                        _VersionUpdateShown = True
                        Dim vDialog As VersionDialog = New VersionDialog()
                        vDialog.NewSeVersion = NewSeVersion
                        vDialog.NewVersion = NewVersion
                        vDialog.ShowDialog()
                    Else
                        logger.Info("No new versions found")
                    End If
                Else
                    logger.Info("Version info message is hidden, no test for version on Northwind web site!")


                End If
                _VersionUpdateShown = True
                Return
            Else
                logger.Error("No Setup Version found")

            End If
        End If

    End Sub

    Private Sub LoadEmbeddedConfig(ByVal assemblyNamespace As String, ByVal configFileName As String, ByVal asm As Reflection.Assembly)
        ' The resource name is the namespace, a dot and the file name; for example, namespace Ns
        ' gives Ns.log4netConfig.xml.
        Dim strm As System.IO.Stream = asm.GetManifestResourceStream(assemblyNamespace & "." & configFileName)
        XmlConfigurator.Configure(strm)
        strm.Close()

    End Sub

    Private Sub ReleaseCOM(ByVal ThisObject As Object)
        If Not ThisObject Is Nothing Then
            ' Decrements the runtime callable wrapper's reference count so Solid Edge can free the
            ' object; Nothing is ignored.
            System.Runtime.InteropServices.Marshal.ReleaseComObject(ThisObject)
        End If
    End Sub

    Private LicTimer As Timers.Timer

    Private Sub StartHeartBeat()
        ' 10000 milliseconds, so Elapsed is raised every 10 seconds once enabled.
        LicTimer = New Timers.Timer(10000)
        LicTimer.Enabled = True
        AddHandler LicTimer.Elapsed, AddressOf OnTimedEvent
    End Sub

    Private Shared Sub OnTimedEvent(source As Object, e As Timers.ElapsedEventArgs)
    End Sub

    ''' <summary>
    ''' The source must implement IConnectionPointContainer, or the CType throws. Advise returns the
    ''' cookie that is stored for UnhookAllEvents. Hooking the same connection point twice makes
    ''' Dictionary.Add throw for the duplicate key.
    ''' </summary>
    Private Sub HookEvents(eventSource As Object, eventGuid As Guid)
        Dim cpc As IConnectionPointContainer = Nothing
        Dim cp As IConnectionPoint = Nothing
        Dim cookie As Integer = 0

        ' Get the connection point containter.
        cpc = CType(eventSource, IConnectionPointContainer)

        ' Get the connection point for the specified event interface.
        cpc.FindConnectionPoint(eventGuid, cp)

        If Not cp Is Nothing Then
            ' Call Advise to wire up each event handler within this class.
            cp.Advise(Me, cookie)

            ' Add connection point to dictionary.
            _connectionPointDictionary.Add(cp, cookie)
        End If

    End Sub

    ''' <summary>
    ''' Every connection point is unadvised with its own cookie, and then the dictionary is cleared,
    ''' so a second call does nothing.
    ''' </summary>
    Private Sub UnhookAllEvents()
        Dim e As Dictionary(Of IConnectionPoint, Integer).Enumerator = _connectionPointDictionary.GetEnumerator()

        While e.MoveNext()
            e.Current.Key.Unadvise(e.Current.Value)
        End While

        _connectionPointDictionary.Clear()
    End Sub

    ''' <summary>
    ''' This function is called by the Component Category Manager while
    ''' registering the object.
    ''' </summary>
    ''' <param name="t">Specifies the type that is being registered.</param>
    <ComRegisterFunction()>
    Public Shared Sub RegisterFunction(t As Type)
        ' Runs during COM registration. It writes AutoConnect, localized names and descriptions,
        ' the add-in category, one Environment Categories subkey per environment, and
        ' release-notes help paths under HKCR\CLSID\{GUID}. Errors inside the Try are swallowed,
        ' and the Finally closes the open keys.
        Dim rkHKCR As RegistryKey = Nothing
        Dim rkSummary As RegistryKey = Nothing
        Dim ti As AssemblyTitleAttribute
        Dim di As AssemblyDescriptionAttribute
        Dim mySE_Envs As EnvironmentInfos = Nothing
        Dim ReleaseNotesHelpEN As String = ""
        Dim ReleaseNotesHelpDE As String = ""
        Dim strAssemblyDir As String = ""

        ' Called before the Try, so an exception from it is not swallowed and aborts registration.
        Call GetMyEnvironments(mySE_Envs)

        Try

            ' Create Solid Edge Addin CLSID
            rkHKCR = Registry.ClassesRoot.CreateSubKey("CLSID\{" + t.GUID.ToString() + "}")
            rkHKCR.SetValue("AutoConnect", 1)

            ' Set Name of Addin
            If (t.Assembly.IsDefined(GetType(AssemblyTitleAttribute), True)) Then
                ti = CType(System.Attribute.GetCustomAttribute(t.Assembly, GetType(AssemblyTitleAttribute)), AssemblyTitleAttribute)
                rkHKCR.SetValue("409", ti.Title) ' English
                rkHKCR.SetValue("407", ti.Title) ' German

            End If

            ' Set Description of Addin
            If (t.Assembly.IsDefined(GetType(AssemblyDescriptionAttribute), True)) Then
                di = CType(System.Attribute.GetCustomAttribute(t.Assembly, GetType(AssemblyDescriptionAttribute)), AssemblyDescriptionAttribute)
                rkSummary = rkHKCR.CreateSubKey("Summary")
                ' Set Default
                rkSummary.SetValue("", "description of this Solid Edge AddIn")

                rkSummary.SetValue("409", di.Description) ' English
                rkSummary.SetValue("407", di.Description) ' German

                rkSummary.Close()
            End If

            ' Addin Category Support (AddIn)
            rkHKCR.CreateSubKey("Implemented Categories\{26B1D2D1-2B03-11d2-B589-080036E8B802}")

            ' Each environment ID becomes a subkey, which tells Solid Edge in which environments
            ' to load the add-in.
            For i As Integer = 0 To mySE_Envs.Count - 1
                Console.WriteLine("Register for environment " & mySE_Envs.Values(i).ID & "(" & mySE_Envs.Values(i).Name & ")")
                rkHKCR.CreateSubKey("Environment Categories\" & mySE_Envs.Values(i).ID)
            Next

            strAssemblyDir = System.IO.Path.GetDirectoryName(t.Assembly.Location)
            Console.WriteLine("Assembly location " & strAssemblyDir)


            ' When no setup version is installed, this is Nothing; the ToString call below then
            ' throws, the empty Catch ends registration, and no help key is written.
            Dim mySE_Setup_Version As Version = GetSetupVersion()

            Console.WriteLine("Northwind SE Tools Setup Version : " & mySE_Setup_Version.ToString())

            ReleaseNotesHelpEN = GetReleaseNotesHelp(IO.Path.Combine(System.IO.Path.GetDirectoryName(t.Assembly.Location), "Docs"), mySE_Setup_Version, "en")

            ReleaseNotesHelpDE = GetReleaseNotesHelp(IO.Path.Combine(System.IO.Path.GetDirectoryName(t.Assembly.Location), "Docs"), mySE_Setup_Version, "de")

            Console.WriteLine("EN: " & ReleaseNotesHelpEN)
            Console.WriteLine("DE: " & ReleaseNotesHelpDE)


            ' The Help key is written when at least one language has release notes; a missing
            ' language is stored as an empty string.
            If ((ReleaseNotesHelpEN <> "") Or (ReleaseNotesHelpDE <> "")) Then
                Dim rkHelp As RegistryKey = rkHKCR.CreateSubKey("Help")
                rkHelp.SetValue("409", ReleaseNotesHelpEN) ' English
                rkHelp.SetValue("407", ReleaseNotesHelpDE) ' German
                rkHelp.Close()
            End If

        Catch ex As Exception
        Finally
            If (rkSummary IsNot Nothing) Then
                rkSummary.Close()
            End If
            If (rkHKCR IsNot Nothing) Then
                rkHKCR.Close()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Reads DisplayVersion from the uninstall entry in HKLM. A missing key, an empty value or an
    ''' unparsable string all give Nothing; for example, "3.2.1" gives version 3.2.1.
    ''' </summary>
    Private Shared Function GetSetupVersion() As System.Version

        Dim mySE_Setup_Version_String As String = ""
        Dim mySE_Setup_Version As System.Version

        Try
            mySE_Setup_Version_String = Registry.GetValue("HKEY_LOCAL_MACHINE\Software\Microsoft\Windows\CurrentVersion\Uninstall\VALRETIA_SE Tools", "DisplayVersion", "").ToString

            If Not mySE_Setup_Version_String = "" Then
                mySE_Setup_Version = New Version(mySE_Setup_Version_String)
            Else
                mySE_Setup_Version = Nothing
            End If

        Catch ex As Exception
            mySE_Setup_Version = Nothing
        End Try

        Return mySE_Setup_Version

    End Function

    ''' <summary>
    ''' This function is called by the Component Category Manager while
    ''' unregistering the object.
    ''' </summary>
    ''' <param name="t">Specifies the type that is being unregistered.</param>
    <ComUnregisterFunction()>
    Public Shared Sub UnregisterFunction(t As Type)

        Try
            ' Removes the whole CLSID tree written by RegisterFunction; an error, such as the key
            ' already being gone, is ignored.
            Registry.ClassesRoot.DeleteSubKeyTree("CLSID\{" + t.GUID.ToString() + "}")
        Catch ex As Exception
        End Try


    End Sub

#End Region

End Class
