' Loads and holds the tool's settings: a per-user private options object kept under the roaming
' application data folder, and two global option sets (output and transfer) read from an
' ExpERP.xml file in the folder given to the constructor. Both constructors set the global path
' and then call InitProfiles. InitProfiles registers the option objects with one shared
' ProgramOptions instance, initializes them, and records whether the global file was found, loaded
' and accepted by ValidateGlobalOptions. Callers read HasGlobalPrefs and GlobalPrefsError instead
' of catching exceptions, and call ReadMyUserChanges and SaveMyUserChanges around a command's run.
' Messages come from the NLS object when one was given, otherwise from built-in English defaults.
Imports log4net
Imports VALRETIA.Framework
Imports VALRETIA.Framework.Config

Friend Class MyProgramOptions

#Region "My class Variables"
    ''' <summary>
    ''' Every property and method here works through this single ProgramOptions instance;
    ''' InitProfiles sets its option types, paths and registered option objects.
    ''' </summary>
    Private _Options As New Framework.Config.ProgramOptions(MY_NAME)
    Private logger As ILog = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    ''' <summary>
    ''' Stays Nothing with the one-argument constructor, which makes LocalText fall back to its
    ''' default texts.
    ''' </summary>
    Private _Localization As Framework.Text.NLS
    Private _PrivateConfig As ToolPrivateProperties
    Private _GlobalOutputConfig As OutputOptions
    Private _GlobalTransferConfig As TransferOptions
    ''' <summary>
    ''' Starts False and becomes True only when InitProfiles loads the global file and
    ''' ValidateGlobalOptions accepts it.
    ''' </summary>
    Private _GlobalPrefFound As Boolean = False
    ''' <summary>
    ''' Holds the last reason why the global preferences are unusable; it stays empty while no
    ''' problem has been recorded.
    ''' </summary>
    Private _GlobalPrefsError As String = ""
    Private _GlobalPath As String

    Private Const MY_NAME As String = "ExpERP"
    Friend Const GLOBAL_CONFIG_FILE_NAME As String = "ExpERP.xml"
    Private Const PRIVATE_CONFIG_FILE_SUB_PATH As String = "VALRETIA\VALRETIA_Tools"
    Private Const PRIVATE_CONFIG_FILE_NAME As String = "ExpERP.xml"
#End Region

#Region "My Class Constructors"
    Public Sub New(ByVal GPath As String)
        GlobalPath = GPath
        InitProfiles()
    End Sub
    ''' <summary>
    ''' The NLS object must be set before InitProfiles runs, because the error texts from loading
    ''' and validation are built during that call.
    ''' </summary>
    Public Sub New(ByVal GPath As String, ByVal Loc As Framework.Text.NLS)
        _Localization = Loc
        GlobalPath = GPath
        InitProfiles()
    End Sub
#End Region

