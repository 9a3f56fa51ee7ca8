using SolidEdgeFramework_VALRETIA;
using SolidEdgeConstants_VALRETIA;

using VALRETIA.ToolsBase;
using VALRETIA.ToolsBase.UtilityClasses;

namespace VALRETIA.SETool.CamModeler
{
    /// <summary>
    /// An instance of this class holds the necessary information for PostActions (any actions to be taken upon SolidEdge events). 
    /// We may implement actions in response to several SolidEdge Events. This might be a single action (i.e., DoDialog) or something more complex 
    /// like showing and enabeling different command buttons in dependance of SE selection Events (such that a "next" event is performed).
    /// In general, the PostActionInfo holds a command ID (to which post actions are attributed), an ActionRequest member for specifying the
    /// action we want to perform, and then there are several methods for initializing, informing and cleaning up the post action request.
    /// PostActionInfo.SetupEvents() usually sets up the SolidEdgeFramework Events and specifies to which event a "FunctionRequest" is to be attributed. 
    /// PostActionInfo.OnButtonActivate() implements simple button switching in response to SolidEdge selection events. 
    /// Independent of any options, the CommandHandler.FunctionEvents method is always called. The Toolbehavior or ToolBehaviorDialog (usually the Toolbehavior)
    /// implement methods for processing these callback SolidEdge Events if the user is involved (i.e. three coordinate points etc.). 
    /// The Toolbehavior handles other handles all possible events triggered from the SolidEdge Event object (i.e., SelectSetAborted if the user has selected
    /// ESCAPE during selection).
    /// </summary>
    class MyPostActionInfo : PostActionInfo
    {
        #region Methods
        public override void ClearActions()
        {
            base.ClearActions();
            DoPostAction = false;
        }

        public override bool IsPostActionsNeeded(int LastCommandID)
        {
            return (base.IsPostActionsNeeded(LastCommandID) && DoPostAction);
        }

        public override string ToString()
        {
            return base.ToString() + " from Tool implementation.";
        }
        #endregion
    }
}
