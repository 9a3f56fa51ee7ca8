Imports System.IO

Namespace SolidEdge

    ''' <summary>
    ''' A folder of the global options whose models are of one class (element type), e.g. bought parts.
    ''' </summary>
    Public Class ClassifiedDirectory
        Public Property DirectoryPath As String = ""
        Public Property ClassName As String = ""
    End Class

    ''' <summary>
    ''' Where-used of unmanaged files: the drafts in the model's folder and in the classified folders of the options
    ''' whose drawing views show the model.
    ''' </summary>
    Friend Module SE_NotManged

        Friend Function FindWhereUsedDFT(ByVal SEAppl As SolidEdgeFramework_VALRETIA.Application, ByVal ModelFileName As String) As List(Of String)
            Dim folders As New List(Of String) From {Path.GetDirectoryName(ModelFileName)}
            If VALRETIATool.ToolOptions IsNot Nothing Then
                folders.AddRange(VALRETIATool.ToolOptions.GlobalConfig.FilterDirectories.Select(Function(d) d.DirectoryPath))
            End If
            Return FindDraftsShowing(SEAppl, ModelFileName, folders)
        End Function

        ''' <summary>
        ''' The drafts (*.dft) in the folders that link the model, each once; Solid Edge reads each draft without a window.
        ''' </summary>
        Friend Function FindDraftsShowing(ByVal SEAppl As SolidEdgeFramework_VALRETIA.Application, ByVal ModelFileName As String, ByVal Folders As IEnumerable(Of String)) As List(Of String)
            Dim drafts As New List(Of String)
            Dim model As String = Path.GetFullPath(ModelFileName)
            For Each folder As String In Folders.Where(Function(f) f <> "" AndAlso Directory.Exists(f)).Select(Function(f) Path.GetFullPath(f)).Distinct()
                For Each draftFile As String In Directory.GetFiles(folder, "*.dft")
                    Try
                        Dim draft As Object = SEAppl.Documents.OpenInBackground(draftFile)
                        For Each link As SolidEdgeDraft_VALRETIA.ModelLink In draft.ModelLinks
                            If String.Equals(Path.GetFullPath(link.FileName), model, StringComparison.OrdinalIgnoreCase) Then
                                drafts.Add(draftFile)
                                Exit For
                            End If
                        Next
                    Catch ex As Exception
                        ' a file Solid Edge cannot read is no draft of the model
                    End Try
                Next
            Next
            Return drafts
        End Function

    End Module

    ''' <summary>
    ''' Where-used of files in Solid Edge's built-in data management: the drafts in the folders it manages (the model's
    ''' folder and the classified folders) that show the model.
    ''' </summary>
    Friend Module SE_BiDM

        Friend Function FindWhereUsedDFT(ByVal SEAppl As SolidEdgeFramework_VALRETIA.Application, ByVal ModelFileName As String) As List(Of String)
            Return SE_NotManged.FindWhereUsedDFT(SEAppl, ModelFileName)
        End Function

    End Module

End Namespace