#Region "My class Methodes - SetterGetter"

    Friend Property GlobalPath As String
        Get
            Return _GlobalPath
        End Get
        Set(value As String)
            _GlobalPath = value
        End Set
    End Property

    Friend ReadOnly Property PrivateConfig As ToolPrivateProperties
        Get
            Return _PrivateConfig
        End Get
    End Property

    Friend ReadOnly Property PrefsOutput As OutputOptions
        Get
            Return _GlobalOutputConfig
        End Get
    End Property

    Friend ReadOnly Property PrefsTransfer As TransferOptions
        Get
            Return _GlobalTransferConfig
        End Get
    End Property

    Friend ReadOnly Property HasGlobalPrefs As Boolean
        Get
            Return _GlobalPrefFound
        End Get
    End Property

    Friend ReadOnly Property GlobalPrefsError As String
        Get
            Return _GlobalPrefsError
        End Get
    End Property

    Friend ReadOnly Property GlobalPrefsFilename As String
        Get
            Return _Options.GlobalFileName
        End Get
    End Property

    Friend ReadOnly Property PrivatePrefsFilename As String
        Get
            Return _Options.PrivateFileName
        End Get
    End Property

    ''' <summary>
    ''' Reads the user's private changes. If the private part still did not come out initialized,
    ''' the private file is deleted, the private options are initialized again and the changes are
    ''' read once more.
    ''' </summary>
    Public Sub ReadMyUserChanges()
        _Options.ReadUserChanges()
        If Not _Options.PrivateInitialized Then
            System.IO.File.Delete(_Options.PrivateFileName)
            _Options.InitializePrivate()
            _Options.ReadUserChanges()
        End If
    End Sub

    Public Sub SaveMyUserChanges()
        _Options.SaveUserChanges()
    End Sub

    ''' <summary>
    ''' Runs InitProfiles again only when the global preferences were already valid; otherwise it
    ''' returns False without rereading, so a file that was missing or invalid at startup is not
    ''' picked up here. The result reports only whether initialization succeeded; the validation
    ''' outcome is in HasGlobalPrefs.
    ''' </summary>
    Public Function RereadGlobal() As Boolean
        Dim ReadOk As Boolean = False
        If Me.HasGlobalPrefs Then
            InitProfiles()
            ReadOk = _Options.GlobalInitialized
        End If

        Return ReadOk
    End Function

#End Region

#Region "My class Methodes"


    Private Sub InitProfiles()

        _Options.GlobalOptType = Framework.Config.ProgramOptions.OptTypeGlobal.Global_ToolOptions
        _Options.PrivateOptType = Framework.Config.ProgramOptions.OptTypePrivate.Private_ToolProperties

        ' The private options are set up on every call, whether or not a global path exists, so
        ' user settings work even without global preferences.
        _PrivateConfig = New ToolPrivateProperties()
        ' Resolves under the user's roaming application data folder, for example
        ' ...\Roaming\VALRETIA\VALRETIA_Tools.
        _Options.PrivatePath = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\" & PRIVATE_CONFIG_FILE_SUB_PATH
        _Options.AddPrivateOption(_PrivateConfig)
        _Options.InitializePrivate()

        ' With an empty global path nothing global is loaded and the error text is left unchanged,
        ' so HasGlobalPrefs stays False on a first run.
        If GlobalPath <> "" Then
            ' For example, a GlobalPath of C:\Config gives C:\Config\ExpERP.xml.
            _Options.GlobalFileName = GlobalPath & "\" & GLOBAL_CONFIG_FILE_NAME
            If System.IO.File.Exists(_Options.GlobalFileName) Then
                Try

                    ' Both option objects are created and registered before InitializeGlobal is
                    ' called; PrefsOutput and PrefsTransfer return these same instances.
                    _GlobalOutputConfig = New OutputOptions  'New Gui options
                    _GlobalTransferConfig = New TransferOptions   'New Prefnce options
                    _Options.AddGlobalOption(_GlobalOutputConfig)
                    _Options.AddGlobalOption(_GlobalTransferConfig)
                    _Options.InitializeGlobal(False) 'false means no output warning

                    ' The initialization error text is kept even on success. Validation runs only
                    ' after a successful initialization, and it may replace that text and turn the
                    ' found flag back to False.
                    _GlobalPrefsError = _Options.GlobalError
                    _GlobalPrefFound = _Options.GlobalInitialized
                    If _GlobalPrefFound Then
                        _GlobalPrefFound = ValidateGlobalOptions()
                    End If

                Catch ex As Exception
                    ' Any exception while loading is reported through the error text and logged as
                    ' fatal; the found flag is not changed here.
                    _GlobalPrefsError = LocalText("Preferences.DataError", "Error in data: {0}", ex.Message)
                    logger.Fatal(_GlobalPrefsError)
                End Try
            Else
                _GlobalPrefsError = LocalText("Preferences.NoPreferenceFile", "Preferences not found")
            End If

        End If
    End Sub

    ''' <summary>
    ''' Validate current instance of AppSettings
    ''' </summary>
    Private Function ValidateGlobalOptions() As Boolean

        ' The checks run in a fixed order and stop at the first failure, so the error text names
        ' only the first problem. The target folder must exist and at least one element field is
        ' needed. Structure fields are needed whenever a general output mode is set. With node
        ' output off, a general output mode must be set and the BOM mode must not be OneFile.
        If Not System.IO.Directory.Exists(_GlobalOutputConfig.TargetPath) Then
            _GlobalPrefsError = LocalText("Preferences.TargetPathNotFound", "Target Path not found: {0}", _GlobalOutputConfig.TargetPath)
            Return False
        ElseIf _GlobalTransferConfig.ElementFields.Count = 0 Then
            _GlobalPrefsError = LocalText("Preferences.NoElementFields", "No Element fields defined ")
            Return False
        ElseIf _GlobalOutputConfig.OutputGeneralMode <> Framework.Interfaces.ITransferOutputOptions.EOutputMode.ModeNone AndAlso _GlobalTransferConfig.StructureFields.Count = 0 Then
            _GlobalPrefsError = LocalText("Preferences.NoSructureFields", "No Structure fields defined ")
            Return False
        ElseIf _GlobalOutputConfig.DoNodeOutput = False Then
            If _GlobalOutputConfig.OutputGeneralMode = Framework.Interfaces.ITransferOutputOptions.EOutputMode.ModeNone Then
                _GlobalPrefsError = LocalText("Preferences.NoOutput", "No Node and no BOM output will generate nothing!")
                Return False
            ElseIf _GlobalOutputConfig.OutputBomMode = Framework.Interfaces.ITransferOutputOptions.EOutputBomMode.OneFile Then
                _GlobalPrefsError = LocalText("Preferences.OptionCombinationNotAllowed", "Not allowed options: {0}", String.Format("OutputBomMode={0} and DoNodeOutput={1}", _GlobalOutputConfig.OutputBomMode, _GlobalOutputConfig.DoNodeOutput))
                Return False
            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' Note: When used within Commands then Localization is available.
    ''' When we have a call outside of commands then we need to return a default text..
    ''' </summary>
    Private Function LocalText(ByVal MsgKey As String, ByVal DefaultText As String) As String

        ' With localization the key is looked up and DefaultText is ignored; without it the
        ' English default is returned unchanged.
        If Not _Localization Is Nothing Then
            Return _Localization.GetNLString(MsgKey)
        Else
            Return DefaultText
        End If
    End Function

    ''' <summary>
    ''' Works like the two-argument overload but fills {0} with ExText1; without localization,
    ''' ("Target Path not found: {0}", "D:\Out") gives "Target Path not found: D:\Out".
    ''' </summary>
    Private Function LocalText(ByVal MsgKey As String, ByVal DefaultText As String, ByVal ExText1 As String) As String

        If Not _Localization Is Nothing Then
            Return _Localization.GetNLString(MsgKey, ExText1)
        Else
            Return String.Format(DefaultText, ExText1)
        End If
    End Function


#End Region

End Class
