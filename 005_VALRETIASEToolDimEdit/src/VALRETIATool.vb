''' <summary>
''' The DimEdit tool's shared state that DimEdFunctions reads. The tool itself (its IPBUTool entry,
''' form and commands) is not in the repository: whoever calls DimEdFunctions sets SEApplication and
''' ToolNls (language files "DimEdit_&lt;language&gt;.lang" in the Languages folder beside this library)
''' and the counts in ToolOptions' ToolPrivateProperties.
''' </summary>
Public Class VALRETIATool

    Public Shared Property SEApplication As SolidEdgeFramework_VALRETIA.Application

    Public Shared Property ToolNls As VALRETIA.Framework.Text.NLS

    Public Shared Property ToolOptions As MyProgramOptions = New MyProgramOptions()

    ''' <summary>
    ''' The maintenance pack: the third part of the application's version "224.x.y.z", -1 without one.
    ''' </summary>
    Public Shared ReadOnly Property SolidEdgeMPack() As Integer
        Get
            Dim versionParts() As String = SEApplication.Version.Split("."c)
            If versionParts.Length >= 3 Then Return CInt(versionParts(2))
            Return -1
        End Get
    End Property

End Class
