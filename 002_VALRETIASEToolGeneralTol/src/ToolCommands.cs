/*
 * Builds the command and environment tables held by ToolCommandsBase, and decides whether command
 * 0 is enabled. The constructor fills _CommandDefinitions from language-file entries, one
 * definition per ECommandId member, and then builds _Environments, which returns an empty list
 * unless definitions exist. GetActivation lets command 0 run only for certain active document
 * types.
 */
using VALRETIA.SETool.GeneralTol.Properties;
using System;
using System.Windows.Forms;

using SolidEdgeFramework_VALRETIA;
using VALRETIA.ToolsBase;
using System.Collections.Generic;

namespace VALRETIA.SETool.GeneralTol
{
	// ToolCommands ist die Klasse, für den Zugriff vom Rahmenprogramm.
	// Sie implementiert die eigentliche Schnittstelle.
	class ToolCommands : ToolCommandsBase
	{
		private List<CommandDefinition> InitCommandList()
		{
			// RC is passed by ref to every lookup and becomes true at the first failed key,
			// staying true afterwards.
			bool RC = false;
			List<CommandDefinition> CDefs = new List<CommandDefinition>();

			// With this set, GetActivation checks the active document instead of enabling every
			// command id.
			TestActivation = true;

			//***   Commanddefinition
			for (int i = 0; i < Enum.GetValues(typeof(ToolBase.ECommandId)).Length; i++)
			{
				// The loop index is handed to each definition, so list position i matches the
				// index passed in.
				CommandDefinition CDef = new CommandDefinition(i);
				// Each key is "<CommandNLSSection>.<name>", e.g. the section followed by
				// ".CmdText".
				CDef.CommandText = GetLangText(CDef, "CmdText", ref RC);
				CDef.CommandToolTip = GetLangText(CDef, "CmdToolTip", ref RC);
				CDef.CommandGroup = GetLangText(CDef, "CmdGroup", ref RC);
				CDef.CommandIcon = GetLangText(CDef, "CmdIcon", ref RC);
				CDef.CommandStyle = GetLangInt(CDef, "CmdStyle", ref RC);
				CDef.CommandStatusText = GetLangText(CDef, "CmdStatusText", ref RC);
				CDefs.Add(CDef);
			}
			// Behaviour Tolerance setting
			CDefs[0].RunAndTerminate = false;
			// Only the first definition gets this setup: RunAndTerminate off, mouse but no
			// keyboard events, FormTolerances as its dialog and no command bar.
			CDefs[0].DoMouseEvents = true;
			CDefs[0].DoKeyboardEvents = false;
			CDefs[0].Behavior = new ToolBehavior_FormAndMouse();
			CDefs[0].DialogTypes.Add(typeof(FormTolerances));
			CDefs[0].DoDialog = true;
            CDefs[0].DoCommandBar = false;
            return CDefs;
		}
		
		private List<EnvCommands> InitEnvironmentList()
		{
			List<EnvCommands> Envs = new List<EnvCommands>();

			// With no command definitions there is no command 0 to offer, so no environment is
			// registered.
			if (_CommandDefinitions.Count == 0)
			{
				return Envs;
			}
            // Each environment offers only command 0; the trailing remarks name the document kind
            // for each id.
            Envs.Add(GetEnvCommandsForFirstCommand("{08244193-B78D-11D2-9216-00C04F79BE98}"));  // Part
            Envs.Add(GetEnvCommandsForFirstCommand("{F6031120-7D99-48a7-95FC-EEE8038D7996}"));  // Blech
            Envs.Add(GetEnvCommandsForFirstCommand("{892A1CDA-12AE-4619-BB69-C5156C929832}"));  // SG-Part
			// we need SE-Drawing, SE-Assembly to load the Addin
            Envs.Add(GetEnvCommandsForFirstCommand("{8DBC3B5F-02D6-4241-BE96-B12EAF83FAE6}"));  // SE-Blech
            Envs.Add(GetEnvCommandsForFirstCommand("{0DDABC90-125E-4cfe-9CB7-DC97FB74CCF4}"));  // SE-Rohr
            Envs.Add(GetEnvCommandsForFirstCommand("{07F05BA4-18CD-4B87-8E2F-49864E71B41F}"));  // SE-SG-Part
			Envs.Add(GetEnvCommandsForFirstCommand("{27B34941-FFCD-4768-9102-0B6698656CEA}"));	// SE-Schweißteil

            Envs.Add(GetEnvCommandsForFirstCommand("{26618396-09D6-11d1-BA07-080036230602}"));  // SG-Drawing
            Envs.Add(GetEnvCommandsForFirstCommand("{D9B0BB85-3A6C-4086-A0BB-88A1AAD57A58}"));  // SG-Drawing SES
            Envs.Add(GetEnvCommandsForFirstCommand("{26618398-09D6-11D1-BA07-080036230602}"));  // SG-ASM
            Envs.Add(GetEnvCommandsForFirstCommand("{9CBF2809-FF80-4dbc-98F2-B82DABF3530F}"));  // SG-ASM SES
			Envs.Add(GetEnvCommandsForFirstCommand("{26618395-09D6-11d1-BA07-080036230602}"));  // SG-OLE
            return Envs;
		}
		
