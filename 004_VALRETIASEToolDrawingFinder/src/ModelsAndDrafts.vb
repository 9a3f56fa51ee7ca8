' Runs a floating dialog that lists the models of the active CAD document, lets the user check
' entries, and opens, downloads or isolates the drawings that belong to them. When the form first
' becomes visible, FillFormInfo reads the top document into Elements, fills ObjectListView1 and
' enables the toolbar to match what was read. The toolbar handlers then read the checked list
' entries back and map them to model and draft file infos through Elements. Drafts to open go into
' ToolBase.ToolPostActionInfo, and the running command is ended. While Elements reads data it
' raises progress events, and ProgressStack lets a nested progress run restore the bar it
' interrupted.
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports VALRETIA.Framework.Text
Imports VALRETIA.SETool.ModelInfoFactory

Public Class ModelsAndDrafts
    Implements VALRETIA.ToolsBase.IDialog


    '' Fields =======================================================================================================================================================
    Private _ToolCommandHandler As CommandHandler
    ''' <summary>
    ''' Holds the dialog's position, size and floating flag; it is replaced in SetDialogInfo and
    ''' updated when the form is hidden or closed.
    ''' </summary>
    Private _DialogInfo As VALRETIA.ToolsBase.IDialog.DialogDisplayInformation = New VALRETIA.ToolsBase.IDialog.DialogDisplayInformation ' Class for program internal display of dialogs
    ''' <summary>
    ''' Set only by a successful FillFormInfo on first show and cleared on closing, so data is read
    ''' again the next time the form is shown.
    ''' </summary>
    Private _FormDataLoaded As Boolean = False

    '' Interface Implementation =====================================================================================================================================
    Friend Sub SetDialogInfo(ByVal CHandler As CommandHandler, ByVal DInfo As VALRETIA.ToolsBase.IDialog.DialogDisplayInformation) _
        Implements VALRETIA.ToolsBase.IDialog.SetDialogInfo
        ' SetDialogInfo must run before the form loads, because Load, InitForm and every later
        ' handler use _ToolCommandHandler.
        _ToolCommandHandler = CHandler
        _DialogInfo = DInfo
        ' Every dialog shown through this class is forced to floating mode, whatever the caller
        ' passed in.
        _DialogInfo.DialogFloating = True
        Dim config = CType(_ToolCommandHandler.ToolOptions, MyProgramOptions).PrivateConfig
    End Sub

    Friend Function GetDialogInfo(ByVal CHandler As CommandHandler) As VALRETIA.ToolsBase.IDialog.DialogDisplayInformation _
        Implements VALRETIA.ToolsBase.IDialog.GetDialogInfo
        Return _DialogInfo
    End Function

    Public Sub UpdateFormDisplay() _
        Implements VALRETIA.ToolsBase.IDialog.UpdateFormDisplay

        ' Reads the document again with the current managed mode but leaves _FormDataLoaded as it
        ' is.
        FillFormInfo(VALRETIATool.ManagedMode)
    End Sub

    ''' <summary>
    ''' Contains the list of all elements in the currently active Solid Edge document.
    ''' </summary>
    Friend WithEvents Elements As ElementData
    ''' <summary>
    ''' In cases where no dialog needs to be displayed because no user input needs to be obtained, the functionailty of the tool can be invoked
    ''' settings parameters in the UI controls, and then calling the Button Click event handler for the toolbar buttons..
    ''' </summary>
    ''' <returns>True if the tool invoked the expected functionailty</returns>
    ''' <remarks>Function is used only in combination with single draft file infos.</remarks>
    Friend Function AutoOpenDraft() As Boolean
        ' The shortcut applies only to a single non-assembly element with exactly one draft; every
        ' other case returns False so the caller shows the dialog instead.
        If Elements Is Nothing Then
            Return False
        End If
        If Elements.ElementDict.Count > 1 Or Elements.TopIsAssembly Then
            Return False
        End If

        Dim dftCount As Integer
        dftCount = Elements.GetDraftCount

        Select Case Elements.ElementDict.Count
            Case 1
                If dftCount = 1 Then
                    ' Still depends on the list's check state, because FillDraftFilesToPostAction
                    ' collects only checked entries that have a draft.
                    Return FillDraftFilesToPostAction()
                End If
        End Select

        Return False
    End Function

    '' Form Events ================================================================================================================================================================

    Private Sub Form_ModelsAndDrafts_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles MyBase.Load

        ' Sets the title from the language strings, then builds the form and restores the stored
        ' placement and size from _DialogInfo.
        Dim tmpStr As String
        Dim NLIndex As Integer
        tmpStr = _ToolCommandHandler.ToolNls.GetNLString("Cmd1.CmdText", NLIndex)
        If NLIndex > 0 Then tmpStr = "Drawing Finder"
        Me.Text = tmpStr

        ' InitForm sets Me.Text again, so the title left after Load is the one InitForm gives.
        InitForm(VALRETIATool.ManagedMode)

        With _DialogInfo
            WindowsFormHelper.SetFormMode(Me, _ToolCommandHandler.SEApplication, False, .DialogFloating, .Left, .Top)
            Me.Width = .Width
            Me.Height = .Height
        End With

    End Sub

    Private Sub Form_ModelsAndDrafts_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) _
       Handles MyBase.FormClosing

        ' Retrieve current display location and size
        With _DialogInfo
            ' The geometry is stored back into _DialogInfo so the next display can reuse it in
            ' Load.
            WindowsFormHelper.GetCurrentLocation(Me, _ToolCommandHandler.SEApplication, .DialogFloating, .Left, .Top)
            .Width = Me.Width
            .Height = Me.Height
        End With

        ' Clearing the flag makes the next VisibleChanged to visible read the document again.
        _FormDataLoaded = False

        ' Save Property Settings
        ObjectListViewHelper.SaveState(VALRETIATool.ManagedMode, ObjectListView1, _ToolCommandHandler.ToolOptions)
        _ToolCommandHandler.ToolOptions.SaveMyUserChanges()


        ' Tells the behavior handler that the dialog closed so the command state machine can move
        ' on.
        _ToolCommandHandler.BehaviorHnd.SwitchState(BehaviorHandler.ESwitchTransition.CloseDialog, 0)
    End Sub

    Private Sub ModelsAndDrafts_Resize(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles Me.Resize

        ' The status text takes 60 percent of the strip, for example 300 pixels of a 500 pixel
        ' strip.
        StatusInfo.Width = CInt(StatusStrip1.Width * 0.6)

    End Sub
    Private Sub Form1_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles Me.VisibleChanged

        If Me.Visible Then
            ' If the first fill reads nothing, the flag stays False and the read is retried the
            ' next time the form becomes visible.
            If _FormDataLoaded = False Then
                _FormDataLoaded = FillFormInfo(VALRETIATool.ManagedMode)
            End If
        Else
            ' When the form is hidden, its current geometry is saved the same way as on closing.
            With _DialogInfo
                WindowsFormHelper.GetCurrentLocation(Me, _ToolCommandHandler.SEApplication, .DialogFloating, .Left, .Top)
                .Width = Me.Width
                .Height = Me.Height

            End With
        End If

    End Sub

    '' Context Menu Click Events ==================================================================================================================================
    Private Sub ListMenuAllOn_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles ListMenuAllOn.Click

        ObjectListView1.CheckAll()
    End Sub


    Private Sub ListMenuAllDftOn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
       Handles ListMenuAllDftOn.Click

        ' Leaves exactly the entries that have a draft checked and clears all others.
        For Each mitm As DisplayModelInfo In ObjectListView1.Objects
            If mitm.HasDraft Then
                ObjectListView1.CheckObject(mitm)
            Else
                ObjectListView1.UncheckObject(mitm)
            End If
        Next
    End Sub

    Private Sub ListMenuAllNoDftOn_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles ListMenuAllNoDftOn.Click
        ' The reverse of ListMenuAllDftOn: checks only entries without a draft.
        For Each mitm As DisplayModelInfo In ObjectListView1.Objects
            If mitm.HasDraft Then
                ObjectListView1.UncheckObject(mitm)
            Else
                ObjectListView1.CheckObject(mitm)
            End If
        Next
    End Sub
    Private Sub ListMenuAllOff_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles ListMenuAllOff.Click
        ObjectListView1.UncheckAll()
    End Sub

    Private Sub ListMenuToggle_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles ListMenuToggle.Click
        ' Flips each entry's check state on its own, so checked and unchecked entries swap.
        For Each mi As Object In ObjectListView1.Objects
            ObjectListView1.ToggleCheckObject(mi)
        Next
    End Sub


    '' Toolbar Click and Update Events ============================================================================================================================

    Private Sub TSBOpenDraft_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles TSBOpenDraft.Click

        ' Buttons stay disabled while the drafts are collected; they are enabled again only if
        ' nothing was collected.
        ButtonsEnable(False, False)
        If FillDraftFilesToPostAction() Then
            Try
                ' The collected drafts stay in ToolPostActionInfo with DoPostAction set once the
                ' command ends.
                _ToolCommandHandler.Parent.TerminateCommand()
            Catch ex As Exception
                ' If the command is currently not active, exceptions may occur
            End Try
        Else
            ButtonsEnable(_FormDataLoaded, Elements.TopIsAssembly)
        End If

    End Sub

    ''' <summary>
    ''' Collects the checked entries that have a draft, downloads each draft to the local cache in
    ''' the TeamcenterLoggedIn and TeamcenterConcept modes, and adds existing files to the post
    ''' action list. Returns True whenever at least one checked draft entry exists, even if no file
    ''' passes the existence check in AddToPostActionList.
    ''' </summary>
    Private Function FillDraftFilesToPostAction() As Boolean
        Dim dispInfoDftAction As List(Of DisplayModelInfo)
        dispInfoDftAction = ObjectListViewHelper.GetCheckedDraftModelInfos(ObjectListView1)
        If dispInfoDftAction.Count > 0 Then

            Dim modelInfo As BaseModelInfo
            Dim fInfo As BaseFileInfo
            Dim mDisp As DisplayModelInfo

            ' The bar gets Count plus one as its maximum and starts at 1, so the increments below
            ' fill it exactly.
            InitProgressBar(dispInfoDftAction.Count)

            For Each mDisp In dispInfoDftAction
                ProcessProgress.Increment(1)

                modelInfo = Elements.GetModelByDisplayInfo(mDisp)
                fInfo = Elements.GetDependentModelByDisplayInfo(mDisp)

                If VALRETIATool.ManagedMode = EManagedMode.TeamcenterLoggedIn Or VALRETIATool.ManagedMode = EManagedMode.TeamcenterConcept Then
                    LoadTcFileToCache(VALRETIATool.SEApplication, modelInfo, fInfo)
                End If

                AddToPostActionList(fInfo)
            Next
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Downloads the drafts of checked entries without opening them, then rereads each model's
    ''' draft data and refills the list so the new draft state shows. Outside the two Teamcenter
    ''' modes the click only disables and re-enables the buttons.
    ''' </summary>
    Private Sub TSBLoadDraft_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles TSBLoadDraft.Click

        Dim modelInfo As BaseModelInfo
        Dim fInfo As BaseFileInfo
        Dim displInfo As List(Of DisplayModelInfo)
        Dim mDisp As DisplayModelInfo
        Dim tcMI As TeamcenterModelInfo

        ButtonsEnable(False, False)

        If VALRETIATool.ManagedMode = EManagedMode.TeamcenterLoggedIn Or VALRETIATool.ManagedMode = EManagedMode.TeamcenterConcept Then
            displInfo = ObjectListViewHelper.GetCheckedDraftModelInfos(ObjectListView1)
            fInfo = Nothing

            InitProgressBar(displInfo.Count)

            For Each mDisp In displInfo

                ProcessProgress.Increment(1)
                modelInfo = Elements.GetModelByDisplayInfo(mDisp)
                fInfo = Elements.GetDependentModelByDisplayInfo(mDisp)
                If fInfo IsNot Nothing Then
                    LoadTcFileToCache(VALRETIATool.SEApplication, modelInfo, fInfo)
                    ' Both CObj and the cast are needed because BaseModelInfo is converted to
                    ' TeamcenterModelInfo; this holds only in the Teamcenter modes checked above.
                    tcMI = CType(CObj(modelInfo), TeamcenterModelInfo)
                    tcMI.RereadDraftInfo(VALRETIATool.SEApplication)
                End If

            Next

            ObjectListViewHelper.FillListViewData(VALRETIATool.ManagedMode, Elements, ObjectListView1)

        End If

        ButtonsEnable(_FormDataLoaded, Elements.TopIsAssembly)
    End Sub

    ''' <summary>
    ''' Shows only the checked models in an assembly by passing their model file keys to
    ''' ChangeOccurrenceVisibility; nothing happens for a part or an empty selection.
    ''' </summary>
    Private Sub TSBShowMarked_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles TSBShowMarked.Click

        Dim mList As List(Of DisplayModelInfo)

        ButtonsEnable(False, False)
        ' Screen updating is turned off during the visibility change, and the catch below makes
        ' sure it is switched on again even if the change fails.
        _ToolCommandHandler.SEApplication.ScreenUpdating = False

        mList = ObjectListViewHelper.GetCheckedModelInfos(ObjectListView1)

        Try
            If mList.Count > 0 Then
                If Elements.TopIsAssembly Then
                    Dim modelNameStrings As List(Of String)
                    Dim modelInfo As BaseModelInfo
                    InitProgressBar(Elements.ElementDict.Count)
                    modelNameStrings = New List(Of String)
                    For Each mitm As DisplayModelInfo In mList
                        modelInfo = Elements.GetModelByDisplayInfo(mitm)
                        ' Several list entries can refer to the same model file, so each key is
                        ' passed only once.
                        If Not modelNameStrings.Contains(modelInfo.ModelFile.Key) Then
                            modelNameStrings.Add(modelInfo.ModelFile.Key)
                        End If
                    Next
                    Elements.ChangeOccurrenceVisibility(modelNameStrings)
                End If
            End If
        Catch ex As Exception

        End Try
        _ToolCommandHandler.SEApplication.ScreenUpdating = True

        ProcessProgress.Value = 0
        ButtonsEnable(True, Elements.TopIsAssembly)
    End Sub

    Private Sub TSBReread_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles TSBReread.Click

        FillFormInfo(VALRETIATool.ManagedMode)
        TSBReread.Enabled = False
        ChangeFilterButton(TSBFilter, ModelFilter.FilterOn)
    End Sub

    ''' <summary>
    ''' With DoEnable False all action buttons except Reread are disabled. With DoEnable True, Open
    ''' is enabled only if a draft exists and Load only in modes at or above TeamcenterLoggedIn,
    ''' which relies on the enum's order. The assembly-only buttons keep their current state for a
    ''' part.
    ''' </summary>
    Private Sub ButtonsEnable(ByVal DoEnable As Boolean, ByVal IsAsm As Boolean)

        If DoEnable Then
            If Elements.GetDraftCount > 0 Then TSBOpenDraft.Enabled = True
            TSBLoadDraft.Enabled = (VALRETIATool.ManagedMode >= EManagedMode.TeamcenterLoggedIn)
            If IsAsm Then
                TSBShowMarked.Enabled = True
                ' The filter is offered only when the assembly holds more than one display type,
                ' the same condition InitFilterDropDown uses.
                TSBFilter.Enabled = (ModelFilter.DisplayTypes.Count > 1)
                TSComboLevels.Enabled = True
                ' Reread is enabled only while the requested depth differs from the depth now
                ' shown.
                If ObjectListViewHelper.CurrentDisplayedAsmLevels = Elements.MaximalAsmLevelToRead Then
                    TSBReread.Enabled = False
                Else
                    TSBReread.Enabled = True
                End If
            End If
        Else
            TSBOpenDraft.Enabled = False
            TSBLoadDraft.Enabled = False
            TSBShowMarked.Enabled = False
            TSBFilter.Enabled = False
            TSComboLevels.Enabled = False
        End If
    End Sub

    Private Sub TSSBFilter_ButtonClick(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles TSBFilter.ButtonClick

        ' Switches filtering on or off as a whole; the selected types in FilterTypes are kept.
        ModelFilter.FilterOn = Not ModelFilter.FilterOn
        ChangeFilterButton(TSBFilter, ModelFilter.FilterOn)
        ObjectListViewHelper.FillListViewData(VALRETIATool.ManagedMode, Elements, Me.ObjectListView1)
    End Sub

    Private Sub FilterDropDown_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim msiCur As ToolStripMenuItem

        Try
            msiCur = CType(sender, ToolStripMenuItem)
            ' The Uncheck image is the one InitFilterDropDown gives types contained in
            ' FilterTypes, so a True result is shown as an excluded type.
            If ToggleTypeFilter(msiCur.Text) Then
                msiCur.Image = My.Resources.Uncheck
            Else
                msiCur.Image = My.Resources.Check
            End If
            ' Selecting any type to filter forces filtering on, and the list is refilled only
            ' while filtering is on.
            If ModelFilter.FilterTypes.Count > 0 Then ModelFilter.FilterOn = True
            If ModelFilter.FilterOn Then
                ObjectListViewHelper.FillListViewData(VALRETIATool.ManagedMode, Elements, ObjectListView1)
            End If
            ChangeFilterButton(TSBFilter, ModelFilter.FilterOn)
        Catch ex As Exception

        End Try

    End Sub

    Private Sub ChangeFilterButton(ByVal Btn As ToolStripSplitButton, ByVal FilterOn As Boolean)
        Dim NLIDX As Integer
        If FilterOn Then
            Btn.Text = _ToolCommandHandler.ToolNls.GetNLString("Cmd1.FilterOn", NLIDX)
            Btn.Image = My.Resources.filterON
        Else
            Btn.Text = _ToolCommandHandler.ToolNls.GetNLString("Cmd1.FilterOff", NLIDX)
            Btn.Image = My.Resources.filterOFF
        End If
    End Sub

    Public Sub InitFilterDropDown(ByVal SplitBnt As ToolStripSplitButton, ByVal UseNLS As NLS)
        Dim NLIdx As Integer
        Dim mSI As ToolStripMenuItem

        ' Rebuilds the menu as a heading, a separator and one item per display type, and only when
        ' there are at least two types to choose from.
        If ModelFilter.DisplayTypes.Count > 1 Then
            SplitBnt.DropDownItems.Clear()
            SplitBnt.DropDownItems.Add(UseNLS.GetNLString("Cmd1.FilterTypes", NLIdx))
            ' In a drop-down item collection, "-" is turned into a separator rather than a text
            ' item.
            SplitBnt.DropDownItems.Add("-")
            For Each mStr As String In ModelFilter.DisplayTypes
                mSI = CType(SplitBnt.DropDownItems.Add(mStr), ToolStripMenuItem)
                mSI.Image = My.Resources.Check
                If ModelFilter.FilterTypes.Contains(mStr) Then
                    mSI.Image = My.Resources.Uncheck
                End If
                ' The "TF:" tag marks type items, so InitFilterDropDownEvents wires only these and
                ' skips the heading and the separator.
                mSI.Tag = "TF:" & mStr
            Next
        End If
    End Sub

    Private Sub InitFilterDropDownEvents()
        For Each mSi As Object In TSBFilter.DropDownItems
            If mSi.tag IsNot Nothing Then
                If mSi.Tag.ToString.StartsWith("TF") Then
                    ' Runs after each InitFilterDropDown, which clears and recreates the items, so
                    ' each new item gets one handler.
                    AddHandler CType(mSi, ToolStripDropDownItem).Click, AddressOf FilterDropDown_Click
                End If
            End If

        Next
    End Sub
    Public Function ToggleTypeFilter(ByVal FilterName As String) As Boolean
        Return ModelFilter.ToggleFilterType(FilterName)
    End Function

    Private Sub TSComboLevels_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles TSComboLevels.SelectedIndexChanged

        ' Indices 0 to 2 are the entries "1" to "3" and map to those depths; index 3 is the
        ' all-levels entry and maps to 0. Index -1 means text was typed, which is parsed as a
        ' depth and falls back to 1 if it is not an integer.
        Select Case TSComboLevels.SelectedIndex
            Case -1
                Try
                    Elements.MaximalAsmLevelToRead = CType(TSComboLevels.Text, Integer)
                Catch ex As Exception
                    Elements.MaximalAsmLevelToRead = 1
                End Try

            Case 0
                Elements.MaximalAsmLevelToRead = 1
            Case 1
                Elements.MaximalAsmLevelToRead = 2
            Case 2
                Elements.MaximalAsmLevelToRead = 3
            Case 3
                Elements.MaximalAsmLevelToRead = 0
        End Select

        If Elements.MaximalAsmLevelToRead <> ObjectListViewHelper.CurrentDisplayedAsmLevels Then
            TSBReread.Enabled = True
        Else
            TSBReread.Enabled = False
        End If
    End Sub


    Private Sub TSComboLevels_Leave(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles TSComboLevels.Leave
        ' Handles a typed depth when focus leaves; text that is not an integer resets the
        ' selection to the first entry, which sets the depth to 1 through SelectedIndexChanged.
        If TSComboLevels.SelectedIndex < 0 Then
            Try
                Elements.MaximalAsmLevelToRead = CType(TSComboLevels.Text, Integer)
                If Elements.MaximalAsmLevelToRead <> ObjectListViewHelper.CurrentDisplayedAsmLevels Then
                    TSBReread.Enabled = True
                End If
            Catch ex As Exception
                TSComboLevels.SelectedIndex = 0
            End Try
        End If

    End Sub
    ''' <summary>
    ''' Black with an "all levels" tooltip (one wording for one level, another for more) when the
    ''' whole tree was read, dark orange with a "limited" tooltip when the read stopped at the depth
    ''' limit.
    ''' </summary>
    Private Sub UpdateLevelColor(ByVal AllLevelsShown As Boolean)
        Dim NLIDX As Integer
        Dim NLS As NLS = _ToolCommandHandler.ToolNls
        If AllLevelsShown Then
            TSLabelLevels.ForeColor = Color.Black
            If ObjectListViewHelper.CurrentDisplayedAsmLevels = 1 Then
                TSLabelLevels.ToolTipText = NLS.GetNLString("Cmd1.TTipLevelAll1", NLIDX, ObjectListViewHelper.CurrentDisplayedAsmLevels.ToString)
            Else
                TSLabelLevels.ToolTipText = NLS.GetNLString("Cmd1.TTipLevelAllN", NLIDX, ObjectListViewHelper.CurrentDisplayedAsmLevels.ToString)
            End If
        Else
            TSLabelLevels.ForeColor = Color.DarkOrange
            TSLabelLevels.ToolTipText = NLS.GetNLString("Cmd1.TTopLevelLimited", NLIDX, ObjectListViewHelper.CurrentDisplayedAsmLevels.ToString)
        End If
        NLS = Nothing
    End Sub

    '' Progress Events And Fields /////////////////////////////////////////////////////////////////////////////////////////////////////////////////////
    Private ProgressStack As Stack(Of Integer)

    ''' <summary>
    ''' A new stack is created when there is none or when maximum is 0; ReadDataFromSE passes 0, so
    ''' each assembly read starts with an empty stack.
    ''' </summary>
    Friend Sub InitProgress(ByVal maximum As Integer)
        If ProgressStack Is Nothing Or maximum = 0 Then
            ProgressStack = New Stack(Of Integer)
        End If
        InitProgressBar(maximum)
    End Sub

    Private Sub InitProgressBar(ByVal Max As Integer)
        ProcessProgress.Minimum = 0
        ' Maximum is Max plus one and Value starts at 1, so Max single increments fill the bar;
        ' for example Max 5 gives Maximum 6, and five steps move the value from 1 to 6.
        ProcessProgress.Maximum = Max + 1
        ProcessProgress.Value = 1
        ProcessProgress.Visible = True
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Process the start of an interactive process depending on information about the last value of the progress bar.
    ''' </summary>
    ''' <param name="Message">Description of the interactive process to be started</param>
    ''' <param name="UpperLimit">Expected number of repetitions for the child process</param>
    Protected Sub Elements_StartProgress(ByVal Message As String, ByVal UpperLimit As Integer) _
        Handles Elements.StartProgress

        ' Saves the running bar as value then maximum, so RestoreProgress can pop them in reverse
        ' order before the nested run takes over the bar.
        Dim vl As Integer
        Dim mx As Integer

        vl = ProcessProgress.Value
        mx = ProcessProgress.Maximum
        ProgressStack.Push(vl)
        ProgressStack.Push(mx)
        ToolStripSummary.Text = Message
        InitProgressBar(UpperLimit)
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Pops the saved maximum first, and passing it minus one to InitProgressBar restores that
    ''' maximum exactly; the saved value is then put back. For example a bar at 3 of 6 pushes 3 and
    ''' 6, and restoring pops 6, rebuilds a bar with maximum 6, then pops 3 and sets the value to 3.
    ''' With fewer than two entries only the message is set.
    ''' </summary>
    Protected Sub Elements_RestoreProgressValues(ByVal Message As String, ByVal UpperLimit As Integer) _
        Handles Elements.RestoreProgress
        Dim vl As Integer

        If ProgressStack.Count >= 2 Then
            InitProgressBar(ProgressStack.Pop - 1)
            vl = ProgressStack.Pop
            If vl <= ProcessProgress.Maximum Then
                ProcessProgress.Value = vl
            End If
        End If
        ToolStripSummary.Text = Message
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Increments happen only while the bar is shown; exceptions from Increment are caught and the
    ''' step is skipped.
    ''' </summary>
    Protected Sub Elements_AdvanceProgress(ByVal incr As Integer) _
        Handles Elements.IncrementProgress
        If ProcessProgress.Visible Then
            Try
                ProcessProgress.Increment(incr)
                Me.Refresh()
            Catch ex As Exception

            End Try

        End If
    End Sub


    '' Private Functions ================================================================================================================================================
    Private Sub InitForm(ByVal managedMode As EManagedMode)

        ' Creates a fresh ElementData (declared WithEvents, so the progress handlers attach to
        ' it), prepares the list view, sets every language-dependent text, and starts with all
        ' action buttons disabled and filtering off.
        StatusInfo.Text = ""
        Dim NLIDX As Integer
        Me.Text = _ToolCommandHandler.ToolNls.GetNLString("Cmd1.FormTitle", NLIDX)
        Elements = New ElementData(_ToolCommandHandler.ToolOptions, _ToolCommandHandler.ToolNls)
        ObjectListViewHelper.InitListView(managedMode, ObjectListView1, _ToolCommandHandler.ToolOptions, _ToolCommandHandler.ToolNls)

        ButtonsEnable(False, False)

        With (_ToolCommandHandler.ToolNls)
            TSLabelFilter.Text = .GetNLString("Cmd1.Filter", NLIDX)
            TSLabelLevels.Text = .GetNLString("Cmd1.Levels", NLIDX)
            TSLabelLevels.BackColor = DefaultBackColor
            TSComboLevels.Items.AddRange(New String() {"1", "2", "3", .GetNLString("Cmd1.AllLevels", NLIDX)})
            ' Depth 1 is preselected, and the displayed depth is reset to 0 until the first read
            ' sets it.
            TSComboLevels.SelectedIndex = 0
            TSBReread.Enabled = False
            ObjectListViewHelper.CurrentDisplayedAsmLevels = 0

            ContextMenuStrip1.Items("ListMenuAllOn").Text = .GetNLString("Cmd1.CtxMenuListSelectAll", NLIDX)
            ContextMenuStrip1.Items("ListMenuAllNoDftOn").Text = .GetNLString("Cmd1.CtxMenuListSelectNoDft", NLIDX)
            ContextMenuStrip1.Items("ListMenuAllDftOn").Text = .GetNLString("Cmd1.CtxMenuListSelectDft", NLIDX)
            ContextMenuStrip1.Items("ListMenuAllOff").Text = .GetNLString("Cmd1.CtxMenuListUnselectAll", NLIDX)
            ContextMenuStrip1.Items("ListMenuToggle").Text = .GetNLString("Cmd1.CtxMenuListSelectToggle", NLIDX)

            TSBOpenDraft.ToolTipText = .GetNLString("Cmd1.TTipOpen", NLIDX)
            TSBLoadDraft.ToolTipText = .GetNLString("Cmd1.TTipLoad", NLIDX)
            TSBShowMarked.ToolTipText = .GetNLString("Cmd1.TTipShowOnly", NLIDX)
            TSBFilter.ToolTipText = .GetNLString("Cmd1.TTipFilter", NLIDX)
            TSBReread.ToolTipText = .GetNLString("Cmd1.TTipRefresh", NLIDX)

            Elements.StandardElementDisplayName = .GetNLString("Cmd1.StdElementName", NLIDX)
            ' Fills seven status names, keys Status0 to Status6, in index order so their position
            ' matches the status number.
            For mcnt As Integer = 0 To 6
                Elements.SEStatusNames.Add(.GetNLString("Cmd1.Status" & mcnt.ToString, NLIDX))
            Next
        End With

        ModelFilter.FilterOn = False
        ChangeFilterButton(TSBFilter, ModelFilter.FilterOn)

        StatusInfo.Text = VALRETIATool.ConnectionMessage
        StatusInfo.Width = 100

        ToolStripSummary.Visible = True
        ToolStripSummary.Text = ""
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Checks the performance limit and asks the user before reading, clears the list, reads the
    ''' document and updates the filter types. Only if something was read are the list, buttons,
    ''' filter menu and summary refreshed. Returns True when at least one element was read.
    ''' </summary>
    Private Function FillFormInfo(ByVal ManagedMode As EManagedMode) As Boolean
        Dim SECount As Integer
        Dim EnableFunctions As Boolean

        ModelFilter.InitModelFilter(ManagedMode, _ToolCommandHandler.SEApplication)

        ' The question is asked before the read, so the user's answer can change how
        ' ReadDataFromSE reads the assembly.
        If Elements.CheckPerformanceLimit(_ToolCommandHandler.SEApplication, ManagedMode, Elements.MaximalAsmLevelToRead) Then
            AskPerformance()
        End If

        ObjectListView1.Items.Clear()

        SECount = ReadDataFromSE(ManagedMode, _ToolCommandHandler.SEApplication, Elements, EnableFunctions)

        ModelFilter.AddFoundTypesInAssembly(Elements)

        If SECount > 0 Then
            ObjectListViewHelper.FillListViewData(ManagedMode, Elements, ObjectListView1)
            ButtonsEnable(EnableFunctions, Elements.TopIsAssembly)
            InitFilterDropDown(TSBFilter, _ToolCommandHandler.ToolNls)
            InitFilterDropDownEvents()
            ToolStripSummary.Text = _ToolCommandHandler.ToolNls.NLTranslate("Cmd1", "SummaryTotal", SECount.ToString)
        End If

        UpdateLevelColor(Elements.AllLevelsParsed)

        Return SECount > 0
    End Function

    Private Sub AskPerformance()
        Dim NLIdx As Integer
        ' Answering Yes sets DoNotActivateOccurences on Elements; No leaves it unchanged.
        If MsgBox(_ToolCommandHandler.ToolNls.GetNLString("MessageText.MessageActivateParts", NLIdx), MsgBoxStyle.Question + MsgBoxStyle.YesNo, VALRETIAToolInfo.ToolName) = MsgBoxResult.Yes Then
            Elements.DoNotActivateOccurences = True
        End If
    End Sub

    ''' <summary>
    ''' Returns the number of elements read: for an assembly the count from ReadAssemblyElements,
    ''' for any other top document always 1. EnableFunctions becomes True for a non-assembly, or for
    ''' an assembly with elements that is not in-place activated.
    ''' </summary>
    Private Function ReadDataFromSE(ByVal ManagedMode As EManagedMode, ByVal SEAppl As SolidEdgeFramework_VALRETIA.Application, ByVal Elements As ElementData, ByRef EnableFunctions As Boolean) As Integer
        Dim SECount As Integer = 0

        ToolStripSummary.Text = ""

        Elements.SetTopDocument(SEAppl, VALRETIATool.SolidEdgeVersion, ManagedMode)

        EnableFunctions = False
        ' Starts at depth 1 and, for an assembly, is replaced below by the depth actually parsed.
        ObjectListViewHelper.CurrentDisplayedAsmLevels = 1

        If Elements.TopIsAssembly Then
            InitProgress(0)
            SEAppl.ScreenUpdating = False
            SECount = Elements.ReadAssemblyElements(SEAppl)
            SEAppl.ScreenUpdating = True
            SEAppl.Interactive = True
            If SECount > 0 And Not Elements.DocumentIsInplaceActivated Then EnableFunctions = True
            ObjectListViewHelper.CurrentDisplayedAsmLevels = Elements.ParsedAssemblyLevels
        Else
            SECount = 1
            EnableFunctions = True
        End If
        ToolStripSummary.Text = SECount.ToString
        ProcessProgress.Value = 0
        Return SECount
    End Function

    Private Sub LoadTcFileToCache(ByVal SEAppl As SolidEdgeFramework_VALRETIA.Application, ByVal MInfo As BaseModelInfo, ByVal FInfo As BaseFileInfo)
        ' Only a draft missing from the local cache is downloaded, by item and revision ID; a
        ' failed download is swallowed, and the file then stays missing.
        If Not FInfo.FileExists Then
            Try
                If Not FInfo.FileExists Then
                    SEAppl.SolidEdgeTCE.CheckOutDocumentsFromTeamCenterServer(MInfo.ItemID, MInfo.RevID, True, FInfo.FileName, CType(1, SolidEdgeFramework_VALRETIA.DocumentDownloadLevel))
                End If
            Catch ex As Exception

            End Try
        End If
    End Sub

    Private Sub AddToPostActionList(ByVal FInfo As BaseFileInfo)
        Try
            ' A draft counts as available if the file info reports it or the full path exists on
            ' disk; missing files are skipped.
            If FInfo.FileExists Or System.IO.File.Exists(FInfo.FullFileName) Then
                ToolBase.ToolPostActionInfo.DoPostAction = True
                ToolBase.ToolPostActionInfo.DraftsToOpen.Add(FInfo.FullFileName)
            End If
        Catch ex As Exception

        End Try
    End Sub

End Class
