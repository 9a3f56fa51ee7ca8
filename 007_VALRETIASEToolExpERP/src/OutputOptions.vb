' Holds export preferences exposed through the framework's ITransferOutputOptions interface, plus
' a few tool-only switches. The constructor sets the starting values. The Category, Description,
' DefaultValue and Browsable attributes only shape how a property grid shows and resets
' properties; they assign nothing. Properties the constructor skips start at their type defaults:
' False for flags such as EnableNodeHeader or RereadPreferences, and Nothing for strings such as
' NodeFilePattern and the title separators.
Imports System.ComponentModel

<Category("VALRETIAToolGlobalPreferences")>
Public Class OutputOptions
    Implements VALRETIA.Framework.Interfaces.ITransferOutputOptions

    Public Sub New()
        SkipInternalElements = True
        SkipWeldAssemblies = False
        ShowReadyMessage = True
        ' Absolute default folder, kept until preferences override it.
        TargetPath = "c:\temp\ERP"
        SkipElementsWithBOMExclude = False
        DoNodeOutput = True
        DoBOMBottomUp = False
        ' Starts as NotSet, so no general output mode is chosen by default.
        OutputGeneralMode = VALRETIA.Framework.Interfaces.ITransferOutputOptions.EOutputMode.NotSet
        ' Encoding is a free-text name here, not the FileWriter enum; this class does no
        ' conversion between them.
        OutputEncoding = "UTF-8"
        UseCurrentCulture = True

        ' Node and BOM output both start in SaveOpenDocumentData mode.
        OutputNodesMode = VALRETIA.Framework.Interfaces.ITransferOutputOptions.EOutputNodeMode.SaveOpenDocumentData
        OutputBomMode = VALRETIA.Framework.Interfaces.ITransferOutputOptions.EOutputBomMode.SaveOpenDocumentData

        ' Section names start empty, not Nothing, unlike the unset file patterns and title
        ' separators.
        NodeSectionName = ""
        BomSectionName = ""

        ' Both field separators default to a pipe, so a node line reads like "A|B|C".
        NodeFieldSeparator = "|"
        BomFieldSeparator = "|"

        ' By default no separator follows the last field, and existing output files are deleted.
        DoTrailingSeparators = False
        DeleteExistingFiles = True
    End Sub

    Public Property TargetPath As String Implements Framework.Interfaces.ITransferOutputOptions.TargetPath

    Public Property DeleteExistingFiles As Boolean Implements Framework.Interfaces.ITransferOutputOptions.DeleteExistingFiles

    Public Property OutputGeneralMode As Framework.Interfaces.ITransferOutputOptions.EOutputMode Implements Framework.Interfaces.ITransferOutputOptions.OutputGeneralMode

    Public Property OutputEncoding As String Implements Framework.Interfaces.ITransferOutputOptions.OutputEncoding

    ''' <summary>
    ''' DefaultValue must match the constructor value; if they differ, the grid shows the starting
    ''' value as modified and its reset restores the attribute value instead.
    ''' </summary>
    <Category("General")>
    <Description("Use current culture for formating values.")>
    <DefaultValue(True)>
    Public Property UseCurrentCulture As Boolean

    Public Property DoTrailingSeparators As Boolean Implements Framework.Interfaces.ITransferOutputOptions.DoTrailingSeparators

    ''' <summary>
    ''' Show message box when export is finished
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Category("General")>
    <Description("Show Message after export")>
    <DefaultValue(True)>
    Public Property ShowReadyMessage As Boolean

    ''' <summary>
    ''' When Reread is set to true at compile time, the configuration file is read at each startup
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Category("General")>
    <Description("Reread Preferences on start for debugging.")>
    <DefaultValue(False)>
    Public Property RereadPreferences As Boolean

    ''' <summary>
    ''' BOM Optional, default is false
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Category("General")>
    <Description("No output of parts/sub assemblies with Reports/BOM=no (Occurrence properties)")>
    <DefaultValue(False)>
    Public Property SkipElementsWithBOMExclude As Boolean

    ''' <summary>
    ''' Do Output of all nodes, default is true
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Category("General")>
    <Description("Do Output of all nodes (articles), default is true")>
    <DefaultValue(True)>
    Public Property DoNodeOutput As Boolean

    ''' <summary>
    ''' Do BOM by rolling up data for all Subassemblies
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property DoBOMBottomUp As Boolean Implements Framework.Interfaces.ITransferOutputOptions.DoBOMBottomUp

    ''' <summary>
    ''' Hidden from the property grid but still settable in code; the constructor sets it True,
    ''' while SkipWeldAssemblies starts False.
    ''' </summary>
    <Browsable(False)>
    Public Property SkipInternalElements As Boolean

    <Browsable(False)>
    Public Property SkipWeldAssemblies As Boolean


    ''' <summary>
    ''' No default is assigned, so the pattern stays Nothing until configured.
    ''' </summary>
    Public Property NodeFilePattern As String Implements Framework.Interfaces.ITransferOutputOptions.NodeFilePattern


    Public Property OutputNodesMode As VALRETIA.Framework.Interfaces.ITransferOutputOptions.EOutputNodeMode Implements Framework.Interfaces.ITransferOutputOptions.OutputNodesMode

    Public Property NodeSectionName As String Implements Framework.Interfaces.ITransferOutputOptions.NodeSectionName

    ''' <summary>
    ''' Header, one-field-per-line and title flags all start False.
    ''' </summary>
    Public Property EnableNodeHeader As Boolean Implements Framework.Interfaces.ITransferOutputOptions.EnableNodeHeader

    Public Property OneFieldPerLine As Boolean Implements Framework.Interfaces.ITransferOutputOptions.OneFieldPerLine

    Public Property EnableFieldTitles As Boolean Implements Framework.Interfaces.ITransferOutputOptions.EnableFieldTitles

    Public Property NodeTitleSeparator As String Implements Framework.Interfaces.ITransferOutputOptions.NodeTitleSeparator

    Public Property NodeFieldSeparator As String Implements Framework.Interfaces.ITransferOutputOptions.NodeFieldSeparator

    ''' <summary>
    ''' Like NodeFilePattern, starts as Nothing.
    ''' </summary>
    Public Property BomFilePattern As String Implements Framework.Interfaces.ITransferOutputOptions.BomFilePattern

    Public Property OutputBomMode As VALRETIA.Framework.Interfaces.ITransferOutputOptions.EOutputBomMode Implements Framework.Interfaces.ITransferOutputOptions.OutputBomMode


    Public Property BomSectionName As String Implements Framework.Interfaces.ITransferOutputOptions.BomSectionName

    Public Property EnableBomHeader As Boolean Implements Framework.Interfaces.ITransferOutputOptions.EnableBomHeader

    Public Property OneBomFieldPerLine As Boolean Implements Framework.Interfaces.ITransferOutputOptions.OneBomFieldPerLine

    Public Property EnableBomTitles As Boolean Implements Framework.Interfaces.ITransferOutputOptions.EnableBomTitles

    ''' <summary>
    ''' Starts as Nothing, while BomFieldSeparator starts as "|".
    ''' </summary>
    Public Property BomTitleSeparator As String Implements Framework.Interfaces.ITransferOutputOptions.BomTitleSeparator

    Public Property BomFieldSeparator As String Implements Framework.Interfaces.ITransferOutputOptions.BomFieldSeparator

End Class
