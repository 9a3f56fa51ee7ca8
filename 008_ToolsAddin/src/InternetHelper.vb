' Checks over the network whether a web resource can be fetched and whether newer versions are
' published, by downloading into fixed file names in the user's temp folder. NewVersionAvailable
' picks a major version and has DownloadVersionFile fetch the matching version list. It then
' parses the "key:value" lines and lets GetNewerVersion compare each value with the running
' version. Results come back as a Boolean plus two ByRef strings, where "?" means that version was
' never checked and an empty string means it was checked and nothing newer was found.
#Region "Imports"

Imports System.IO
Imports log4net

#End Region

Class InternetHelper

#Region "Private Constants"

    ''' <summary>
    ''' Format pattern whose {0} is replaced by the major version number; used only when the
    ''' configured VersionListURL is empty.
    ''' </summary>
    Private Const VALRETIA_URL_PBUTOOLS = "https://www.cadtools.example/tools/SETOOLS{0}.txt"

#End Region

    ''' <summary>
    ''' Shared by all calls; created lazily in URLExists and reassigned on each DownloadVersionFile
    ''' call.
    ''' </summary>
    Private Shared logger As ILog = Nothing

#Region "Erzeugung dieser Klasse verhindern"

    Public Sub New()

    End Sub

#End Region

