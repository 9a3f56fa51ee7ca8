namespace VALRETIA.SETool.CamModeler
{
    internal partial class MainForm
    {
        private System.ComponentModel.IContainer components;
        private Qios.DevSuite.Components.Ribbon.QRibbon qRibbonCAMModel;
        private Qios.DevSuite.Components.Ribbon.QRibbonPage qRibbonPageHome;
        private Qios.DevSuite.Components.Ribbon.QRibbonPanel qRibbonPanelRead;
        private Qios.DevSuite.Components.Ribbon.QRibbonItem qRibbonItemScanDim;
        private System.Windows.Forms.ColumnHeader columnHeader1;
        private System.Windows.Forms.ColumnHeader columnHeader2;
        private System.Windows.Forms.ColumnHeader columnHeader3;
        private System.Windows.Forms.ColumnHeader columnHeader4;
        private System.Windows.Forms.ColumnHeader columnHeader5;
        private System.Windows.Forms.ColumnHeader columnHeader6;
        private System.Windows.Forms.ColumnHeader columnHeader7;
        private System.Windows.Forms.ColumnHeader columnHeader8;
        private Qios.DevSuite.Components.Ribbon.QRibbonPage qRibbonPageOptions;
        private Qios.DevSuite.Components.Ribbon.QRibbonPanel qRibbonPanelDialog;
        private System.Windows.Forms.CheckBox cbxShowUnits;
        private System.Windows.Forms.ImageList imageList1;
        private Qios.DevSuite.Components.Ribbon.QRibbonPanel qRibbonPanelFilter;
        private Qios.DevSuite.Components.Ribbon.QRibbonItem qRibbonItemCheckClassAndTol;
        private Qios.DevSuite.Components.Ribbon.QRibbonItem qRibbonItemCheckTol;
        private Qios.DevSuite.Components.Ribbon.QRibbonItem qRibbonItemCheckClass;
        private System.Windows.Forms.StatusStrip statusStripMainForm;
        private System.Windows.Forms.GroupBox groupBox1;
        private Qios.DevSuite.Components.Ribbon.QRibbonItem qRibbonItemCheckClear;
        private Qios.DevSuite.Components.Ribbon.QRibbonPanel qRibbonPanelCalcOptions;
        private System.Windows.Forms.RadioButton radioButtonMax;
        private System.Windows.Forms.RadioButton radioButtonMittel;
        private System.Windows.Forms.RadioButton radioButtonMin;
        private Qios.DevSuite.Components.QCompositeGroup qCompositeGroupCalcOpts;
        private Qios.DevSuite.Components.QCompositeItemControl qCompositeItemControlMax;
        private Qios.DevSuite.Components.QCompositeItemControl qCompositeItemControlMid;
        private Qios.DevSuite.Components.QCompositeItemControl qCompositeItemControlMin;
        private System.Windows.Forms.ComboBox cboListView;
        private Qios.DevSuite.Components.QCompositeItemControl qCompositeItemControlNOP;
        private System.Windows.Forms.RadioButton radioButtonNOP;
        private Qios.DevSuite.Components.Ribbon.QRibbonPanel qRibbonPanelNext;
        private Qios.DevSuite.Components.Ribbon.QRibbonItem qRibbonItemShowExport;
        private Qios.DevSuite.Components.Ribbon.QRibbonPanel qRibbonPanelExportOpt;
        private Qios.DevSuite.Components.QCompositeGroup qCompositeGroupOutLinDec;
        public System.Windows.Forms.ToolStripProgressBar toolStripProgressBar;
        private ListViewNF listViewNF1;
        public Qios.DevSuite.Components.Ribbon.QRibbonItem qRibbonFloat;
        private System.Windows.Forms.ImageList imageListFloat;
        private System.Windows.Forms.ToolStripStatusLabel toolStripStatusLabel;
        private System.Windows.Forms.CheckBox cbxShowAllDims;
        protected Qios.DevSuite.Components.Ribbon.QRibbonPanel qRibbonPanelListOptions;
        private Qios.DevSuite.Components.Ribbon.QRibbonPage qRibbonPageSave;
        private Qios.DevSuite.Components.Ribbon.QRibbonPanel qRibbonPanelSave;
        private Qios.DevSuite.Components.Ribbon.QRibbonItem qRibbonItemSaveModel;
        private Qios.DevSuite.Components.Ribbon.QRibbonPanel qRibbonPanelTarget;
        private System.Windows.Forms.CheckBox cbxSaveToSamePath;
        private Qios.DevSuite.Components.QCompositeGroup qCompositeGroupTarget;
        private Qios.DevSuite.Components.QCompositeGroup qCompositeGroupPath;
        private Qios.DevSuite.Components.QCompositeText qLabelFolder;
        private Qios.DevSuite.Components.QCompositeGroup qCompositeGroupFile;
        internal System.Windows.Forms.TextBox tbxOutPath;
        internal System.Windows.Forms.TextBox tbxUserFileSuffix;
        private Qios.DevSuite.Components.QCompositeText qLabelTextFile;
        private Qios.DevSuite.Components.QCompositeItemControl qControlUserFileSuffix;
        private System.Windows.Forms.ComboBox cboExportFileType;
        private Qios.DevSuite.Components.QCompositeItemControl qControlCbxPath;
        private Qios.DevSuite.Components.QCompositeGroup qCompositeGroupPath2;
        private Qios.DevSuite.Components.QCompositeItemControl qCompositeItemOutPath;
        private Qios.DevSuite.Components.QCompositeButton qBtnSearchFolder;
        private System.Windows.Forms.ComboBox cboSuffix;
        private Qios.DevSuite.Components.QCompositeItemControl qControlCboFileSuffix;
        private System.Windows.Forms.ComboBox cboFileSuffix;
        private Qios.DevSuite.Components.QCompositeItemControl qControlCboFileTypes;
        private System.Windows.Forms.ComboBox cboFileTypes;
        private Qios.DevSuite.Components.QCompositeText qCompositeTextResultFile;
        private Qios.DevSuite.Components.Ribbon.QRibbonPanel qRibbonPanelComment;
        private Qios.DevSuite.Components.QCompositeItemInputBox qCompositeItemInputBoxComment;
        private System.Windows.Forms.ToolTip toolTip1;
        private Qios.DevSuite.Components.Ribbon.QRibbonPanel qRibbonPanelDisplayOpts;
        private Qios.DevSuite.Components.QCompositeItemControl qCompositeItemControlSynchOption;
        private System.Windows.Forms.CheckBox cbxDoSynch;
        private Qios.DevSuite.Components.QCompositeItemControl qCompositeItemControlDispUnits;
        private Qios.DevSuite.Components.QCompositeItemControl qCompositeItemControlAllDims;
        private Qios.DevSuite.Components.QCompositeGroup qCompositeGroup1;
        private Qios.DevSuite.Components.Ribbon.QRibbonItem qRibbonItemPerform;
        private Qios.DevSuite.Components.Ribbon.QRibbonItem qRibbonItemRestore;
        private Qios.DevSuite.Components.Ribbon.QRibbonItemGroup qRibbonItemGroupLinPrec;
        private Qios.DevSuite.Components.QCompositeText qCompositeTextLinPrec;
        private Qios.DevSuite.Components.Ribbon.QRibbonItemGroup qRibbonItemGroupLinTolPrec;
        private Qios.DevSuite.Components.Ribbon.QRibbonItemGroup qRibbonItemGroupAngPrec;
        private Qios.DevSuite.Components.Ribbon.QRibbonItemGroup qRibbonItemGroupAngTolPrec;
        private Qios.DevSuite.Components.Ribbon.QRibbonInputBoxItem qRibbonInputBoxLinPrec;
        private Qios.DevSuite.Components.QCompositeText qCompositeTextLinTolPrec;
        private Qios.DevSuite.Components.Ribbon.QRibbonInputBoxItem qRibbonInputBoxLinTolPrec;
        private Qios.DevSuite.Components.QCompositeText qCompositeTextAngPrec;
        private Qios.DevSuite.Components.Ribbon.QRibbonInputBoxItem qRibbonInputBoxAngPrec;
        private Qios.DevSuite.Components.QCompositeText qCompositeTextAngTolPrec;
        private Qios.DevSuite.Components.Ribbon.QRibbonInputBoxItem qRibbonInputBoxAngTolPrec;
        private Qios.DevSuite.Components.Ribbon.QRibbonItemGroup qRibbonItemGroupOutLinDim;
        private Qios.DevSuite.Components.QCompositeText qCompositeTextOutLinPrec;
        private Qios.DevSuite.Components.Ribbon.QRibbonInputBoxItem qRibbonInputBoxOutLinPrec;
        private Qios.DevSuite.Components.Ribbon.QRibbonItemGroup qRibbonItemGroupOutAngDim;
        private Qios.DevSuite.Components.QCompositeText qCompositeTextOutAngPrec;
        private Qios.DevSuite.Components.Ribbon.QRibbonInputBoxItem qRibbonInputBoxOutAngPrec;
        private Qios.DevSuite.Components.Ribbon.QRibbonSeparator qRibbonSeparator1;
        private Qios.DevSuite.Components.Ribbon.QRibbonPanel qRibbonPanelStore;
        private Qios.DevSuite.Components.Ribbon.QRibbonItem qRibbonItemSaveCalculations;
        private Qios.DevSuite.Components.Ribbon.QRibbonItem qRibbonItemClearCalculations;
        private System.Windows.Forms.ColumnHeader columnHeader9;
        private System.Windows.Forms.ImageList imageList32;
        private System.Windows.Forms.ImageList imageList24;
        private System.Windows.Forms.CheckBox cbxIconSize;
        private Qios.DevSuite.Components.QCompositeItem qCompositeItem1;
        private Qios.DevSuite.Components.QCompositeItemControl qCompositeItemControlIconSize;

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(MainForm));
            this.qRibbonCAMModel = new Qios.DevSuite.Components.Ribbon.QRibbon();
            this.qRibbonPageHome = new Qios.DevSuite.Components.Ribbon.QRibbonPage();
            this.qRibbonPanelRead = new Qios.DevSuite.Components.Ribbon.QRibbonPanel();
            this.qRibbonItemScanDim = new Qios.DevSuite.Components.Ribbon.QRibbonItem();
            this.qRibbonPanelFilter = new Qios.DevSuite.Components.Ribbon.QRibbonPanel();
            this.qRibbonItemCheckClassAndTol = new Qios.DevSuite.Components.Ribbon.QRibbonItem();
            this.qRibbonItemCheckTol = new Qios.DevSuite.Components.Ribbon.QRibbonItem();
            this.qRibbonItemCheckClass = new Qios.DevSuite.Components.Ribbon.QRibbonItem();
            this.qRibbonItemCheckClear = new Qios.DevSuite.Components.Ribbon.QRibbonItem();
            this.qRibbonPanelCalcOptions = new Qios.DevSuite.Components.Ribbon.QRibbonPanel();
            this.qCompositeGroupCalcOpts = new Qios.DevSuite.Components.QCompositeGroup();
            this.qCompositeItemControlNOP = new Qios.DevSuite.Components.QCompositeItemControl();
            this.radioButtonNOP = new System.Windows.Forms.RadioButton();
            this.qCompositeItemControlMax = new Qios.DevSuite.Components.QCompositeItemControl();
            this.radioButtonMax = new System.Windows.Forms.RadioButton();
            this.qCompositeItemControlMid = new Qios.DevSuite.Components.QCompositeItemControl();
            this.radioButtonMittel = new System.Windows.Forms.RadioButton();
            this.qCompositeItemControlMin = new Qios.DevSuite.Components.QCompositeItemControl();
            this.radioButtonMin = new System.Windows.Forms.RadioButton();
            this.qRibbonPanelStore = new Qios.DevSuite.Components.Ribbon.QRibbonPanel();
            this.qRibbonItemSaveCalculations = new Qios.DevSuite.Components.Ribbon.QRibbonItem();
            this.qRibbonItemClearCalculations = new Qios.DevSuite.Components.Ribbon.QRibbonItem();
            this.qRibbonPanelNext = new Qios.DevSuite.Components.Ribbon.QRibbonPanel();
            this.qRibbonItemShowExport = new Qios.DevSuite.Components.Ribbon.QRibbonItem();
            this.qRibbonItemPerform = new Qios.DevSuite.Components.Ribbon.QRibbonItem();
            this.qRibbonItemRestore = new Qios.DevSuite.Components.Ribbon.QRibbonItem();
            this.qRibbonPageSave = new Qios.DevSuite.Components.Ribbon.QRibbonPage();
            this.qRibbonPanelTarget = new Qios.DevSuite.Components.Ribbon.QRibbonPanel();
            this.qCompositeGroupTarget = new Qios.DevSuite.Components.QCompositeGroup();
            this.qCompositeGroupPath = new Qios.DevSuite.Components.QCompositeGroup();
            this.qLabelFolder = new Qios.DevSuite.Components.QCompositeText();
            this.qControlCbxPath = new Qios.DevSuite.Components.QCompositeItemControl();
            this.cbxSaveToSamePath = new System.Windows.Forms.CheckBox();
            this.qCompositeGroupPath2 = new Qios.DevSuite.Components.QCompositeGroup();
            this.qCompositeItemOutPath = new Qios.DevSuite.Components.QCompositeItemControl();
            this.tbxOutPath = new System.Windows.Forms.TextBox();
            this.qBtnSearchFolder = new Qios.DevSuite.Components.QCompositeButton();
            this.qCompositeTextResultFile = new Qios.DevSuite.Components.QCompositeText();
            this.qCompositeGroupFile = new Qios.DevSuite.Components.QCompositeGroup();
            this.qLabelTextFile = new Qios.DevSuite.Components.QCompositeText();
            this.qControlCboFileSuffix = new Qios.DevSuite.Components.QCompositeItemControl();
            this.cboFileSuffix = new System.Windows.Forms.ComboBox();
            this.qControlUserFileSuffix = new Qios.DevSuite.Components.QCompositeItemControl();
            this.tbxUserFileSuffix = new System.Windows.Forms.TextBox();
            this.qControlCboFileTypes = new Qios.DevSuite.Components.QCompositeItemControl();
            this.cboFileTypes = new System.Windows.Forms.ComboBox();
            this.qRibbonPanelComment = new Qios.DevSuite.Components.Ribbon.QRibbonPanel();
            this.qCompositeItemInputBoxComment = new Qios.DevSuite.Components.QCompositeItemInputBox();
            this.qRibbonPanelSave = new Qios.DevSuite.Components.Ribbon.QRibbonPanel();
            this.qRibbonItemSaveModel = new Qios.DevSuite.Components.Ribbon.QRibbonItem();
            this.qRibbonPageOptions = new Qios.DevSuite.Components.Ribbon.QRibbonPage();
            this.qRibbonPanelDialog = new Qios.DevSuite.Components.Ribbon.QRibbonPanel();
            this.qRibbonFloat = new Qios.DevSuite.Components.Ribbon.QRibbonItem();
            this.qRibbonPanelListOptions = new Qios.DevSuite.Components.Ribbon.QRibbonPanel();
            this.qRibbonItemGroupLinPrec = new Qios.DevSuite.Components.Ribbon.QRibbonItemGroup();
            this.qCompositeTextLinPrec = new Qios.DevSuite.Components.QCompositeText();
            this.qRibbonInputBoxLinPrec = new Qios.DevSuite.Components.Ribbon.QRibbonInputBoxItem();
            this.qRibbonItemGroupLinTolPrec = new Qios.DevSuite.Components.Ribbon.QRibbonItemGroup();
            this.qCompositeTextLinTolPrec = new Qios.DevSuite.Components.QCompositeText();
            this.qRibbonInputBoxLinTolPrec = new Qios.DevSuite.Components.Ribbon.QRibbonInputBoxItem();
            this.qRibbonItemGroupAngPrec = new Qios.DevSuite.Components.Ribbon.QRibbonItemGroup();
            this.qCompositeTextAngPrec = new Qios.DevSuite.Components.QCompositeText();
            this.qRibbonInputBoxAngPrec = new Qios.DevSuite.Components.Ribbon.QRibbonInputBoxItem();
            this.qRibbonItemGroupAngTolPrec = new Qios.DevSuite.Components.Ribbon.QRibbonItemGroup();
            this.qCompositeTextAngTolPrec = new Qios.DevSuite.Components.QCompositeText();
            this.qRibbonInputBoxAngTolPrec = new Qios.DevSuite.Components.Ribbon.QRibbonInputBoxItem();
            this.qRibbonPanelExportOpt = new Qios.DevSuite.Components.Ribbon.QRibbonPanel();
            this.qRibbonItemGroupOutLinDim = new Qios.DevSuite.Components.Ribbon.QRibbonItemGroup();
            this.qCompositeTextOutLinPrec = new Qios.DevSuite.Components.QCompositeText();
            this.qRibbonInputBoxOutLinPrec = new Qios.DevSuite.Components.Ribbon.QRibbonInputBoxItem();
            this.qRibbonItemGroupOutAngDim = new Qios.DevSuite.Components.Ribbon.QRibbonItemGroup();
            this.qCompositeTextOutAngPrec = new Qios.DevSuite.Components.QCompositeText();
            this.qRibbonInputBoxOutAngPrec = new Qios.DevSuite.Components.Ribbon.QRibbonInputBoxItem();
            this.qRibbonPanelDisplayOpts = new Qios.DevSuite.Components.Ribbon.QRibbonPanel();
            this.qCompositeItemControlSynchOption = new Qios.DevSuite.Components.QCompositeItemControl();
            this.cbxDoSynch = new System.Windows.Forms.CheckBox();
            this.qRibbonSeparator1 = new Qios.DevSuite.Components.Ribbon.QRibbonSeparator();
            this.qCompositeItemControlDispUnits = new Qios.DevSuite.Components.QCompositeItemControl();
            this.cbxShowUnits = new System.Windows.Forms.CheckBox();
            this.qCompositeItemControlAllDims = new Qios.DevSuite.Components.QCompositeItemControl();
            this.cbxShowAllDims = new System.Windows.Forms.CheckBox();
            this.qCompositeItemControlIconSize = new Qios.DevSuite.Components.QCompositeItemControl();
            this.cbxIconSize = new System.Windows.Forms.CheckBox();
            this.qCompositeGroupOutLinDec = new Qios.DevSuite.Components.QCompositeGroup();
            this.qCompositeGroup1 = new Qios.DevSuite.Components.QCompositeGroup();
            this.groupBox1 = new System.Windows.Forms.GroupBox();
            this.imageList1 = new System.Windows.Forms.ImageList(this.components);
            this.statusStripMainForm = new System.Windows.Forms.StatusStrip();
            this.toolStripStatusLabel = new System.Windows.Forms.ToolStripStatusLabel();
            this.toolStripProgressBar = new System.Windows.Forms.ToolStripProgressBar();
            this.cboListView = new System.Windows.Forms.ComboBox();
            this.imageListFloat = new System.Windows.Forms.ImageList(this.components);
            this.cboExportFileType = new System.Windows.Forms.ComboBox();
            this.cboSuffix = new System.Windows.Forms.ComboBox();
            this.toolTip1 = new System.Windows.Forms.ToolTip(this.components);
            this.imageList32 = new System.Windows.Forms.ImageList(this.components);
            this.imageList24 = new System.Windows.Forms.ImageList(this.components);
            this.listViewNF1 = new ListViewNF();
            this.columnHeader1 = new System.Windows.Forms.ColumnHeader();
            this.columnHeader2 = new System.Windows.Forms.ColumnHeader();
            this.columnHeader3 = new System.Windows.Forms.ColumnHeader();
            this.columnHeader4 = new System.Windows.Forms.ColumnHeader();
            this.columnHeader5 = new System.Windows.Forms.ColumnHeader();
            this.columnHeader6 = new System.Windows.Forms.ColumnHeader();
            this.columnHeader7 = new System.Windows.Forms.ColumnHeader();
            this.columnHeader8 = new System.Windows.Forms.ColumnHeader();
            this.columnHeader9 = new System.Windows.Forms.ColumnHeader();
            this.qCompositeItem1 = new Qios.DevSuite.Components.QCompositeItem();
            ((System.ComponentModel.ISupportInitialize)(this.qRibbonCAMModel)).BeginInit();
            this.qRibbonCAMModel.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.qRibbonPageHome)).BeginInit();
            this.qRibbonPageHome.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.qRibbonPageSave)).BeginInit();
            this.qRibbonPageSave.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.qRibbonPageOptions)).BeginInit();
            this.qRibbonPageOptions.SuspendLayout();
            this.statusStripMainForm.SuspendLayout();
            this.SuspendLayout();
            // 
            // qRibbonCAMModel
            // 
            this.qRibbonCAMModel.ActiveTabPage = this.qRibbonPageHome;
            this.qRibbonCAMModel.ChildWindowConfiguration.AnimateShowType = Qios.DevSuite.Components.QMenuAnimationType.None;
            this.qRibbonCAMModel.Controls.Add(this.qRibbonPageHome);
            this.qRibbonCAMModel.Controls.Add(this.qRibbonPageSave);
            this.qRibbonCAMModel.Controls.Add(this.qRibbonPageOptions);
            this.qRibbonCAMModel.Cursor = System.Windows.Forms.Cursors.Default;
            this.qRibbonCAMModel.Dock = System.Windows.Forms.DockStyle.Top;
            this.qRibbonCAMModel.Location = new System.Drawing.Point(0, 0);
            this.qRibbonCAMModel.Name = "qRibbonCAMModel";
            this.qRibbonCAMModel.PersistGuid = new System.Guid("842b7588-8589-48a2-9edc-8a6719ed9e19");
            this.qRibbonCAMModel.Size = new System.Drawing.Size(644, 185);
            this.qRibbonCAMModel.TabIndex = 0;
            this.qRibbonCAMModel.TabStripConfiguration.HelpButtonVisible = false;
            this.qRibbonCAMModel.TabStripConfiguration.MdiCloseButtonVisible = false;
            this.qRibbonCAMModel.TabStripConfiguration.MdiMinimizeButtonVisible = false;
            this.qRibbonCAMModel.TabStripConfiguration.MdiRestoreButtonVisible = false;
            this.qRibbonCAMModel.TabStripConfiguration.NavigationAreaContentAlignment = Qios.DevSuite.Components.QContentAlignment.Near;
            this.qRibbonCAMModel.TabStripConfiguration.ScrollBehavior = Qios.DevSuite.Components.QTabStripScrollBehaviors.ScrollButtons;
            this.qRibbonCAMModel.Text = "CAM Modeler";
            this.qRibbonCAMModel.ToolTipConfiguration.AnimateWindow = false;
            this.qRibbonCAMModel.ToolTipConfiguration.AutoPopDelay = 5000;
            this.qRibbonCAMModel.ToolTipConfiguration.FlipWindow = false;
            // 
            // qRibbonPageHome
            // 
            this.qRibbonPageHome.ButtonOrder = 0;
            this.qRibbonPageHome.CausesValidation = false;
            this.qRibbonPageHome.Cursor = System.Windows.Forms.Cursors.Default;
            this.qRibbonPageHome.Items.Add(this.qRibbonPanelRead);
            this.qRibbonPageHome.Items.Add(this.qRibbonPanelFilter);
            this.qRibbonPageHome.Items.Add(this.qRibbonPanelCalcOptions);
            this.qRibbonPageHome.Items.Add(this.qRibbonPanelStore);
            this.qRibbonPageHome.Items.Add(this.qRibbonPanelNext);
            this.qRibbonPageHome.Location = new System.Drawing.Point(2, 31);
            this.qRibbonPageHome.Name = "qRibbonPageHome";
            this.qRibbonPageHome.PersistGuid = new System.Guid("afe2161e-6119-46fb-9e67-7260d22b3e25");
            this.qRibbonPageHome.Size = new System.Drawing.Size(638, 150);
            this.qRibbonPageHome.Text = "Maße";
            this.qRibbonPageHome.ToolTipConfiguration.FlipWindow = true;
            // 
            // qRibbonPanelRead
            // 
            this.qRibbonPanelRead.Configuration.CaptionConfiguration.ShowDialogConfiguration.Visible = Qios.DevSuite.Components.QTristateBool.False;
            this.qRibbonPanelRead.Configuration.CollapsedConfiguration.IconConfiguration.IconSize = new System.Drawing.Size(32, 32);
            this.qRibbonPanelRead.Icon = ((System.Drawing.Icon)(resources.GetObject("qRibbonPanelRead.Icon")));
            this.qRibbonPanelRead.Items.Add(this.qRibbonItemScanDim);
            this.qRibbonPanelRead.Title = "Einlesen";
            // 
            // qRibbonItemScanDim
            // 
            this.qRibbonItemScanDim.Configuration.IconConfiguration.IconSize = new System.Drawing.Size(48, 48);
            this.qRibbonItemScanDim.Icon = ((System.Drawing.Icon)(resources.GetObject("qRibbonItemScanDim.Icon")));
            this.qRibbonItemScanDim.ItemActivated += new Qios.DevSuite.Components.QCompositeEventHandler(this.QRibbonItemScanDim_ItemActivated);
            // 
            // qRibbonPanelFilter
            // 
            this.qRibbonPanelFilter.Configuration.CaptionConfiguration.ShowDialogConfiguration.Visible = Qios.DevSuite.Components.QTristateBool.False;
            this.qRibbonPanelFilter.Configuration.CollapsedConfiguration.IconConfiguration.IconSize = new System.Drawing.Size(32, 32);
            this.qRibbonPanelFilter.Icon = ((System.Drawing.Icon)(resources.GetObject("qRibbonPanelFilter.Icon")));
            this.qRibbonPanelFilter.Items.Add(this.qRibbonItemCheckClassAndTol);
            this.qRibbonPanelFilter.Items.Add(this.qRibbonItemCheckTol);
            this.qRibbonPanelFilter.Items.Add(this.qRibbonItemCheckClass);
            this.qRibbonPanelFilter.Items.Add(this.qRibbonItemCheckClear);
            this.qRibbonPanelFilter.Title = "Export Filter";
            // 
            // qRibbonItemCheckClassAndTol
            // 
            this.qRibbonItemCheckClassAndTol.Configuration.IconConfiguration.IconSize = new System.Drawing.Size(48, 48);
            this.qRibbonItemCheckClassAndTol.Icon = ((System.Drawing.Icon)(resources.GetObject("qRibbonItemCheckClassAndTol.Icon")));
            this.qRibbonItemCheckClassAndTol.ItemActivated += new Qios.DevSuite.Components.QCompositeEventHandler(this.qRibbonItemCheckClassAndTol_ItemActivated);
            // 
            // qRibbonItemCheckTol
            // 
            this.qRibbonItemCheckTol.Configuration.IconConfiguration.IconSize = new System.Drawing.Size(48, 48);
            this.qRibbonItemCheckTol.Icon = ((System.Drawing.Icon)(resources.GetObject("qRibbonItemCheckTol.Icon")));
            this.qRibbonItemCheckTol.ItemActivated += new Qios.DevSuite.Components.QCompositeEventHandler(this.qRibbonItemCheckTol_ItemActivated);
            // 
            // qRibbonItemCheckClass
            // 
            this.qRibbonItemCheckClass.Configuration.IconConfiguration.IconSize = new System.Drawing.Size(48, 48);
            this.qRibbonItemCheckClass.Icon = ((System.Drawing.Icon)(resources.GetObject("qRibbonItemCheckClass.Icon")));
            this.qRibbonItemCheckClass.ItemActivated += new Qios.DevSuite.Components.QCompositeEventHandler(this.qRibbonItemCheckClass_ItemActivated);
            // 
            // qRibbonItemCheckClear
            // 
            this.qRibbonItemCheckClear.Configuration.IconConfiguration.IconSize = new System.Drawing.Size(48, 48);
            this.qRibbonItemCheckClear.Icon = ((System.Drawing.Icon)(resources.GetObject("qRibbonItemCheckClear.Icon")));
            this.qRibbonItemCheckClear.ItemActivated += new Qios.DevSuite.Components.QCompositeEventHandler(this.qRibbonItemCheckClear_ItemActivated);
            // 
            // qRibbonPanelCalcOptions
            // 
            this.qRibbonPanelCalcOptions.Configuration.CaptionConfiguration.ShowDialogConfiguration.Visible = Qios.DevSuite.Components.QTristateBool.False;
            this.qRibbonPanelCalcOptions.Configuration.ItemAreaConfiguration.ShrinkVertical = false;
            this.qRibbonPanelCalcOptions.Configuration.ShrinkVertical = false;
            this.qRibbonPanelCalcOptions.Icon = ((System.Drawing.Icon)(resources.GetObject("qRibbonPanelCalcOptions.Icon")));
            this.qRibbonPanelCalcOptions.Items.Add(this.qCompositeGroupCalcOpts);
            this.qRibbonPanelCalcOptions.Title = "Option Rechenwert";
            // 
            // qCompositeGroupCalcOpts
            // 
            this.qCompositeGroupCalcOpts.Configuration.Direction = Qios.DevSuite.Components.QPartDirection.Vertical;
            this.qCompositeGroupCalcOpts.Configuration.Layout = Qios.DevSuite.Components.QCompositeItemLayout.Table;
            this.qCompositeGroupCalcOpts.Configuration.Padding = new Qios.DevSuite.Components.QPadding(7, 1, 1, 1);
            this.qCompositeGroupCalcOpts.Items.Add(this.qCompositeItemControlNOP);
            this.qCompositeGroupCalcOpts.Items.Add(this.qCompositeItemControlMax);
            this.qCompositeGroupCalcOpts.Items.Add(this.qCompositeItemControlMid);
            this.qCompositeGroupCalcOpts.Items.Add(this.qCompositeItemControlMin);
            // 
            // qCompositeItemControlNOP
            // 
            this.qCompositeItemControlNOP.Control = this.radioButtonNOP;
            this.qCompositeItemControlNOP.ControlSize = new System.Drawing.Size(28, 17);
            // 
            // radioButtonNOP
            // 
            this.radioButtonNOP.AutoSize = true;
            this.radioButtonNOP.BackColor = System.Drawing.Color.Transparent;
            this.radioButtonNOP.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.radioButtonNOP.Location = new System.Drawing.Point(325, 7);
            this.radioButtonNOP.Name = "radioButtonNOP";
            this.radioButtonNOP.Size = new System.Drawing.Size(28, 17);
            this.radioButtonNOP.TabIndex = 4;
            this.radioButtonNOP.TabStop = true;
            this.radioButtonNOP.Text = "-";
            this.radioButtonNOP.UseVisualStyleBackColor = false;
            this.radioButtonNOP.Click += new System.EventHandler(this.RadioButtonNOP_Click);
            // 
            // qCompositeItemControlMax
            // 
            this.qCompositeItemControlMax.Control = this.radioButtonMax;
            this.qCompositeItemControlMax.ControlSize = new System.Drawing.Size(79, 17);
            // 
            // radioButtonMax
            // 
            this.radioButtonMax.AutoSize = true;
            this.radioButtonMax.BackColor = System.Drawing.Color.Transparent;
            this.radioButtonMax.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.radioButtonMax.Location = new System.Drawing.Point(325, 26);
            this.radioButtonMax.Name = "radioButtonMax";
            this.radioButtonMax.Size = new System.Drawing.Size(79, 17);
            this.radioButtonMax.TabIndex = 3;
            this.radioButtonMax.TabStop = true;
            this.radioButtonMax.Text = "Höchstmaß";
            this.radioButtonMax.UseVisualStyleBackColor = false;
            this.radioButtonMax.Click += new System.EventHandler(this.RadioButtonMax_Click);
            // 
            // qCompositeItemControlMid
            // 
            this.qCompositeItemControlMid.Control = this.radioButtonMittel;
            this.qCompositeItemControlMid.ControlSize = new System.Drawing.Size(74, 17);
            // 
            // radioButtonMittel
            // 
            this.radioButtonMittel.AutoSize = true;
            this.radioButtonMittel.BackColor = System.Drawing.Color.Transparent;
            this.radioButtonMittel.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.radioButtonMittel.Location = new System.Drawing.Point(325, 45);
            this.radioButtonMittel.Name = "radioButtonMittel";
            this.radioButtonMittel.Size = new System.Drawing.Size(74, 17);
            this.radioButtonMittel.TabIndex = 4;
            this.radioButtonMittel.TabStop = true;
            this.radioButtonMittel.Text = "Mittenmaß";
            this.radioButtonMittel.UseVisualStyleBackColor = false;
            this.radioButtonMittel.Click += new System.EventHandler(this.RadioButtonMittel_Click);
            // 
            // qCompositeItemControlMin
            // 
            this.qCompositeItemControlMin.Control = this.radioButtonMin;
            this.qCompositeItemControlMin.ControlSize = new System.Drawing.Size(82, 17);
            // 
            // radioButtonMin
            // 
            this.radioButtonMin.AutoSize = true;
            this.radioButtonMin.BackColor = System.Drawing.Color.Transparent;
            this.radioButtonMin.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.radioButtonMin.Location = new System.Drawing.Point(325, 64);
            this.radioButtonMin.Name = "radioButtonMin";
            this.radioButtonMin.Size = new System.Drawing.Size(82, 17);
            this.radioButtonMin.TabIndex = 5;
            this.radioButtonMin.TabStop = true;
            this.radioButtonMin.Text = "Mindestmaß";
            this.radioButtonMin.UseVisualStyleBackColor = false;
            this.radioButtonMin.Click += new System.EventHandler(this.RadioButtonMin_Click);
            // 
            // qRibbonPanelStore
            // 
            this.qRibbonPanelStore.Configuration.CaptionConfiguration.ShowDialogConfiguration.Visible = Qios.DevSuite.Components.QTristateBool.False;
            this.qRibbonPanelStore.Configuration.ItemAreaConfiguration.Direction = Qios.DevSuite.Components.QPartDirection.Vertical;
            this.qRibbonPanelStore.Icon = ((System.Drawing.Icon)(resources.GetObject("qRibbonPanelStore.Icon")));
            this.qRibbonPanelStore.Items.Add(this.qRibbonItemSaveCalculations);
            this.qRibbonPanelStore.Items.Add(this.qRibbonItemClearCalculations);
            this.qRibbonPanelStore.Title = "Speichern";
            // 
            // qRibbonItemSaveCalculations
            // 
            this.qRibbonItemSaveCalculations.Configuration.IconConfiguration.IconSize = new System.Drawing.Size(32, 32);
            this.qRibbonItemSaveCalculations.Icon = ((System.Drawing.Icon)(resources.GetObject("qRibbonItemSaveCalculations.Icon")));
            this.qRibbonItemSaveCalculations.ItemActivated += new Qios.DevSuite.Components.QCompositeEventHandler(this.QRibbonItemSaveCalculations_ItemActivated);
            // 
            // qRibbonItemClearCalculations
            // 
            this.qRibbonItemClearCalculations.Configuration.IconConfiguration.IconSize = new System.Drawing.Size(32, 32);
            this.qRibbonItemClearCalculations.Icon = ((System.Drawing.Icon)(resources.GetObject("qRibbonItemClearCalculations.Icon")));
            this.qRibbonItemClearCalculations.Title = "";
            this.qRibbonItemClearCalculations.ItemActivated += new Qios.DevSuite.Components.QCompositeEventHandler(this.QRibbonItemClearCalculations_ItemActivated);
            // 
            // qRibbonPanelNext
            // 
            this.qRibbonPanelNext.Configuration.CaptionConfiguration.ShowDialogConfiguration.Visible = Qios.DevSuite.Components.QTristateBool.False;
            this.qRibbonPanelNext.Configuration.CaptionConfiguration.Visible = Qios.DevSuite.Components.QTristateBool.True;
            this.qRibbonPanelNext.Configuration.CollapsedConfiguration.HasHotState = Qios.DevSuite.Components.QTristateBool.False;
            this.qRibbonPanelNext.Configuration.ItemAreaConfiguration.Direction = Qios.DevSuite.Components.QPartDirection.Vertical;
            this.qRibbonPanelNext.Icon = ((System.Drawing.Icon)(resources.GetObject("qRibbonPanelNext.Icon")));
            this.qRibbonPanelNext.Items.Add(this.qRibbonItemShowExport);
            this.qRibbonPanelNext.Items.Add(this.qRibbonItemPerform);
            this.qRibbonPanelNext.Items.Add(this.qRibbonItemRestore);
            this.qRibbonPanelNext.Title = "Weiter";
            // 
            // qRibbonItemShowExport
            // 
            this.qRibbonItemShowExport.Configuration.IconConfiguration.IconSize = new System.Drawing.Size(32, 32);
            this.qRibbonItemShowExport.Icon = ((System.Drawing.Icon)(resources.GetObject("qRibbonItemShowExport.Icon")));
            this.qRibbonItemShowExport.ItemActivated += new Qios.DevSuite.Components.QCompositeEventHandler(this.QRibbonGotoExportTab_ItemActivated);
            // 
            // qRibbonItemPerform
            // 
            this.qRibbonItemPerform.Configuration.IconConfiguration.IconSize = new System.Drawing.Size(32, 32);
            this.qRibbonItemPerform.Icon = ((System.Drawing.Icon)(resources.GetObject("qRibbonItemPerform.Icon")));
            this.qRibbonItemPerform.ItemActivated += new Qios.DevSuite.Components.QCompositeEventHandler(this.QRibbonItemPerform_ItemActivated);
            // 
            // qRibbonItemRestore
            // 
            this.qRibbonItemRestore.Configuration.IconConfiguration.IconSize = new System.Drawing.Size(32, 32);
            this.qRibbonItemRestore.Icon = ((System.Drawing.Icon)(resources.GetObject("qRibbonItemRestore.Icon")));
            this.qRibbonItemRestore.ItemActivated += new Qios.DevSuite.Components.QCompositeEventHandler(this.QRibbonItemRestore_ItemActivated);
            // 
            // qRibbonPageSave
            // 
            this.qRibbonPageSave.ButtonOrder = 1;
            ((Qios.DevSuite.Components.QCompositeMenuItemConfiguration)(this.qRibbonPageSave.Configuration.DefaultItemConfiguration)).IconConfiguration.IconSize = new System.Drawing.Size(48, 48);
            this.qRibbonPageSave.Items.Add(this.qRibbonPanelTarget);
            this.qRibbonPageSave.Items.Add(this.qRibbonPanelComment);
            this.qRibbonPageSave.Items.Add(this.qRibbonPanelSave);
            this.qRibbonPageSave.Location = new System.Drawing.Point(2, 31);
            this.qRibbonPageSave.Name = "qRibbonPageSave";
            this.qRibbonPageSave.PersistGuid = new System.Guid("6b9869af-ffe2-44bb-a776-f48fb243a0f9");
            this.qRibbonPageSave.Size = new System.Drawing.Size(638, 150);
            this.qRibbonPageSave.Text = "CAM Model";
            // 
            // qRibbonPanelTarget
            // 
            this.qRibbonPanelTarget.Configuration.CaptionConfiguration.ShowDialogConfiguration.Visible = Qios.DevSuite.Components.QTristateBool.False;
            this.qRibbonPanelTarget.Icon = ((System.Drawing.Icon)(resources.GetObject("qRibbonPanelTarget.Icon")));
            this.qRibbonPanelTarget.Items.Add(this.qCompositeGroupTarget);
            this.qRibbonPanelTarget.Title = "CAM Datei";
            // 
            // qCompositeGroupTarget
            // 
            this.qCompositeGroupTarget.Configuration.ScrollConfiguration.ScrollVertical = Qios.DevSuite.Components.QCompositeScrollVisibility.None;
            this.qCompositeGroupTarget.Items.Add(this.qCompositeGroupPath);
            this.qCompositeGroupTarget.Items.Add(this.qCompositeGroupFile);
            // 
            // qCompositeGroupPath
            // 
            this.qCompositeGroupPath.Configuration.Direction = Qios.DevSuite.Components.QPartDirection.Vertical;
            this.qCompositeGroupPath.Items.Add(this.qLabelFolder);
            this.qCompositeGroupPath.Items.Add(this.qControlCbxPath);
            this.qCompositeGroupPath.Items.Add(this.qCompositeGroupPath2);
            this.qCompositeGroupPath.Items.Add(this.qCompositeTextResultFile);
            // 
            // qLabelFolder
            // 
            this.qLabelFolder.Title = "Ausgabeordner";
            // 
            // qControlCbxPath
            // 
            this.qControlCbxPath.Control = this.cbxSaveToSamePath;
            this.qControlCbxPath.ControlSize = new System.Drawing.Size(205, 19);
            // 
            // cbxSaveToSamePath
            // 
            this.cbxSaveToSamePath.AutoSize = true;
            this.cbxSaveToSamePath.Location = new System.Drawing.Point(8, 26);
            this.cbxSaveToSamePath.Name = "cbxSaveToSamePath";
            this.cbxSaveToSamePath.Size = new System.Drawing.Size(205, 19);
            this.cbxSaveToSamePath.TabIndex = 7;
            this.cbxSaveToSamePath.Text = "Ausgabeordner des Teils benutzen";
            this.cbxSaveToSamePath.UseVisualStyleBackColor = true;
            this.cbxSaveToSamePath.CheckedChanged += new System.EventHandler(this.CheckSaveToSourcePath_CheckedChanged);
            // 
            // qCompositeGroupPath2
            // 
            this.qCompositeGroupPath2.Items.Add(this.qCompositeItemOutPath);
            this.qCompositeGroupPath2.Items.Add(this.qBtnSearchFolder);
            // 
            // qCompositeItemOutPath
            // 
            this.qCompositeItemOutPath.Control = this.tbxOutPath;
            this.qCompositeItemOutPath.ControlSize = new System.Drawing.Size(286, 23);
            // 
            // tbxOutPath
            // 
            this.tbxOutPath.Enabled = false;
            this.tbxOutPath.Location = new System.Drawing.Point(9, 48);
            this.tbxOutPath.Name = "tbxOutPath";
            this.tbxOutPath.Size = new System.Drawing.Size(286, 23);
            this.tbxOutPath.TabIndex = 4;
            this.tbxOutPath.Text = "TextBox1";
            this.tbxOutPath.Leave += new System.EventHandler(this.TextboxOutPath_Leave);
            // 
            // qBtnSearchFolder
            // 
            this.qBtnSearchFolder.Title = "...";
            this.qBtnSearchFolder.ItemActivated += new Qios.DevSuite.Components.QCompositeEventHandler(this.QBtnSearchFolder_ItemActivated);
            // 
            // qCompositeTextResultFile
            // 
            this.qCompositeTextResultFile.Configuration.DrawTextOptions = Qios.DevSuite.Components.QDrawTextOptions.PathEllipsis;
            this.qCompositeTextResultFile.Configuration.FontDefinition = new Qios.DevSuite.Components.QFontDefinition(null, true, false, false, false, -1F);
            this.qCompositeTextResultFile.Title = "xxxx";
            // 
            // qCompositeGroupFile
            // 
            this.qCompositeGroupFile.Configuration.Direction = Qios.DevSuite.Components.QPartDirection.Vertical;
            this.qCompositeGroupFile.Items.Add(this.qLabelTextFile);
            this.qCompositeGroupFile.Items.Add(this.qControlCboFileSuffix);
            this.qCompositeGroupFile.Items.Add(this.qControlUserFileSuffix);
            this.qCompositeGroupFile.Items.Add(this.qControlCboFileTypes);
            // 
            // qLabelTextFile
            // 
            this.qLabelTextFile.Title = "Datei Kennung";
            // 
            // qControlCboFileSuffix
            // 
            this.qControlCboFileSuffix.Control = this.cboFileSuffix;
            this.qControlCboFileSuffix.ControlSize = new System.Drawing.Size(98, 23);
            // 
            // cboFileSuffix
            // 
            this.cboFileSuffix.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboFileSuffix.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.cboFileSuffix.FormattingEnabled = true;
            this.cboFileSuffix.Items.AddRange(new object[] {
            "Auto",
            "User",
            "No"});
            this.cboFileSuffix.Location = new System.Drawing.Point(326, 26);
            this.cboFileSuffix.Name = "cboFileSuffix";
            this.cboFileSuffix.Size = new System.Drawing.Size(98, 23);
            this.cboFileSuffix.TabIndex = 10;
            this.cboFileSuffix.SelectedIndexChanged += new System.EventHandler(this.ComboFileSuffix_SelectedIndexChanged);
            // 
            // qControlUserFileSuffix
            // 
            this.qControlUserFileSuffix.Control = this.tbxUserFileSuffix;
            this.qControlUserFileSuffix.ControlSize = new System.Drawing.Size(98, 23);
            // 
            // tbxUserFileSuffix
            // 
            this.tbxUserFileSuffix.Enabled = false;
            this.tbxUserFileSuffix.Location = new System.Drawing.Point(326, 51);
            this.tbxUserFileSuffix.Name = "tbxUserFileSuffix";
            this.tbxUserFileSuffix.Size = new System.Drawing.Size(98, 23);
            this.tbxUserFileSuffix.TabIndex = 9;
            this.tbxUserFileSuffix.Text = "TextBox2";
            this.tbxUserFileSuffix.Leave += new System.EventHandler(this.TextboxUserFileSuffix_Leave);
            // 
            // qControlCboFileTypes
            // 
            this.qControlCboFileTypes.Control = this.cboFileTypes;
            this.qControlCboFileTypes.ControlSize = new System.Drawing.Size(98, 23);
            // 
            // cboFileTypes
            // 
            this.cboFileTypes.DropDownWidth = 250;
            this.cboFileTypes.FormattingEnabled = true;
            this.cboFileTypes.Items.AddRange(new object[] {
            "Part (*.par)",
            "Parasolid (*.x_t)",
            "JT (*.jt)",
            "XGL (*.xgl)",
            "ACIS (*.sat)",
            "Catia V 4  (*.model)",
            "Catia V 5 Part (*.catpart)",
            "IGES (*.igs)",
            "STEP (*.stp)",
            "STL (*.stl)",
            "XML (*.plmxml)"});
            this.cboFileTypes.Location = new System.Drawing.Point(326, 76);
            this.cboFileTypes.Name = "cboFileTypes";
            this.cboFileTypes.Size = new System.Drawing.Size(98, 23);
            this.cboFileTypes.TabIndex = 9;
            this.cboFileTypes.SelectedIndexChanged += new System.EventHandler(this.ComboFileTypes_SelectedIndexChanged);
            // 
            // qRibbonPanelComment
            // 
            this.qRibbonPanelComment.Configuration.CaptionConfiguration.ShowDialogConfiguration.Visible = Qios.DevSuite.Components.QTristateBool.False;
            this.qRibbonPanelComment.Icon = ((System.Drawing.Icon)(resources.GetObject("qRibbonPanelComment.Icon")));
            this.qRibbonPanelComment.Items.Add(this.qCompositeItemInputBoxComment);
            this.qRibbonPanelComment.Title = "Comment";
            // 
            // qCompositeItemInputBoxComment
            // 
            this.qCompositeItemInputBoxComment.Configuration.StretchHorizontal = true;
            this.qCompositeItemInputBoxComment.Configuration.StretchVertical = true;
            this.qCompositeItemInputBoxComment.ControlSize = new System.Drawing.Size(100, 21);
            this.qCompositeItemInputBoxComment.InputBox.Location = new System.Drawing.Point(434, 6);
            this.qCompositeItemInputBoxComment.InputBox.Name = "";
            this.qCompositeItemInputBoxComment.InputBox.Size = new System.Drawing.Size(100, 21);
            this.qCompositeItemInputBoxComment.InputBox.TabIndex = 11;
            this.qCompositeItemInputBoxComment.InputBox.Leave += new System.EventHandler(this.QCompositeItemInputBox1_InputBox_Leave);
            // 
            // qRibbonPanelSave
            // 
            this.qRibbonPanelSave.Configuration.CaptionConfiguration.ShowDialogConfiguration.Visible = Qios.DevSuite.Components.QTristateBool.False;
            this.qRibbonPanelSave.Icon = ((System.Drawing.Icon)(resources.GetObject("qRibbonPanelSave.Icon")));
            this.qRibbonPanelSave.Items.Add(this.qRibbonItemSaveModel);
            this.qRibbonPanelSave.Title = "Export";
            // 
            // qRibbonItemSaveModel
            // 
            this.qRibbonItemSaveModel.Icon = ((System.Drawing.Icon)(resources.GetObject("qRibbonItemSaveModel.Icon")));
            this.qRibbonItemSaveModel.Title = "";
            this.qRibbonItemSaveModel.ItemActivated += new Qios.DevSuite.Components.QCompositeEventHandler(this.QRibbonItemSaveModel_ItemActivated);
            // 
            // qRibbonPageOptions
            // 
            this.qRibbonPageOptions.ButtonOrder = 2;
            this.qRibbonPageOptions.Items.Add(this.qRibbonPanelDialog);
            this.qRibbonPageOptions.Items.Add(this.qRibbonPanelListOptions);
            this.qRibbonPageOptions.Items.Add(this.qRibbonPanelExportOpt);
            this.qRibbonPageOptions.Items.Add(this.qRibbonPanelDisplayOpts);
            this.qRibbonPageOptions.Location = new System.Drawing.Point(2, 31);
            this.qRibbonPageOptions.Name = "qRibbonPageOptions";
            this.qRibbonPageOptions.PersistGuid = new System.Guid("2a65a7d8-a336-450c-a060-2a0ccfe15f9e");
            this.qRibbonPageOptions.Size = new System.Drawing.Size(638, 150);
            this.qRibbonPageOptions.Text = "Einstellungen";
            // 
            // qRibbonPanelDialog
            // 
            this.qRibbonPanelDialog.Configuration.CaptionConfiguration.ShowDialogConfiguration.Visible = Qios.DevSuite.Components.QTristateBool.False;
            this.qRibbonPanelDialog.Icon = ((System.Drawing.Icon)(resources.GetObject("qRibbonPanelDialog.Icon")));
            this.qRibbonPanelDialog.Items.Add(this.qRibbonFloat);
            this.qRibbonPanelDialog.Title = "Fenster";
            // 
            // qRibbonFloat
            // 
            this.qRibbonFloat.Checked = true;
            this.qRibbonFloat.Configuration.IconConfiguration.IconSize = new System.Drawing.Size(32, 32);
            this.qRibbonFloat.Configuration.IconConfiguration.Padding = new Qios.DevSuite.Components.QPadding(0, 0, 0, 0);
            this.qRibbonFloat.Configuration.Layout = Qios.DevSuite.Components.QCompositeItemLayout.Flow;
            this.qRibbonFloat.Configuration.MinimumSize = new System.Drawing.Size(48, 48);
            this.qRibbonFloat.ContentType = Qios.DevSuite.Components.QCompositeMenuItemContentType.Icon;
            this.qRibbonFloat.Icon = ((System.Drawing.Icon)(resources.GetObject("qRibbonFloat.Icon")));
            this.qRibbonFloat.Shortcut = System.Windows.Forms.Shortcut.F12;
            this.qRibbonFloat.Title = "";
            this.qRibbonFloat.ToolTipText = "xxxx";
            this.qRibbonFloat.ItemActivated += new Qios.DevSuite.Components.QCompositeEventHandler(this.QRibbonFloat_ItemActivated);
            // 
            // qRibbonPanelListOptions
            // 
            this.qRibbonPanelListOptions.Configuration.CaptionConfiguration.ShowDialogConfiguration.Visible = Qios.DevSuite.Components.QTristateBool.False;
            this.qRibbonPanelListOptions.Configuration.ItemAreaConfiguration.Direction = Qios.DevSuite.Components.QPartDirection.Vertical;
            this.qRibbonPanelListOptions.Icon = ((System.Drawing.Icon)(resources.GetObject("qRibbonPanelListOptions.Icon")));
            this.qRibbonPanelListOptions.Items.Add(this.qRibbonItemGroupLinPrec);
            this.qRibbonPanelListOptions.Items.Add(this.qRibbonItemGroupLinTolPrec);
            this.qRibbonPanelListOptions.Items.Add(this.qRibbonItemGroupAngPrec);
            this.qRibbonPanelListOptions.Items.Add(this.qRibbonItemGroupAngTolPrec);
            this.qRibbonPanelListOptions.Title = "Anzeigegenauigkeit";
            // 
            // qRibbonItemGroupLinPrec
            // 
            this.qRibbonItemGroupLinPrec.Configuration.StretchHorizontal = true;
            this.qRibbonItemGroupLinPrec.Items.Add(this.qCompositeTextLinPrec);
            this.qRibbonItemGroupLinPrec.Items.Add(this.qRibbonInputBoxLinPrec);
            // 
            // qCompositeTextLinPrec
            // 
            this.qCompositeTextLinPrec.Configuration.AlignmentVertical = Qios.DevSuite.Components.QPartAlignment.Centered;
            this.qCompositeTextLinPrec.Configuration.StretchHorizontal = true;
            this.qCompositeTextLinPrec.Title = "LinPrec";
            // 
            // qRibbonInputBoxLinPrec
            // 
            this.qRibbonInputBoxLinPrec.Configuration.MinimumSize = new System.Drawing.Size(0, 0);
            this.qRibbonInputBoxLinPrec.ControlSize = new System.Drawing.Size(100, 19);
            this.qRibbonInputBoxLinPrec.InputBox.AcceptsReturn = true;
            this.qRibbonInputBoxLinPrec.InputBox.AcceptsTab = true;
            this.qRibbonInputBoxLinPrec.InputBox.Configuration.InputStyle = Qios.DevSuite.Components.QInputBoxStyle.DropDownList;
            this.qRibbonInputBoxLinPrec.InputBox.Location = new System.Drawing.Point(131, 9);
            this.qRibbonInputBoxLinPrec.InputBox.Name = "";
            this.qRibbonInputBoxLinPrec.InputBox.Size = new System.Drawing.Size(100, 21);
            this.qRibbonInputBoxLinPrec.InputBox.TabIndex = 11;
            this.qRibbonInputBoxLinPrec.InputBox.SelectedIndexChanged += new System.EventHandler(this.QRibbonInputBoxLinPrec_InputBox_SelectedIndexChanged);
            // 
            // qRibbonItemGroupLinTolPrec
            // 
            this.qRibbonItemGroupLinTolPrec.Configuration.StretchHorizontal = true;
            this.qRibbonItemGroupLinTolPrec.Items.Add(this.qCompositeTextLinTolPrec);
            this.qRibbonItemGroupLinTolPrec.Items.Add(this.qRibbonInputBoxLinTolPrec);
            // 
            // qCompositeTextLinTolPrec
            // 
            this.qCompositeTextLinTolPrec.Configuration.AlignmentVertical = Qios.DevSuite.Components.QPartAlignment.Centered;
            this.qCompositeTextLinTolPrec.Configuration.StretchHorizontal = true;
            this.qCompositeTextLinTolPrec.Title = "LinTolPrec";
            // 
            // qRibbonInputBoxLinTolPrec
            // 
            this.qRibbonInputBoxLinTolPrec.ControlSize = new System.Drawing.Size(100, 19);
            this.qRibbonInputBoxLinTolPrec.InputBox.Location = new System.Drawing.Point(131, 36);
            this.qRibbonInputBoxLinTolPrec.InputBox.Name = "";
            this.qRibbonInputBoxLinTolPrec.InputBox.Size = new System.Drawing.Size(100, 21);
            this.qRibbonInputBoxLinTolPrec.InputBox.TabIndex = 12;
            this.qRibbonInputBoxLinTolPrec.InputBox.SelectedIndexChanged += new System.EventHandler(this.QRibbonInputBoxLinTolPrec_InputBox_SelectedIndexChanged);
            // 
            // qRibbonItemGroupAngPrec
            // 
            this.qRibbonItemGroupAngPrec.Configuration.StretchHorizontal = true;
            this.qRibbonItemGroupAngPrec.Items.Add(this.qCompositeTextAngPrec);
            this.qRibbonItemGroupAngPrec.Items.Add(this.qRibbonInputBoxAngPrec);
            // 
            // qCompositeTextAngPrec
            // 
            this.qCompositeTextAngPrec.Configuration.AlignmentVertical = Qios.DevSuite.Components.QPartAlignment.Centered;
            this.qCompositeTextAngPrec.Configuration.StretchHorizontal = true;
            this.qCompositeTextAngPrec.Title = "AngPrec";
            // 
            // qRibbonInputBoxAngPrec
            // 
            this.qRibbonInputBoxAngPrec.ControlSize = new System.Drawing.Size(100, 19);
            this.qRibbonInputBoxAngPrec.InputBox.Location = new System.Drawing.Point(131, 63);
            this.qRibbonInputBoxAngPrec.InputBox.Name = "";
            this.qRibbonInputBoxAngPrec.InputBox.Size = new System.Drawing.Size(100, 21);
            this.qRibbonInputBoxAngPrec.InputBox.TabIndex = 13;
            this.qRibbonInputBoxAngPrec.InputBox.SelectedIndexChanged += new System.EventHandler(this.QRibbonInputBoxAngPrec_InputBox_SelectedIndexChanged);
            // 
            // qRibbonItemGroupAngTolPrec
            // 
            this.qRibbonItemGroupAngTolPrec.Configuration.StretchHorizontal = true;
            this.qRibbonItemGroupAngTolPrec.Items.Add(this.qCompositeTextAngTolPrec);
            this.qRibbonItemGroupAngTolPrec.Items.Add(this.qRibbonInputBoxAngTolPrec);
            // 
            // qCompositeTextAngTolPrec
            // 
            this.qCompositeTextAngTolPrec.Configuration.AlignmentVertical = Qios.DevSuite.Components.QPartAlignment.Centered;
            this.qCompositeTextAngTolPrec.Configuration.StretchHorizontal = true;
            this.qCompositeTextAngTolPrec.Title = "AngTolPrec";
            // 
            // qRibbonInputBoxAngTolPrec
            // 
            this.qRibbonInputBoxAngTolPrec.ControlSize = new System.Drawing.Size(100, 19);
            this.qRibbonInputBoxAngTolPrec.InputBox.Location = new System.Drawing.Point(131, 90);
            this.qRibbonInputBoxAngTolPrec.InputBox.Name = "";
            this.qRibbonInputBoxAngTolPrec.InputBox.Size = new System.Drawing.Size(100, 21);
            this.qRibbonInputBoxAngTolPrec.InputBox.TabIndex = 14;
            this.qRibbonInputBoxAngTolPrec.InputBox.SelectedIndexChanged += new System.EventHandler(this.QRibbonInputBoxAngTolPrec_InputBox_SelectedIndexChanged);
            // 
            // qRibbonPanelExportOpt
            // 
            this.qRibbonPanelExportOpt.Configuration.CaptionConfiguration.ShowDialogConfiguration.Visible = Qios.DevSuite.Components.QTristateBool.False;
            this.qRibbonPanelExportOpt.Configuration.ItemAreaConfiguration.Direction = Qios.DevSuite.Components.QPartDirection.Vertical;
            this.qRibbonPanelExportOpt.HotkeyTextCollapsed = "";
            this.qRibbonPanelExportOpt.HotkeyTextShowDialog = "";
            this.qRibbonPanelExportOpt.Icon = ((System.Drawing.Icon)(resources.GetObject("qRibbonPanelExportOpt.Icon")));
            this.qRibbonPanelExportOpt.Items.Add(this.qRibbonItemGroupOutLinDim);
            this.qRibbonPanelExportOpt.Items.Add(this.qRibbonItemGroupOutAngDim);
            this.qRibbonPanelExportOpt.Title = "Export";
            // 
            // qRibbonItemGroupOutLinDim
            // 
            this.qRibbonItemGroupOutLinDim.Configuration.StretchHorizontal = true;
            this.qRibbonItemGroupOutLinDim.Items.Add(this.qCompositeTextOutLinPrec);
            this.qRibbonItemGroupOutLinDim.Items.Add(this.qRibbonInputBoxOutLinPrec);
            // 
            // qCompositeTextOutLinPrec
            // 
            this.qCompositeTextOutLinPrec.Configuration.AlignmentVertical = Qios.DevSuite.Components.QPartAlignment.Centered;
            this.qCompositeTextOutLinPrec.Configuration.StretchHorizontal = true;
            this.qCompositeTextOutLinPrec.Title = "OutLin";
            // 
            // qRibbonInputBoxOutLinPrec
            // 
            this.qRibbonInputBoxOutLinPrec.ControlSize = new System.Drawing.Size(100, 19);
            this.qRibbonInputBoxOutLinPrec.InputBox.Configuration.InputStyle = Qios.DevSuite.Components.QInputBoxStyle.ComboBox;
            this.qRibbonInputBoxOutLinPrec.InputBox.Location = new System.Drawing.Point(294, 9);
            this.qRibbonInputBoxOutLinPrec.InputBox.Name = "";
            this.qRibbonInputBoxOutLinPrec.InputBox.Size = new System.Drawing.Size(100, 21);
            this.qRibbonInputBoxOutLinPrec.InputBox.TabIndex = 16;
            this.qRibbonInputBoxOutLinPrec.InputBox.SelectedIndexChanged += new System.EventHandler(this.QRibbonInputBoxOutLinPrec_InputBox_SelectedIndexChanged);
            this.qRibbonInputBoxOutLinPrec.Title = "";
            // 
            // qRibbonItemGroupOutAngDim
            // 
            this.qRibbonItemGroupOutAngDim.Configuration.StretchHorizontal = true;
            this.qRibbonItemGroupOutAngDim.Items.Add(this.qCompositeTextOutAngPrec);
            this.qRibbonItemGroupOutAngDim.Items.Add(this.qRibbonInputBoxOutAngPrec);
            // 
            // qCompositeTextOutAngPrec
            // 
            this.qCompositeTextOutAngPrec.Configuration.AlignmentVertical = Qios.DevSuite.Components.QPartAlignment.Centered;
            this.qCompositeTextOutAngPrec.Configuration.StretchHorizontal = true;
            this.qCompositeTextOutAngPrec.Title = "OutAng";
            // 
            // qRibbonInputBoxOutAngPrec
            // 
            this.qRibbonInputBoxOutAngPrec.ControlSize = new System.Drawing.Size(100, 19);
            this.qRibbonInputBoxOutAngPrec.InputBox.Location = new System.Drawing.Point(294, 36);
            this.qRibbonInputBoxOutAngPrec.InputBox.Name = "";
            this.qRibbonInputBoxOutAngPrec.InputBox.Size = new System.Drawing.Size(100, 21);
            this.qRibbonInputBoxOutAngPrec.InputBox.TabIndex = 15;
            this.qRibbonInputBoxOutAngPrec.InputBox.SelectedIndexChanged += new System.EventHandler(this.QRibbonInputBoxOutAngPrec_InputBox_SelectedIndexChanged);
            // 
            // qRibbonPanelDisplayOpts
            // 
            this.qRibbonPanelDisplayOpts.Configuration.CaptionConfiguration.ShowDialogConfiguration.Visible = Qios.DevSuite.Components.QTristateBool.False;
            this.qRibbonPanelDisplayOpts.Configuration.ItemAreaConfiguration.Direction = Qios.DevSuite.Components.QPartDirection.Vertical;
            this.qRibbonPanelDisplayOpts.Icon = ((System.Drawing.Icon)(resources.GetObject("qRibbonPanelDisplayOpts.Icon")));
            this.qRibbonPanelDisplayOpts.Items.Add(this.qCompositeItemControlSynchOption);
            this.qRibbonPanelDisplayOpts.Items.Add(this.qRibbonSeparator1);
            this.qRibbonPanelDisplayOpts.Items.Add(this.qCompositeItemControlDispUnits);
            this.qRibbonPanelDisplayOpts.Items.Add(this.qCompositeItemControlAllDims);
            this.qRibbonPanelDisplayOpts.Items.Add(this.qCompositeItemControlIconSize);
            this.qRibbonPanelDisplayOpts.Title = "Anzeige";
            this.qRibbonPanelDisplayOpts.ItemActivated += new Qios.DevSuite.Components.QCompositeEventHandler(this.qRibbonPanelDisplayOpts_ItemActivated);
            // 
            // qCompositeItemControlSynchOption
            // 
            this.qCompositeItemControlSynchOption.Control = this.cbxDoSynch;
            this.qCompositeItemControlSynchOption.ControlSize = new System.Drawing.Size(145, 19);
            // 
            // cbxDoSynch
            // 
            this.cbxDoSynch.AutoSize = true;
            this.cbxDoSynch.BackColor = System.Drawing.Color.Transparent;
            this.cbxDoSynch.Checked = true;
            this.cbxDoSynch.CheckState = System.Windows.Forms.CheckState.Checked;
            this.cbxDoSynch.Location = new System.Drawing.Point(406, 6);
            this.cbxDoSynch.Name = "cbxDoSynch";
            this.cbxDoSynch.Size = new System.Drawing.Size(145, 19);
            this.cbxDoSynch.TabIndex = 5;
            this.cbxDoSynch.Text = "Auch synchrone Maße";
            this.cbxDoSynch.UseVisualStyleBackColor = false;
            this.cbxDoSynch.CheckedChanged += new System.EventHandler(this.CheckDoSynch_CheckedChanged);
            // 
            // qCompositeItemControlDispUnits
            // 
            this.qCompositeItemControlDispUnits.Control = this.cbxShowUnits;
            this.qCompositeItemControlDispUnits.ControlSize = new System.Drawing.Size(125, 19);
            // 
            // cbxShowUnits
            // 
            this.cbxShowUnits.AutoSize = true;
            this.cbxShowUnits.BackColor = System.Drawing.Color.Transparent;
            this.cbxShowUnits.Location = new System.Drawing.Point(406, 31);
            this.cbxShowUnits.Name = "cbxShowUnits";
            this.cbxShowUnits.Size = new System.Drawing.Size(125, 19);
            this.cbxShowUnits.TabIndex = 8;
            this.cbxShowUnits.Text = "Einheiten anzeigen";
            this.cbxShowUnits.UseVisualStyleBackColor = false;
            this.cbxShowUnits.CheckedChanged += new System.EventHandler(this.CheckShowUnits_CheckedChanged);
            // 
            // qCompositeItemControlAllDims
            // 
            this.qCompositeItemControlAllDims.Control = this.cbxShowAllDims;
            this.qCompositeItemControlAllDims.ControlSize = new System.Drawing.Size(129, 19);
            // 
            // cbxShowAllDims
            // 
            this.cbxShowAllDims.AutoSize = true;
            this.cbxShowAllDims.BackColor = System.Drawing.Color.Transparent;
            this.cbxShowAllDims.Checked = true;
            this.cbxShowAllDims.CheckState = System.Windows.Forms.CheckState.Checked;
            this.cbxShowAllDims.Location = new System.Drawing.Point(406, 52);
            this.cbxShowAllDims.Name = "cbxShowAllDims";
            this.cbxShowAllDims.Size = new System.Drawing.Size(129, 19);
            this.cbxShowAllDims.TabIndex = 7;
            this.cbxShowAllDims.Text = "Alle Maße anzeigen";
            this.cbxShowAllDims.UseVisualStyleBackColor = false;
            this.cbxShowAllDims.CheckedChanged += new System.EventHandler(this.CheckShowAllDims_CheckedChanged);
            // 
            // qCompositeItemControlIconSize
            // 
            this.qCompositeItemControlIconSize.Control = this.cbxIconSize;
            this.qCompositeItemControlIconSize.ControlSize = new System.Drawing.Size(107, 19);
            // 
            // cbxIconSize
            // 
            this.cbxIconSize.AutoSize = true;
            this.cbxIconSize.BackColor = System.Drawing.Color.Transparent;
            this.cbxIconSize.Location = new System.Drawing.Point(406, 73);
            this.cbxIconSize.Name = "cbxIconSize";
            this.cbxIconSize.Size = new System.Drawing.Size(107, 19);
            this.cbxIconSize.TabIndex = 9;
            this.cbxIconSize.Text = "Große Symbole";
            this.cbxIconSize.UseVisualStyleBackColor = false;
            this.cbxIconSize.CheckedChanged += new System.EventHandler(this.CheckIconSize_CheckedChanged);
            // 
            // groupBox1
            // 
            this.groupBox1.BackColor = System.Drawing.Color.Transparent;
            this.groupBox1.Location = new System.Drawing.Point(318, 6);
            this.groupBox1.MinimumSize = new System.Drawing.Size(680, 460);
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.Padding = new System.Windows.Forms.Padding(3, 0, 3, 3);
            this.groupBox1.Size = new System.Drawing.Size(680, 460);
            this.groupBox1.TabIndex = 3;
            this.groupBox1.TabStop = false;
            // 
            // imageList1
            // 
            this.imageList1.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imageList1.ImageStream")));
            this.imageList1.TransparentColor = System.Drawing.Color.Transparent;
            this.imageList1.Images.SetKeyName(0, "LinearDim");
            this.imageList1.Images.SetKeyName(1, "DiamDim");
            this.imageList1.Images.SetKeyName(2, "RadialDim");
            this.imageList1.Images.SetKeyName(3, "CoordDim");
            this.imageList1.Images.SetKeyName(4, "FeatureDim");
            this.imageList1.Images.SetKeyName(5, "AngleDim");
            this.imageList1.Images.SetKeyName(6, "HoleDim");
            // 
            // statusStripMainForm
            // 
            this.statusStripMainForm.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.toolStripStatusLabel,
            this.toolStripProgressBar});
            this.statusStripMainForm.Location = new System.Drawing.Point(0, 397);
            this.statusStripMainForm.Name = "statusStripMainForm";
            this.statusStripMainForm.Size = new System.Drawing.Size(644, 22);
            this.statusStripMainForm.TabIndex = 2;
            this.statusStripMainForm.Text = "statusStrip1";
            // 
            // toolStripStatusLabel
            // 
            this.toolStripStatusLabel.Name = "toolStripStatusLabel";
            this.toolStripStatusLabel.Size = new System.Drawing.Size(112, 17);
            this.toolStripStatusLabel.Text = "toolStripStatusLabel";
            this.toolStripStatusLabel.Visible = false;
            // 
            // toolStripProgressBar
            // 
            this.toolStripProgressBar.CausesValidation = false;
            this.toolStripProgressBar.Name = "toolStripProgressBar";
            this.toolStripProgressBar.Size = new System.Drawing.Size(300, 16);
            this.toolStripProgressBar.Visible = false;
            // 
            // cboListView
            // 
            this.cboListView.Font = new System.Drawing.Font("Microsoft Sans Serif", 7F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.cboListView.FormattingEnabled = true;
            this.cboListView.Items.AddRange(new object[] {
            "-",
            "Höchstmaß",
            "Mittenmaß",
            "Mindestmaß"});
            this.cboListView.Location = new System.Drawing.Point(390, 375);
            this.cboListView.Name = "cboListView";
            this.cboListView.Size = new System.Drawing.Size(121, 20);
            this.cboListView.TabIndex = 3;
            this.cboListView.Visible = false;
            this.cboListView.SelectedIndexChanged += new System.EventHandler(this.ComboListView_SelectedIndexChanged);
            // 
            // imageListFloat
            // 
            this.imageListFloat.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imageListFloat.ImageStream")));
            this.imageListFloat.TransparentColor = System.Drawing.Color.Transparent;
            this.imageListFloat.Images.SetKeyName(0, "Pushpin_out.ico");
            this.imageListFloat.Images.SetKeyName(1, "Pushpin_Pushed.ico");
            // 
            // cboExportFileType
            // 
            this.cboExportFileType.FormattingEnabled = true;
            this.cboExportFileType.Items.AddRange(new object[] {
            "Part - Dokumente (*.par)",
            "Parasolid - Dokumente (*.x_t)",
            "JT - Dokumente (*.jt)",
            "XGL - Dokumente (*.xgl)",
            "ACIS - Dokumente (*.sat)",
            "Catia V 4 - Dokumente (*.model)",
            "Catia V 5 Part  - Dokumente (*.catpart)",
            "IGES - Dokumente (*.igs)",
            "STEP - Dokumente (*.stp)",
            "STL - Dokumente (*.stl)",
            "XML - Dokumente (*.plmxml)"});
            this.cboExportFileType.Location = new System.Drawing.Point(63, 7);
            this.cboExportFileType.Name = "cboExportFileType";
            this.cboExportFileType.Size = new System.Drawing.Size(71, 21);
            this.cboExportFileType.TabIndex = 13;
            // 
            // cboSuffix
            // 
            this.cboSuffix.FormattingEnabled = true;
            this.cboSuffix.Items.AddRange(new object[] {
            "Auto",
            "User",
            "No"});
            this.cboSuffix.Location = new System.Drawing.Point(459, 15);
            this.cboSuffix.Name = "cboSuffix";
            this.cboSuffix.Size = new System.Drawing.Size(71, 21);
            this.cboSuffix.TabIndex = 14;
            // 
            // imageList32
            // 
            this.imageList32.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imageList32.ImageStream")));
            this.imageList32.TransparentColor = System.Drawing.Color.Transparent;
            this.imageList32.Images.SetKeyName(0, "Linear");
            this.imageList32.Images.SetKeyName(1, "SymDiameter");
            this.imageList32.Images.SetKeyName(2, "Radius");
            this.imageList32.Images.SetKeyName(3, "Coord");
            this.imageList32.Images.SetKeyName(4, "Feature");
            this.imageList32.Images.SetKeyName(5, "Angular");
            this.imageList32.Images.SetKeyName(6, "HoleDim");
            this.imageList32.Images.SetKeyName(7, "Hole");
            // 
            // imageList24
            // 
            this.imageList24.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imageList24.ImageStream")));
            this.imageList24.TransparentColor = System.Drawing.Color.Transparent;
            this.imageList24.Images.SetKeyName(0, "Linear");
            this.imageList24.Images.SetKeyName(1, "SymDiameter");
            this.imageList24.Images.SetKeyName(2, "Radius");
            this.imageList24.Images.SetKeyName(3, "Coord");
            this.imageList24.Images.SetKeyName(4, "Feature");
            this.imageList24.Images.SetKeyName(5, "Angular");
            this.imageList24.Images.SetKeyName(6, "HoleDim");
            this.imageList24.Images.SetKeyName(7, "Hole");
            // 
            // listViewNF1
            // 
            this.listViewNF1.Alignment = System.Windows.Forms.ListViewAlignment.SnapToGrid;
            this.listViewNF1.CheckBoxes = true;
            this.listViewNF1.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.columnHeader1,
            this.columnHeader2,
            this.columnHeader3,
            this.columnHeader4,
            this.columnHeader5,
            this.columnHeader6,
            this.columnHeader7,
            this.columnHeader8,
            this.columnHeader9});
            this.listViewNF1.Dock = System.Windows.Forms.DockStyle.Top;
            this.listViewNF1.FullRowSelect = true;
            this.listViewNF1.GridLines = true;
            this.listViewNF1.HideSelection = false;
            this.listViewNF1.Location = new System.Drawing.Point(0, 185);
            this.listViewNF1.Name = "listViewNF1";
            this.listViewNF1.Size = new System.Drawing.Size(644, 230);
            this.listViewNF1.SmallImageList = this.imageList24;
            this.listViewNF1.TabIndex = 1;
            this.listViewNF1.UseCompatibleStateImageBehavior = false;
            this.listViewNF1.View = System.Windows.Forms.View.Details;
            this.listViewNF1.ColumnWidthChanged += new System.Windows.Forms.ColumnWidthChangedEventHandler(this.ListViewNF1_ColumnWidthChanged);
            this.listViewNF1.ItemCheck += new System.Windows.Forms.ItemCheckEventHandler(this.ListViewNF1_ItemCheck);
            this.listViewNF1.ItemChecked += new System.Windows.Forms.ItemCheckedEventHandler(this.ListViewNF1_ItemChecked);
            this.listViewNF1.ItemSelectionChanged += new System.Windows.Forms.ListViewItemSelectionChangedEventHandler(this.ListViewNF1_ItemSelectionChanged);
            this.listViewNF1.MouseUp += new System.Windows.Forms.MouseEventHandler(this.ListViewNF1_MouseUp);
            // 
            // columnHeader1
            // 
            this.columnHeader1.Text = "";
            this.columnHeader1.Width = 82;
            // 
            // columnHeader2
            // 
            this.columnHeader2.Text = "System Name";
            this.columnHeader2.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            this.columnHeader2.Width = 101;
            // 
            // columnHeader3
            // 
            this.columnHeader3.Text = "Wert";
            this.columnHeader3.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            this.columnHeader3.Width = 104;
            // 
            // columnHeader4
            // 
            this.columnHeader4.Text = "Klasse";
            this.columnHeader4.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            this.columnHeader4.Width = 57;
            // 
            // columnHeader5
            // 
            this.columnHeader5.Text = "Obere Toleranz";
            this.columnHeader5.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            this.columnHeader5.Width = 91;
            // 
            // columnHeader6
            // 
            this.columnHeader6.Text = "Untere Toleranz";
            this.columnHeader6.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            this.columnHeader6.Width = 91;
            // 
            // columnHeader7
            // 
            this.columnHeader7.Text = "Rechenoption";
            this.columnHeader7.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            this.columnHeader7.Width = 94;
            // 
            // columnHeader8
            // 
            this.columnHeader8.Text = "Rechenwert";
            this.columnHeader8.Width = 87;
            // 
            // columnHeader9
            // 
            this.columnHeader9.Text = "Formula";
            // 
            // MainForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(644, 419);
            this.Controls.Add(this.cboListView);
            this.Controls.Add(this.statusStripMainForm);
            this.Controls.Add(this.listViewNF1);
            this.Controls.Add(this.qRibbonCAMModel);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.MinimumSize = new System.Drawing.Size(100, 100);
            this.Name = "FrmMain";
            this.ShowInTaskbar = false;
            this.Text = "CAM Modeler ??";
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.FrmMain_FormClosing);
            this.Load += new System.EventHandler(this.FrmMain_Load);
            this.ResizeEnd += new System.EventHandler(this.FrmMain_ResizeEnd);
            this.VisibleChanged += new System.EventHandler(this.FrmMain_VisibleChanged);
            ((System.ComponentModel.ISupportInitialize)(this.qRibbonCAMModel)).EndInit();
            this.qRibbonCAMModel.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.qRibbonPageHome)).EndInit();
            this.qRibbonPageHome.ResumeLayout(false);
            this.qRibbonPageHome.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.qRibbonPageSave)).EndInit();
            this.qRibbonPageSave.ResumeLayout(false);
            this.qRibbonPageSave.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.qRibbonPageOptions)).EndInit();
            this.qRibbonPageOptions.ResumeLayout(false);
            this.qRibbonPageOptions.PerformLayout();
            this.statusStripMainForm.ResumeLayout(false);
            this.statusStripMainForm.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion
    }
}
