' Keeps the add-in's Solid Edge environments in a list sorted by lowercased environment ID, so
' callers can look them up by ID in any casing or walk them by index. SetupEnvironments fills the
' command groups of each environment in the m_Environments collection. For every usable tool in
' m_AddinTools, it asks the tool which of its commands belong to the environment, parses each
' command's group string, and files the command into a group by key. It reads only m_Environments
' and m_AddinTools, so both must be filled before it runs.
Imports System.Collections.ObjectModel
Imports log4net

Friend Class EnvironmentInfos


    Private logger As ILog

    ''' <summary>
    ''' Keyed by the lowercased ID, so ContainsKey and Item match whatever casing the caller uses.
    ''' Keys and Values by index follow the sorted order of those lowercased keys.
    ''' </summary>
    Private _SeEnvInfos As New SortedList(Of String, EnvironmentInfo)

    Public Sub New()
        logger = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    End Sub

    Public ReadOnly Property Count() As Integer
        Get
            Return _SeEnvInfos.Count

        End Get
    End Property


    ''' <summary>
    ''' A second call with the same ID in any casing is ignored, so the first name given wins. A new
    ''' entry starts with an empty group list for the grouping step to fill.
    ''' </summary>
    Public Sub AddEnvironment(ByVal EnvironmentName As String, ByVal EnvironmentID As String)
        ' Add new Environent only if not exists
        Dim envKey As String = EnvironmentID.ToLower()
        If Not _SeEnvInfos.ContainsKey(envKey) Then
            Dim env As New EnvironmentInfo
            env.ID = envKey
            env.Name = EnvironmentName
            _SeEnvInfos.Add(envKey, env)
            _SeEnvInfos.Item(envKey).Groups = New SortedList(Of Integer, GroupInfo)
        End If

    End Sub

    Public Function ContainsKey(ByVal envKey As String) As Boolean
        Return _SeEnvInfos.ContainsKey(envKey.ToLower())
    End Function

    Public Function Item(ByVal envKey As String) As EnvironmentInfo
        Return _SeEnvInfos.Item(envKey.ToLower())
    End Function

    ''' <summary>
    ''' The index runs from 0 to Count - 1 in sorted key order; an index outside that range makes
    ''' the underlying list throw.
    ''' </summary>
    Public Function Keys(ByVal index As Integer) As String
        Return _SeEnvInfos.Keys(index)
    End Function

    Public Function Values(ByVal index As Integer) As EnvironmentInfo
        Return _SeEnvInfos.Values(index)
    End Function

    Friend Sub SetupEnvironments()
        ' Setup Environments for Tools
        logger = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)
        logger.Info("SetupEnvironments...")

        Dim EnvKey As String
        Dim toolPosition As Integer
        Dim commandPosition As Short
        Dim ToolKey As Integer
        Dim groupPosition As Integer
        Dim commandGroups() As String
        Dim ToolCommandGroup As Integer
        Dim commandGroupPosition As Integer
        Dim ToolCommands As Collection(Of Integer)

        ' Loop in all standard and custom environments
        For i As Integer = 0 To m_Environments.Count - 1
            EnvKey = m_Environments.Keys(i)
            logger.Debug("Environment: " & m_Environments.Values(i).ToString())

            ' Loop in all Tools, get a collection with enviroment depending commands
            For toolPosition = 0 To m_AddinTools.Count - 1
                ' A tool contributes commands only when it is initialised, enabled and licensed,
                ' and has at least one command.
                If m_AddinTools.Values(toolPosition).IsInitalised AndAlso m_AddinTools.Values(toolPosition).Enabled And m_AddinTools.Values(toolPosition).IsLicensed Then
                    If m_AddinTools.Values(toolPosition).Commands.Count > 0 Then


                        ToolKey = m_AddinTools.Keys(toolPosition)

                        ' The tool returns the positions of its commands that belong to this
                        ' environment; a Nothing result skips the tool.
                        ToolCommands = m_AddinTools.Values(toolPosition).Tool.GetEnvironmentCommands(EnvKey)

                        If Not ToolCommands Is Nothing Then
                            For Each commandPosition In ToolCommands
                                commandGroups = Nothing
                                Try
                                    ' Group strings have the form name:groupKey:position. For
                                    ' example, "Edit:3:2" puts the command at position 2 in group
                                    ' 3 named Edit. "Edit" alone gives group 1, position 1, and an
                                    ' empty name becomes Unknown. A missing group entry or a
                                    ' non-numeric key throws, and the empty Catch skips only that
                                    ' command.
                                    commandGroups = m_AddinTools.Values(toolPosition).Groups.Item(commandPosition).Split(":"c)

                                    If commandGroups.Length > 1 Then
                                        ToolCommandGroup = CInt(commandGroups(1))
                                    Else
                                        ToolCommandGroup = 1

                                    End If

                                    If commandGroups.Length > 2 Then
                                        'get priority
                                        commandGroupPosition = CInt(commandGroups(2))
                                    Else
                                        commandGroupPosition = 1

                                    End If

                                    If commandGroups(0) = "" Then commandGroups(0) = "Unknown"

                                    ' AddGroupByKey returns the index of the group for this key.
                                    ' That index then selects the group that receives the
                                    ' command's position, the tool key and the command position.
                                    groupPosition = m_Environments.Item(EnvKey).AddGroupByKey(ToolCommandGroup, commandGroups(0))
                                    'add command to group
                                    m_Environments.Item(EnvKey).Groups(groupPosition).AddCommandByKey(commandGroupPosition, ToolKey, commandPosition)
                                Catch ex As Exception

                                End Try

                            Next
                        End If
                    End If
                End If
            Next
        Next

        logger.InfoFormat("End Setup Environments [{0}]", m_Environments.Count)

    End Sub


End Class