		private EnvCommands GetEnvCommandsForFirstCommand(string environmentCATID)
		{
			// The id is lower-cased, so mixed-case literals above all end up in one casing.
			return new EnvCommands()
			{
				Catid = environmentCATID.ToLower(),
				CommandIDs = new System.Collections.ObjectModel.Collection<int>() { 0 }
			};
		}
		
		/// <summary>
		/// Once FoundError is already true, the || short-circuits and ShowLangFileError is skipped,
		/// so only the first failing key produces a message box.
		/// </summary>
		private string GetLangText(CommandDefinition CDef, string name, ref bool FoundError)
		{
			string txt;
			int RC = 0;
			string tip = string.Format("{0}.{1}", CDef.CommandNLSSection, name);

			txt = VALRETIATool.ToolNls.GetNLString(tip, ref RC);
			FoundError = (FoundError || ShowLangFileError(RC, tip));
			return txt;
		}
		
		/// <summary>
		/// Same lookup as GetLangText but reads the entry as an integer.
		/// </summary>
		private int GetLangInt(CommandDefinition CDef, string name, ref bool FoundError)
		{
			int val;
			int RC = 0;
			string tip = string.Format("{0}.{1}", CDef.CommandNLSSection, name);

			val = VALRETIATool.ToolNls.GetNLInt(tip, ref RC);
			FoundError = (FoundError || ShowLangFileError(RC, tip));
			return val;
		}

		/// <summary>
		/// Any nonzero code shows a box and returns true; a code outside the three cases still
		/// shows one, with empty text.
		/// </summary>
		private bool ShowLangFileError(int RC, string Tip)
		{
			bool FoundError = false;
			string s = "";

			if (RC != 0)
			{
				switch (RC)
				{
					case (int)ToolBaseFunctions.NLSError.NLS_NOT_FOUND:
						s = "Key: " + Tip + " not found";
						break;
					case (int)ToolBaseFunctions.NLSError.NLS_SUBTITUDE_ERROR:
						s = "Substitute error: " + Tip;
						break;
					case (int)ToolBaseFunctions.NLSError.NLS_VALUE_ERROR:
						s = "Value error: " + Tip;
						break;
				}
				MessageBox.Show(s, "GenTol", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
				FoundError = true;
			}
			return FoundError;
		}

		/// <summary>
		/// Definitions must come first because InitEnvironmentList reads _CommandDefinitions.Count.
		/// </summary>
		internal ToolCommands()
		{
			_CommandDefinitions = InitCommandList();
			_Environments = InitEnvironmentList();
		}
		
		public override int GetActivation(int CmdId, SolidEdgeFramework_VALRETIA.Application SEApplication)
		{
			// Without testing, every command id is enabled.
			if (!TestActivation) return (int)Activation.Enabled;   // kein weiterer Test nötig

			if (CmdId == 0)  // nur diese Commands aktiv
			{
				// A draft document enables the command only while its active sheet is a working
				// section; any other section type falls through to the final else and is disabled.
				if (SEApplication.ActiveDocumentType == DocumentTypeConstants.igDraftDocument &&
					(SEApplication.ActiveDocument as SolidEdgeDraft_VALRETIA.DraftDocument).ActiveSheet.SectionType == SolidEdgeDraft_VALRETIA.SheetSectionTypeConstants.igWorkingSection)
				{
					return (int)Activation.Enabled;
				}
				else if (SEApplication.ActiveDocumentType == DocumentTypeConstants.igAssemblyDocument ||
						SEApplication.ActiveDocumentType == DocumentTypeConstants.igPartDocument ||
						SEApplication.ActiveDocumentType == DocumentTypeConstants.igSheetMetalDocument)
				{
					// Assembly, part and sheet-metal documents enable it with no further check.
					return (int)Activation.Enabled;
				}
				else  // noch nicht das aktive Doc
				{
					// Every other document type, including none being active, disables it.
					return (int)Activation.Disabled;
				}
			}
			else
			{
				return (int)Activation.Disabled;
			}
		}
	}
}
