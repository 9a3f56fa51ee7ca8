''' <summary>
''' The dialog of the export command, tied to its command through MyTCommandInfo, which must be set
''' before the form loads, closes or is hidden. On load it takes a localized title, falling back to
''' a fixed one, localizes the buttons, and lets the owning ToolCommands place it from the saved
''' left/top values, storing any adjusted position back. It then shows the name of the active draft
''' document, if there is one. Closing, hiding, OK and Cancel each store the form's current position
''' in the saved config; OK and Cancel then hide the form and end the running command. Hiding
''' reaches the closing handler with no event arguments.
''' </summary>
Public Class Form1
    Friend Property MyTCommandInfo As CommandInfo
    Private _FormDataLoaded As Boolean = False
    Dim DftDoc As SolidEdgeDraft_VALRETIA.DraftDocument

    Public Sub New()
        InitializeComponent()
        AddHandler Me.VisibleChanged, AddressOf Form1_VisibleChanged
    End Sub

    Private Sub OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnOK.Click
        _FormDataLoaded = False
        Dim liLeft As Integer = VALRETIATool.MyOptions.PrivateConfig.ToolForm1Left
        Dim liTop As Integer = VALRETIATool.MyOptions.PrivateConfig.ToolForm1Top
        MyTCommandInfo.Parent.GetCurrentLocation(Me, MyTCommandInfo.DialogFloating, liLeft, liTop)
        VALRETIATool.MyOptions.PrivateConfig.ToolForm1Left = liLeft
        VALRETIATool.MyOptions.PrivateConfig.ToolForm1Top = liTop
        Me.Hide()
        MyTCommandInfo.Parent.TerminateRunningCommand()
    End Sub
    Private Sub Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnCancel.Click
        _FormDataLoaded = False
        Dim liLeft As Integer = VALRETIATool.MyOptions.PrivateConfig.ToolForm1Left
        Dim liTop As Integer = VALRETIATool.MyOptions.PrivateConfig.ToolForm1Top
        MyTCommandInfo.Parent.GetCurrentLocation(Me, MyTCommandInfo.DialogFloating, liLeft, liTop)
        VALRETIATool.MyOptions.PrivateConfig.ToolForm1Left = liLeft
        VALRETIATool.MyOptions.PrivateConfig.ToolForm1Top = liTop
        Me.Hide()
        MyTCommandInfo.Parent.TerminateRunningCommand()
    End Sub

    Private Sub Form1_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        Dim nlsError As Integer
        Me.Text = VALRETIATool.MyNls.GetNLString("Cmd1.CmdText", nlsError)
        ' A positive nlsError from the lookup replaces the text with a fixed title.
        If nlsError > 0 Then Me.Text = "Export ERP"
        InitForm()
        Dim liLeft As Integer = VALRETIATool.MyOptions.PrivateConfig.ToolForm1Left
        Dim liTop As Integer = VALRETIATool.MyOptions.PrivateConfig.ToolForm1Top
        MyTCommandInfo.Parent.SetFormMode(Me, VALRETIATool.SEApplication, False, MyTCommandInfo.DialogFloating, liLeft, liTop)
        VALRETIATool.MyOptions.PrivateConfig.ToolForm1Top = liTop
        VALRETIATool.MyOptions.PrivateConfig.ToolForm1Left = liLeft
        FillFormInfo()

        _FormDataLoaded = True
    End Sub

    ''' <summary>
    ''' Hiding the form keeps its position, as closing it does.
    ''' </summary>
    Private Sub Form1_VisibleChanged(sender As Object, e As EventArgs)
        If Not Visible Then Form1_FormClosing(sender, Nothing)
    End Sub

    Private Sub Form1_FormClosing(sender As System.Object, e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        Dim liLeft As Integer = VALRETIATool.MyOptions.PrivateConfig.ToolForm1Left
        Dim liTop As Integer = VALRETIATool.MyOptions.PrivateConfig.ToolForm1Top
        MyTCommandInfo.Parent.GetCurrentLocation(Me, MyTCommandInfo.DialogFloating, liLeft, liTop)
        VALRETIATool.MyOptions.PrivateConfig.ToolForm1Left = liLeft
        VALRETIATool.MyOptions.PrivateConfig.ToolForm1Top = liTop
    End Sub
    Private Sub InitForm()
        Dim nlsError As Integer
        BtnOK.Text = VALRETIATool.MyNls.GetNLString("Form1.ButtonOK", nlsError)
        BtnCancel.Text = VALRETIATool.MyNls.GetNLString("Form1.ButtonAbort", nlsError)
    End Sub

    Private Sub FillFormInfo()
        If VALRETIATool.SEApplication.ActiveDocumentType = SolidEdgeFramework_VALRETIA.DocumentTypeConstants.igDraftDocument Then
            DftDoc = VALRETIATool.SEApplication.ActiveDocument
            TextBox.Text = DftDoc.Name
        End If

    End Sub
    Private Sub Mouse_MouseClick(ByVal sButton As Short, ByVal sShift As Short, ByVal dX As Double, _
                        ByVal dY As Double, ByVal dZ As Double, _
                        ByVal pWindowDispatch As Object, _
                        ByVal lKeyPointType As Integer, _
                        ByVal pGraphicDispatch As Object)

    End Sub
End Class
