/*
 * Extends PostActionInfo so that post actions run only when the base check passes and DoPostAction
 * is set, and marks ToString output as coming from the tool.
 */
using VALRETIA.ToolsBase;
using VALRETIA.ToolsBase.UtilityClasses;
using System.Linq;

namespace VALRETIA.SETool.GeneralTol
{
    class MyPostActionInfo : PostActionInfo
    {
        public string TestProp { get; set; }

        public override void ClearActions()
        {
            base.ClearActions();
        }
    
        /// <summary>
        /// Both conditions must hold: with DoPostAction false, no post action is reported as
        /// needed, whatever the base accepts for LastCommandID.
        /// </summary>
        public override bool IsPostActionsNeeded(int LastCommandID)
        {
            return base.IsPostActionsNeeded(LastCommandID) && base.DoPostAction;
        }

        public override string ToString()
        {
            return base.ToString() + " from Tool implementation.";
        }
    }
}
