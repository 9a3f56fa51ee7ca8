Namespace SolidEdge.SETools

    ''' <summary>
    ''' The tool's shared helpers: the work queued for after its command, the release of Solid Edge objects and the
    ''' folder of its language files.
    ''' </summary>
    Friend Module ToolBase

        ''' <summary>
        ''' The drafts to open once the command has ended; VALRETIATool's AfterCommandRun opens them.
        ''' </summary>
        Friend ToolPostActionInfo As PostActionInfo

        ''' <summary>
        ''' Releases a Solid Edge (COM) object at once; other objects are left to the garbage collector.
        ''' </summary>
        Friend Sub ReleaseCOM(ByVal SEObject As Object)
            ToolBaseFunctions.ReleaseCOM(SEObject)
        End Sub

        ''' <summary>
        ''' The Languages folder of the add-in for a tool in StartPath (its Tools folder) or of StartPath itself.
        ''' </summary>
        Friend Function GetLanguageSource(ByVal StartPath As String) As String
            Return ToolBaseFunctions.GetLanguageSource(StartPath)
        End Function

    End Module

End Namespace
