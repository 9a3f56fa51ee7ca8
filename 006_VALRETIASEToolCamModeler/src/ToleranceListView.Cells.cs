using System.Collections.Generic;
using System.Windows.Forms;

using CAM = VALRETIA.SETool.CamModeler.CAM;

namespace VALRETIA.SETool.CamModeler
{
    internal partial class ToleranceListView
    {
        /// <summary>
        /// Shows a row's calculation and calculated value as they are now (the row's tolerance view is made anew) and
        /// colours the row.
        /// </summary>
        internal void UpdateCell(Dictionary<string, CAM.ToleranceView> toleranceViews, ListViewItem listItem)
        {
            string key = listItem.Tag.ToString();
            CAM.ToleranceView tolView = toleranceViews[key] = new CAM.ToleranceView(toleranceViews[key]);
            bool calculated = tolView.IsCamUsable && !tolView.HasError;
            listItem.SubItems[LIST_COL_CALCULATION].Text = calculated ? tolView.CalculationType : "";
            listItem.SubItems[LIST_COL_RESULT_VALUE].Text = calculated ? tolView.CalculatedValue : "";
            SetLineColorAndFont(tolView, listItem, IsCAMModel);
        }
    }
}
