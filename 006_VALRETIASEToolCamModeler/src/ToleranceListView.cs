/*
 * Fills and updates a ListViewNF with one row per CAM.ToleranceView: a marker column, then name,
 * value, class, upper and lower tolerance, two empty columns for calculation and result, and the
 * formula when enabled. FillDimInfoToList reads Solid Edge's driving, driven and PMI colors and
 * captures mode flags. It then adds only the rows that FillListViewItem accepts, and each row's
 * Tag holds that view's dictionary key. SetLineSelections and UpdateAllCells look rows up again by
 * Tag in the dictionary they are given, so they need the dictionary used for filling and depend on
 * the flags set by the last fill. SetLineColorAndFont chooses row color, font style and marker
 * text from the dimension status and the CAM generate mode.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Drawing;

using SolidEdgeFramework_VALRETIA;
using SolidEdgeFrameworkSupport_VALRETIA;

using VALRETIA.SETool;
using VALRETIA.Framework.Text;
using VALRETIA.ToolsBase;


using CAM = VALRETIA.SETool.CamModeler.CAM;

namespace VALRETIA.SETool.CamModeler
{
    internal partial class ToleranceListView
    {
        /// <summary>
        /// Indexes follow the order in which FillListViewItem appends subitems; index 0 is the
        /// item's own text, which holds the marker.
        /// </summary>
        public const int LIST_COL_IMAGE = 0;
        public const int LIST_COL_DIM_NAME = 1;
        public const int LIST_COL_VALUE = 2;
        public const int LIST_COL_CLASS = 3;
        public const int LIST_COL_UPPER_TOL = 4;
        public const int LIST_COL_LOWER_TOL = 5;
        public const int LIST_COL_CALCULATION = 6;
        public const int LIST_COL_RESULT_VALUE = 7;
        public const int LIST_COL_FORMULA = 8;
        public const int LIST_COL_FORMULA_WIDTH = 70;

        ListViewNF _listView;
        /// <summary>
        /// These black defaults stay in use if reading the Solid Edge colors fails.
        /// </summary>
        Color DrivingColor = Color.Black;
        Color DrivenColor = Color.Black;
        Color PMINotDriving = Color.Black;

        internal Color SelectedBackColor = Color.SkyBlue;
        internal Color UnselectedBackColor = Color.LightGray;

        internal Color CamActionColor = Color.MediumVioletRed;
        internal Color CamDimensionColor = Color.BlueViolet;

        /// <summary>
        /// These are captured by FillDimInfoToList and read later by SetLineSelections and
        /// SetLineColorAndFont. ShowFormula decides whether a ninth column is appended.
        /// </summary>
        CAM.CamWorker.EModelGenerateMode CAMMode;
        bool IsCAMModel;
        bool ShowFormula;

        public ToleranceListView(ListViewNF listViewControl)
        {
            _listView = listViewControl;
            // Tooltips show the error message or element name assigned in FillListViewItem.
            _listView.ShowItemToolTips = true;
        }

        internal void ClearList()
        {
            _listView.Items.Clear();
            // Pending window messages are processed here so the emptied list repaints before the
            // caller continues.
            System.Windows.Forms.Application.DoEvents();
        }

        internal void FillDimInfoToList( Dictionary<string,CAM.ToleranceView> toleranceViews,
                                         CAM.CamWorker camWorker, SolidEdgeFramework_VALRETIA.Application SEAppl, 
                                         MyProgramOptions opts,NLS ToolNls)
        {
            ListViewItem listViewItem = null;

            CAMMode = opts.ModelConfig.GenerateMode;
            IsCAMModel = camWorker.IsCAMModel;
            ShowFormula = opts.PrivateConfig.ShowFormula;

            // The three reads share one try block. A failure keeps the colors already read and
            // leaves the later ones at their previous values.
            try
            {
                object o = null;
                SEAppl.GetGlobalParameter(ApplicationGlobalConstants.seApplicationGlobalDrivingColor, ref o);
                DrivingColor = SEColor.ToDrawingColor( Convert.ToInt64(o));

                o = null;
                SEAppl.GetGlobalParameter(ApplicationGlobalConstants.seApplicationGlobalDrivenColor, ref o);
                DrivenColor = SEColor.ToDrawingColor(Convert.ToInt64(o));

                o = null;
                SEAppl.GetGlobalParameter(ApplicationGlobalConstants.seApplicationGlobalPMIColor, ref o);
                // When the PMI parameter reads as 0xFFFFFFFF, a fixed color is used instead of
                // converting it.
                if (Convert.ToInt64(o) == 0xFFFFFFFF)
                { PMINotDriving = Color.FromArgb(0, 86,0, 101); }
                else
                { PMINotDriving = SEColor.ToDrawingColor(Convert.ToInt64(o)); }

                o = null; 
            }
            catch {
            }

            // Repainting is suspended while rows are added. Each view has its own try, so a
            // failing view loses only its row and EndUpdate is still reached.
            _listView.BeginUpdate();
            foreach (CAM.ToleranceView tolView in toleranceViews.Values)
            {
                try
                {
                    listViewItem = new ListViewItem("");

                    listViewItem.ImageIndex = tolView.SymbolIndex;

                    // The returned flag decides whether the row is added; rejected items are
                    // discarded.
                    if (FillListViewItem(tolView, listViewItem,
                                         opts.PrivateConfig.ShowAllDimensions,
                                         opts.ModelConfig.DimensionSelectOption == ToolOptionValues.EDimSelectOption.UserDefined,
                                         ToolNls )) //Return true if the element can be used in CAM.
                    {
                        _listView.Items.Add(listViewItem);
                    }
                }
                catch { }
            }

            _listView.EndUpdate();
        }

        internal void SetLineSelections( Dictionary<string, CAM.ToleranceView> tolViews, ToolOptionValues.EDimSelectOption selectOption)
        {
            // Row state depends on the IsCAMModel value captured by the last FillDimInfoToList.
            foreach (ListViewItem ListItem in _listView.Items)
            {
                SetLineSelect(ListItem, tolViews, selectOption, IsCAMModel);
            }
        }

        internal void UpdateAllCells(Dictionary<string, CAM.ToleranceView> toleranceViews)
        {
            // The whole loop is inside one try, so an exception on one row stops all later rows
            // and shows a single warning.
            try
            {
                foreach( ListViewItem ListItem in _listView.Items )
                {                                
                    this.UpdateCell(toleranceViews, ListItem);
                }
            }
            catch ( Exception ex )
            {
                MessageBox.Show(ex.ToString(), "CAM Modeler", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                System.Console.WriteLine(ex.ToString());
            }
        }
        /// <summary>
        /// レビュー視点でTolに Slekected flag を立てる
        /// </summary>
        private void SetLineSelect(ListViewItem ListItem, Dictionary<string, CAM.ToleranceView> tolViews, 
                                   ToolOptionValues.EDimSelectOption selectOption,bool IsCAMModel)
        {
            // 呼出もとで ListItem.Tag が Dictionary に登録されていることを保障している
            CAM.ToleranceView currentTolView = tolViews[ListItem.Tag.ToString()];

            //user defined
            if( !IsCAMModel )
            {
                // For a model that is not a CAM model, the check mark and background follow
                // IsSelected. The row is then refreshed through UpdateCell.
                if( currentTolView.IsSelected )
                {
                    ListItem.BackColor = SelectedBackColor;
                    ListItem.Checked = true;
                }
                else
                {
                    ListItem.BackColor = UnselectedBackColor;
                    ListItem.Checked = false;
                }
                UpdateCell(tolViews, ListItem);
                return; //update function is included refresh funciton.
            }

            // 改訂対象モデルの場合
            if (IsCAMModel)
            {
                // Rows of a CAM model are always shown unchecked and grey, whatever their
                // selection state.
                ListItem.BackColor = UnselectedBackColor;
                ListItem.Checked = false;
                return; //CAM型番形状モデラーにリファレンス寸法は代入記号無しで表示される。選択不可のため、選択状態を表す水色にはしない。
            }

            // 改訂元モデルの場合
            if (currentTolView.IsCamUsable && currentTolView.IsSelected)
            {
                ListItem.BackColor = SelectedBackColor;
                ListItem.Checked = true;
            }
            else
            {
                ListItem.BackColor = UnselectedBackColor;
                ListItem.Checked = false;
            }

        }
        private void SetLineColorAndFont(CAM.ToleranceView tolView, ListViewItem listViewItem,bool IsCAMModel)
        {
            // An error overrides all other styling: orange-red underlined text and "E" in the
            // marker column, with an early return.
            if (tolView.HasError)
            {
                listViewItem.ForeColor = Color.OrangeRed;
                listViewItem.Font = new Font(listViewItem.Font, FontStyle.Underline);
                listViewItem.SubItems[LIST_COL_IMAGE].Text = "E";
                return;
            }

            switch (tolView.DimStatus)
            {
                case DimStatusConstants.igDimDriving:
                    // A driving dimension that carries a formula is drawn in the driven color.
                    if (tolView.Formula != "")
                    {
                        //参照寸法の場合
                        listViewItem.ForeColor = DrivenColor;
                    }
                    else
                    {
                        listViewItem.ForeColor = DrivingColor;
                    }
                    break;
                case DimStatusConstants.igDimDriven:
                    //ホール寸法左右エッジ寸法 参照寸法をDrivenとした場合、青色表示する
                    if (tolView.ElementType == CAM.CamWorker.EToleranceType.HoleDim)
                    {
                        // Driven hole dimensions use the driving color and stay upright; other
                        // driven dimensions are italic in the driven color.
                        listViewItem.ForeColor = DrivingColor;
                    }
                    else
                    {
                        listViewItem.ForeColor = DrivenColor;
                        listViewItem.Font = new Font(listViewItem.Font, FontStyle.Italic);
                    }
                    break;
                case DimStatusConstants.igPMIDriven:
                    listViewItem.ForeColor = PMINotDriving;
                    listViewItem.Font = new Font(listViewItem.Font, FontStyle.Italic);
                    break;
                // Dimensions driven by assembly relations, assembly connections or templates are
                // brown and underlined.
                case DimStatusConstants.igDimDrivenByAssemblyRel:
                case DimStatusConstants.igDimDrivenByAssemblyConnect:
                case DimStatusConstants.igDimDrivenByTemplate:
                    listViewItem.ForeColor = Color.Brown;
                    listViewItem.Font = new Font(listViewItem.Font, FontStyle.Underline);
                    break;
                default:
                    break;
            }

            // new Font(font, FontStyle.Bold) sets the style to Bold alone, so italic or underline
            // applied above is replaced.
            if (tolView.IsCamUsable || tolView.HasCamAttribute)
            { listViewItem.Font = new Font(listViewItem.Font, FontStyle.Bold); }

            // In in-place mode, a CAM-attributed view without a nominal value shows its LineTag as
            // the marker and overrides the text color.
            if (CAMMode == CAM.CamWorker.EModelGenerateMode.GenerateInPlace)
            {
                //改訂対象の場合
                if( tolView.HasCamAttribute)
                {
                    
                    if (!tolView.HasNominalValue)
                    {
                        listViewItem.SubItems[LIST_COL_IMAGE].Text = tolView.LineTag;
                        listViewItem.ForeColor = CamDimensionColor;
                    }
                }
            }
            else if (CAMMode == CAM.CamWorker.EModelGenerateMode.GenerateNewModelFile)
            {
                // In new-file mode on a CAM model, an attributed view that is not CAM-usable shows
                // "calculated (value)", e.g. CalculatedValue 12.5 and Value 10 give "12.5 (10)".
                // On the source model, attributed views with a nominal value get LineTag and
                // CamActionColor.
                if (tolView.HasCamAttribute)
                {
                    if (IsCAMModel)
                    {
                        if (!tolView.IsCamUsable)
                        {
                            listViewItem.SubItems[ToleranceListView.LIST_COL_VALUE].Text =
                                String.Format("{0} ({1})", tolView.CalculatedValue, tolView.Value);
                        }
                    }
                    else
                    {
                        if (tolView.HasNominalValue)
                        {
                            listViewItem.SubItems[LIST_COL_IMAGE].Text = tolView.LineTag;
                            listViewItem.ForeColor = CamActionColor;
                        }
                    }
                }
            }
        }
        /// <summary>
        /// Tolerance を配列から ListView にAdd
        /// </summary>
        private bool FillListViewItem(CAM.ToleranceView tolView, ListViewItem LvItem,
                                      bool ShowAllDimensions, bool ShowAllPossible, NLS ToolNls)
        {
            // One of three filters applies, in priority order: show everything, show CAM-usable or
            // attributed views, or show only selected views.
            bool ApplyToMainList = false;

            try
            {
                if (ShowAllDimensions)
                {
                    //ユーザ指定
                    ApplyToMainList = true;
                }
                else if (ShowAllPossible) //改訂モデルで自動モードは全て；改訂元は型番使用可能なもののみ
                {
                    //ユーザーの自由命名ルール確認時は現時点で型番使用可能かどうかは関係ない
                    ApplyToMainList = tolView.IsCamUsable || tolView.HasCamAttribute ;
                }
                else
                {
                    //ここは CAM 型番形状モデラーのカスタマイズしたモードが実行されるときのみ通る。
                    ApplyToMainList = tolView.IsSelected;
                }

                // Views with errors are always shown so their problem can be seen, whichever
                // filter applied.
                ApplyToMainList = ApplyToMainList || tolView.HasError;

                //恐らくProfileかなにか使われていない寸法？
                if (!ApplyToMainList || tolView.ElementType == CAM.CamWorker.EToleranceType.Unknown)
                { return false; } 

                // Views of Unknown element type were rejected just above, even with errors.
                // Subitems are appended in LIST_COL_ order, so this sequence must match those
                // constants.
                LvItem.SubItems.Add( tolView.Name );

                LvItem.SubItems.Add(tolView.Value );

                if ( tolView.HasError)
                { LvItem.ToolTipText = tolView.ErrorMessage; }
                else if ( !string.IsNullOrEmpty( tolView.ElementName ) )
                { LvItem.ToolTipText = tolView.ElementName; }

                LvItem.SubItems.Add( tolView.Class );
                LvItem.SubItems.Add( tolView.UpperTol );
                LvItem.SubItems.Add( tolView.LowerTol );


                // Two empty cells reserve the calculation and result columns, keeping the formula
                // at LIST_COL_FORMULA.
                LvItem.SubItems.Add( "" ); //for Calculation
                LvItem.SubItems.Add( "" ); //for V
                // Without ShowFormula the row has no formula subitem at all, so code indexing
                // LIST_COL_FORMULA must check first.
                if (ShowFormula)
                { LvItem.SubItems.Add(tolView.Formula); }

                // The key stored here is what SetLineSelect uses to look up the dictionary.
                LvItem.Tag = tolView.Key;

                // Reaching this point means the filter accepted the view, so this is always true.
                return ApplyToMainList;

            }
            catch(Exception ex)
            {

                // Any exception shows a warning and rejects the row, even if some subitems were
                // already appended.
                MessageBox.Show(ex.ToString(), "CAM Modeler", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                return false; 
            }
        }
    }
}
