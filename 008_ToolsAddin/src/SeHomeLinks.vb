' Reads and writes the Solid Edge startup page links stored for the current user in the registry,
' under the per-version key built by getRegistryPath. AddVALRETIAUserLink ensures that the
' StartupPage\CurrentLinks key exists, then adds one named link to the home URL if no value of
' that name is present. getUserLinks opens the same key read-only and enumerates its value names.
Imports Microsoft.Win32
Imports System
Imports System.Reflection
Imports log4net

''' <summary>
''' Add links to user startup page, if not already there
''' </summary>
Friend Module SEHomeLinks
    ''' <summary>
    ''' getRegistryPath joins this base with the version key, so a version of 7 gives this base
    ''' followed by \Version 7.
    ''' </summary>
    Const REG_KEY_SE_BASE = "Software\Siemens\Solid Edge"
    Const REG_KEY_VERSION = "Version {0}"
    Const REG_VALRETIA_HOME_NAME = "Northwind Engineering"
    Const REG_VALRETIA_HOME_URL = "https://www.northwind.example"

    Private logger As ILog = Nothing


    ''' <summary>
    ''' Get user links from current user
    ''' </summary>
    ''' <param name="CurrentSEVersion">Current version of Solid Edge</param>
    Public Sub getUserLinks(CurrentSEVersion As String)

        Dim regKey As String = getRegistryPath(CurrentSEVersion)

        ' Opened read-only; when the key does not exist, the method returns without doing
        ' anything.
        Dim rkLinksHKCU As RegistryKey = Registry.CurrentUser.OpenSubKey(regKey & "\StartupPage\CurrentLinks")
        If rkLinksHKCU Is Nothing Then Return
        Dim aLinkKeys() As String = rkLinksHKCU.GetValueNames()
        For Each LinkKey As String In aLinkKeys
        Next
        rkLinksHKCU.Close()

    End Sub

    ''' <summary>
    ''' Add home link for users, if not already there
    ''' </summary>
    ''' <param name="CurrentSEVersion">Current version of Solid Edge</param>
    Public Sub AddVALRETIAUserLink(CurrentSEVersion As String)
        ' The logger is created on each call, because this module has no other setup point.
        logger = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

        Try
            Dim regKey As String = getRegistryPath(CurrentSEVersion)

            ' Opened writable because a link value may be added below.
            Dim rkLinksHKCU As RegistryKey = Registry.CurrentUser.OpenSubKey(regKey & "\StartupPage\CurrentLinks", True)

            ' When CurrentLinks is missing, the StartupPage and CurrentLinks keys are created as
            ' needed under the version key, and then CurrentLinks is reopened writable. If the
            ' version key itself is missing, the resulting exception is caught and logged below,
            ' and no link is added.
            If rkLinksHKCU Is Nothing Then

                Dim rk As RegistryKey = Registry.CurrentUser.OpenSubKey(regKey, True)

                Dim rkSubKey As RegistryKey = rk.OpenSubKey("StartupPage", True)

                If rkSubKey Is Nothing Then
                    rkSubKey = rk.CreateSubKey("StartupPage", RegistryKeyPermissionCheck.ReadWriteSubTree)
                End If

                Dim rkSubKey2 As RegistryKey = rkSubKey.OpenSubKey("CurrentLinks")
                If rkSubKey2 Is Nothing Then
                    rkSubKey2 = rkSubKey.CreateSubKey("CurrentLinks")
                End If
                rkSubKey2.Close()
                rkSubKey.Close()
                rk.Close()

                rkLinksHKCU = Registry.CurrentUser.OpenSubKey(regKey & "\StartupPage\CurrentLinks", True)


            End If

            Dim FoundVALRETIALink As Boolean = False
            Dim aLinkKeys() As String = rkLinksHKCU.GetValueNames()
            For Each LinkKey As String In aLinkKeys
                If (LinkKey = REG_VALRETIA_HOME_NAME) Then
                    FoundVALRETIALink = True
                    Exit For
                End If

            Next

            ' The value is written only when no value of that name exists, so an existing entry
            ' keeps whatever URL it holds and repeated connections add nothing.
            If (FoundVALRETIALink = False) Then
                rkLinksHKCU.SetValue(REG_VALRETIA_HOME_NAME, REG_VALRETIA_HOME_URL)
            End If

            rkLinksHKCU.Close()
        Catch ex As Exception
            ' Every error ends here and is only logged, so a registry problem never stops the
            ' add-in from connecting.
            logger.ErrorFormat("Error add home link: {0}", ex.ToString())

        End Try


    End Sub


    Private Function getRegistryPath(CurrentSEVersion As String)
        Return REG_KEY_SE_BASE & "\" & String.Format(REG_KEY_VERSION, CurrentSEVersion)

    End Function

End Module
