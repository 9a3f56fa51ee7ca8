' Runs one export pass through three interfaces in a fixed order: the parser reads its input
' items, the formatter is initialised with the output options and that parser, node files are
' written, BOM files follow only after the nodes succeed, and FinalizeOuput runs only after both.
' A failing stage is logged with the ErrText of the component that failed.
Imports System.Reflection
Imports VALRETIA.Framework.Interfaces

Public Class TransferHandler

    ''' <summary>
    ''' Logger named after the TransferHandler type.
    ''' </summary>
    Dim logger As log4net.ILog = log4net.LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType)

    ''' <summary>
    ''' These hold the collaborators of the latest DoTransfer call and are overwritten on each call.
    ''' </summary>
    Private _InParser As ITransferInputParser
    Private _OutConfig As ITransferOutputOptions
    Private _OutFomatter As ITransferOutputFormatter

    Public Sub New()
    End Sub

    Public Function DoTransfer(ByVal Parser As ITransferInputParser, _
                               ByVal OutputConfig As ITransferOutputOptions, _
                               ByVal Formatter As ITransferOutputFormatter) As Boolean

        ' Becomes True only when every stage succeeds and FinalizeOuput itself returns True; any
        ' earlier failure leaves it False.
        Dim result As Boolean = False
        Dim bomWritten As Boolean = False
        Dim nodesWritten As Boolean = False

        logger.Info("Start Transfer")

        _InParser = Parser
        _OutConfig = OutputConfig
        _OutFomatter = Formatter

        logger.Info("Start read input information ")
        If _InParser.ReadInputItems() Then
            ' data input OK
            logger.Debug("Got input information, prepare output information ")
            ' The formatter receives the parser after its items are read, so InitOutput can use
            ' the input data.
            If _OutFomatter.InitOutput(_OutConfig, _InParser) Then
                ' initialization OK
                logger.Debug("Output information ready, write output file(s)")
                nodesWritten = _OutFomatter.WriteNodes(_InParser.TConfig, _InParser)
                If nodesWritten Then
                    logger.Debug("Write data to node file(s) ready.")
                Else
                    logger.Error("Error generate node file(s).")
                    logger.Error(_OutFomatter.ErrText)
                End If

                If nodesWritten Then
                    bomWritten = _OutFomatter.WriteBom(_InParser.TConfig, _InParser)
                    If bomWritten Then
                        logger.Debug("Write data to BOM file(s) ready.")
                    Else
                        logger.Error("Error generate BOM file(s).")
                        logger.Error(_OutFomatter.ErrText)
                    End If
                End If
                If (nodesWritten And bomWritten) Then
                    result = _OutFomatter.FinalizeOuput()
                End If
            Else
                logger.Error(_OutFomatter.ErrText)
            End If
        Else
            logger.Error(_InParser.ErrText)
        End If

        logger.Info("End Transfer")

        Return result

    End Function

End Class
