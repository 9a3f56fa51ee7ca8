Friend Module ToolBase

#Region "Constants with global values for project"
    'Constant values independet of settings
    Public Const MY_SE_VERSION As Integer = 224
    ''' <summary>
    ''' Must match MY_SE_VERSION and the version in PRIVATE_REG_SUB_PATH.
    ''' </summary>
    Public Const MY_SE_VERSION_STR As String = "224"
    Public Const MY_TOOL_INDEX As Integer = 12
    ''' <summary>
    ''' Same text as MY_NAME in MyProgramOptions; also the last part of RegistryPath.
    ''' </summary>
    Public Const MY_SHORT_NAME As String = "ExpERP"
    Public Const MY_NAME As String = "Export ERP"
    Public Const MY_DESC As String = "Exports metadata to files for ERP import"
    Public Const MY_TOOL_UID As String = "{74DE1C5B-B42A-4EB0-81FE-496BB8003600}"
    ' Properties of global configuration
    Friend Const GLOBAL_PREF_CLASS_CAT As String = "VALRETIAToolGlobalPreferences"

    'Localization text source specified
    'English is default language
    Public Const MY_TOOL_DEFAULT_LANGUAGE As String = "en-US"
    ''' <summary>
    ''' Equals the number of ECommandId members.
    ''' </summary>
    Public Const MY_TOOL_COMMAND_COUNT As Integer = 1
    Public Const MY_TOOL_NEEDS_GLOBAL_PREFS As Boolean = True

    'Registry entries for windows regsitry
    Private Const PRIVATE_REG_SUB_PATH As String = "Software\VALRETIA\SE Tools\Version 224\Tools"
    ' Properties of save/restore values in private location
    Private Const PRIVATE_CONFIG_FILE_SUB_PATH As String = "VALRETIA\VALRETIA_Tools"

#End Region

#Region "Commands Enums"
    Public Enum ECommandId
        ExpToFiles
    End Enum

#End Region


#Region "Public Tool Helper Methods"


    ''' <summary>
    ''' Every DummyLogging method is empty, so calls through g_logging write nothing; logging
    ''' happens through log4net.
    ''' </summary>
    Friend g_logging As New DummyLogging

    Friend Class DummyLogging
        Friend LoggingModule As String

        Friend Sub IndentLog()

        End Sub
        Friend Sub UnindentLog()

        End Sub
        Friend Sub WriteLog(msg As String)

        End Sub
        Friend Sub WriteLog(m As String, l As Integer, msg As String)

        End Sub
        Friend Sub WriteLog(l As Integer, msg As String)

        End Sub

    End Class
#End Region


#Region "Public Helper Methodes for SE Environment and Strings"

    ''' <summary>
    ''' SEMP Versionsnummer ermitteln
    ''' </summary>
    ''' <param name="Appl"></param>
    ''' <returns>SEMP Versionsnummer</returns>
    Friend Function GetSEMPVersion(ByVal Appl As SolidEdgeFramework_VALRETIA.Application) As Integer
        Dim ZVersion As String
        Dim znParts() As String


        ZVersion = Appl.Version
        znParts = ZVersion.Split("."c)
        'z.B. "108.0.2.11" bedeutet Version 108, SP2,
        If znParts.Length >= 3 Then
            Try
                Return CInt(znParts(2))
            Catch ex As Exception
                Return -1
            End Try
        Else
            Return -1
        End If

    End Function

    ''' <summary>
    ''' Show a text in the status bar of SE Application
    ''' </summary>
    ''' <param name="SEAppl">SE Application</param>
    ''' <param name="text">status msg text</param>
    Friend Sub SetStatusBar(ByRef SEAppl As SolidEdgeFramework_VALRETIA.Application, ByVal text As String)
        ' Failures are swallowed so a status text never interrupts a command.
        Try
            SEAppl.StatusBar = text
        Catch ex As Exception
            'do not inform on fail
        End Try
    End Sub

    ''' <summary>
    ''' get the text from the SE status bar
    ''' </summary>
    ''' <param name="SEAppl">SE Application</param>
    ''' <returns>Text in Statusbar</returns>
    Friend Function GetStatusBar(ByRef SEAppl As SolidEdgeFramework_VALRETIA.Application) As String

        Dim result As String = ""
        ' Returns "" when the status bar cannot be read.
        Try
            result = SEAppl.StatusBar
        Catch ex As Exception
            'do not inform on fail.
        End Try
        GetStatusBar = result

    End Function

    ''' <summary>
    '''Returns the path containing language directory with satellite dlls
    ''' </summary>
    ''' <param name="Startpath">The local folder from which we start</param>
    Friend Function GetLanguageSource(ByVal Startpath As String) As String
        Dim startDirectory As System.IO.DirectoryInfo
        Dim zLanguagePath As String

        ' Case-insensitive match on the last folder name. "...\App\Tools" gives
        ' "...\App\Languages"; "...\App\Bin" gives "...\App\Bin\Languages".
        startDirectory = New System.IO.DirectoryInfo(Startpath)
        If startDirectory.Name.ToLower = "tools" Then
            zLanguagePath = startDirectory.Parent.FullName
        Else
            zLanguagePath = startDirectory.FullName
        End If
        zLanguagePath &= "\Languages"

        startDirectory = Nothing

        Return zLanguagePath
    End Function

    Friend Function RegistryPath() As String
        ' Gives "VALRETIA\SE Tools\Version 224\Tools\ExpERP", without the "Software\" prefix of
        ' PRIVATE_REG_SUB_PATH.
        Return "VALRETIA\SE Tools\Version " & MY_SE_VERSION & "\Tools\" & MY_SHORT_NAME
    End Function

    ''' <summary>
    ''' Return the COM entry (type) of a generic SE COM object
    ''' </summary>
    Friend Function GetSEObjectCOMType(ByRef SEObject As Object) As Integer
        ' 0 means unknown: Nothing, an object without a readable Type property, or a failing call
        ' all end here.
        Dim result As Integer = 0
        Try
            result = SEObject.GetType().InvokeMember(("Type"), Reflection.BindingFlags.GetProperty, Nothing, SEObject, Nothing)
        Catch
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Try to release a SEObject
    ''' COMException can happen when the object is no longer valid
    ''' </summary>
    ''' <param name="this">the object to release</param>
    Friend Sub ReleaseCOM(ByVal this As Object)
        If Not this Is Nothing AndAlso System.Runtime.InteropServices.Marshal.IsComObject(this) Then
            ' Exceptions from ReleaseComObject are not caught here; a non-COM object makes it
            ' throw ArgumentException.
            System.Runtime.InteropServices.Marshal.ReleaseComObject(this)
            this = Nothing
        End If
    End Sub


#End Region

End Module