#Region "Internet helper"
    ''' <summary>
    ''' Treats a resource as existing when downloading it into the temp folder succeeds; without a
    ''' network, or if the old temp file cannot be removed, it returns False without trying, and a
    ''' downloaded file is left in place.
    ''' </summary>
    Friend Shared Function URLExists(HelpURL As String) As Boolean
        If logger Is Nothing Then
            logger = LogManager.GetLogger(GetType(InternetHelper))
        End If
        If My.Computer.Network.IsAvailable Then
            'Dateiname für HTML/PDF Datei bestimmen
            Dim tmpFilename As String = My.Computer.FileSystem.SpecialDirectories.Temp & "\testhelp.tmp"
            Try
                'Vorhandene Textdatei löschen, dann reinigen wir vorher mal c:\temp 
                If My.Computer.FileSystem.FileExists(tmpFilename) Then
                    File.Delete(tmpFilename)
                End If
            Catch ex As Exception
                ' An empty name marks that the stale file could not be removed, which skips the
                ' download below.
                tmpFilename = ""
            End Try
            If tmpFilename <> "" Then
                Dim myWebClient As New Net.WebClient
                ' ServicePointManager settings are process-wide, so they also apply to later web
                ' requests elsewhere in the same process.
                Net.ServicePointManager.Expect100Continue = True
                Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls11 Or Net.SecurityProtocolType.Tls12

                'Download docu from url
                Try

                    myWebClient.DownloadFile(HelpURL, tmpFilename)
                Catch ex As Exception
                    ' A failed download is only logged; the missing file then produces False
                    ' below.
                    logger.Warn(ex.Message)
                End Try

                If File.Exists(tmpFilename) Then
                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If
        End If
        Return False
    End Function

    Friend Shared Function NewVersionAvailable(ThisToolsVersion As Version, ThisSolidEdgeVersion As Version, ByRef NewToolsVersionString As String, ByRef NewSolidEdgeMPString As String) As Boolean
        Dim AnyNewVersionAvailable As Boolean = False
        Dim VersionFile As String
        Dim VersionBase As Integer = 0
        ' "?" survives only if no matching line is processed for that version, and VersionDialog
        ' reads it as not checked.
        NewToolsVersionString = "?"
        NewSolidEdgeMPString = "?"
        'First evaluate the Major Version
        If ThisToolsVersion.Major > 0 Then
            VersionBase = ThisToolsVersion.Major
        End If
        If VersionBase = 0 And ThisSolidEdgeVersion.Major > 0 Then
            VersionBase = ThisSolidEdgeVersion.Major
        End If
        If VersionBase <= 0 Then
            Return AnyNewVersionAvailable
        End If
        VersionFile = DownloadVersionFile(VersionBase)
        If String.IsNullOrEmpty(VersionFile) Then
            Return AnyNewVersionAvailable
        End If
        Dim VersionInfoLines() As String = System.IO.File.ReadAllLines(VersionFile)
        Dim NewValretiaToolsVersion As Version
        Dim NewSECVersion As Version
        Dim FoundEntry() As String = Nothing
        For Each VersionInfoLine As String In VersionInfoLines
            ' Lines starting with ";" are skipped; keys match by case-insensitive prefix and only
            ' the text between the first and any second colon is used as value.
            If Not VersionInfoLine.StartsWith(";") Then
                FoundEntry = VersionInfoLine.Split(":"c)
                If FoundEntry IsNot Nothing AndAlso FoundEntry.Count > 1 Then
                    If FoundEntry(0).ToLower.StartsWith("version") Then
                        If ThisToolsVersion.Major > 0 Then
                            NewToolsVersionString = ""
                            NewValretiaToolsVersion = GetNewerVersion(ThisToolsVersion, FoundEntry(1))
                            If NewValretiaToolsVersion.Major > 0 Then
                                NewToolsVersionString = NewValretiaToolsVersion.ToString
                                AnyNewVersionAvailable = True
                            End If
                        End If
                    ElseIf FoundEntry(0).ToLower.StartsWith("solidedge") Then
                        If ThisSolidEdgeVersion.Major > 0 Then
                            NewSolidEdgeMPString = ""
                            NewSECVersion = GetNewerVersion(ThisSolidEdgeVersion, FoundEntry(1))
                            If ThisSolidEdgeVersion.Major > 0 And NewSECVersion.Major > 0 And NewSECVersion.Build > 0 Then
                                NewSolidEdgeMPString = "Update " & NewSECVersion.Build.ToString
                                AnyNewVersionAvailable = True
                            End If
                        End If
                    End If
                End If
            End If
        Next

        ' The list is removed once parsed; the next download also deletes any leftover before
        ' writing.
        File.Delete(VersionFile)
        Return AnyNewVersionAvailable
    End Function

    ''' <summary>
    ''' Returns the path of the downloaded list, or an empty string when there is no network, the
    ''' major is not positive or the download throws; callers test with IsNullOrEmpty.
    ''' </summary>
    Private Shared Function DownloadVersionFile(Major As Integer) As String
        logger = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)
        If Not My.Computer.Network.IsAvailable Then
            logger.Warn("No Network connection!")
            Return ""
        End If
        If Major <= 0 Then
            Return ""
        End If
        ' A configured VersionListURL takes precedence and needs a {0} placeholder for the major
        ' to be inserted, otherwise it is used unchanged.
        Dim vUrl = String.Format(If(Commands.m_AddinTools.VersionListURL <> "", Commands.m_AddinTools.VersionListURL, VALRETIA_URL_PBUTOOLS), Major)
        Dim tmpFilename As String = My.Computer.FileSystem.SpecialDirectories.Temp & "\valretiaVers.txt"
        Try
            'Vorhandene Textdatei löschen, dann reinigen wir vorher mal c:\temp 
            If My.Computer.FileSystem.FileExists(tmpFilename) Then
                File.Delete(tmpFilename)
            End If
        Catch ex As Exception

        End Try
        Dim myWebClient As New Net.WebClient
        Net.ServicePointManager.Expect100Continue = True
        Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls11 Or Net.SecurityProtocolType.Tls12

        'Download version info from url
        Try
            logger.InfoFormat("Download version info file for {0}", Major)
            myWebClient.DownloadFile(vUrl, tmpFilename)
        Catch ex As Exception
            logger.Warn(ex.Message)
            Return ""
        End Try

        If My.Computer.FileSystem.FileExists(tmpFilename) Then
            Return tmpFilename
        Else
            logger.Error("Download failed")
            Return ""
        End If

    End Function
    ''' <summary>
    ''' Returns the parsed value only when it is strictly greater than CurrentVersion; otherwise,
    ''' for unparsable text or a non-positive current major, it returns an empty Version whose Major
    ''' 0 callers read as nothing newer.
    ''' </summary>
    Private Shared Function GetNewerVersion(CurrentVersion As Version, NewVersion As String) As Version
        Dim NewReadVersion As Version = Nothing
        If CurrentVersion.Major <= 0 Then
            Return New Version
        End If
        Version.TryParse(NewVersion, NewReadVersion)
        If NewReadVersion Is Nothing Then
            Return New Version
        End If
        If CurrentVersion.CompareTo(NewReadVersion) < 0 Then
            Return NewReadVersion
        End If
        Return New Version
    End Function
#End Region

End Class
