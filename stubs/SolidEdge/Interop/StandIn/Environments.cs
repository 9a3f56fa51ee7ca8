// Stand-in for Solid Edge's environments: the 14 environments add-ins are connected to, each with the
// command bar buttons an add-in added there.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using SolidEdgeFramework_VALRETIA;
using Environment = SolidEdgeFramework_VALRETIA.Environment;

namespace SolidEdge.StandIn
{
    public class StandInEnvironments : Environments
    {
        public const string ApplicationName = "Application";

        private readonly List<StandInEnvironment> _items = new List<StandInEnvironment>
        {
            new StandInEnvironment(ApplicationName, "{26618394-09D6-11d1-BA07-080036230602}"),
            new StandInEnvironment("Part", "{26618396-09D6-11d1-BA07-080036230602}"),
            new StandInEnvironment("Sync Part", "{D9B0BB85-3A6C-4086-A0BB-88A1AAD57A58}"),
            new StandInEnvironment("Assembly", "{26618395-09D6-11d1-BA07-080036230602}"),
            new StandInEnvironment("Sync Assembly", "{2C3C2A72-3A4A-471d-98B5-E3A8CFA4A2BF}"),
            new StandInEnvironment("SheetMetal", "{26618398-09D6-11D1-BA07-080036230602}"),
            new StandInEnvironment("Sync SheetMetal", "{9CBF2809-FF80-4dbc-98F2-B82DABF3530F}"),
            new StandInEnvironment("Sketch", "{0DDABC90-125E-4cfe-9CB7-DC97FB74CCF4}"),
            new StandInEnvironment("3DSketch", "{07F05BA4-18CD-4B87-8E2F-49864E71B41F}"),
            new StandInEnvironment("Draft", "{08244193-B78D-11D2-9216-00C04F79BE98}"),
            new StandInEnvironment("Drawing View Edit", "{8DBC3B5F-02D6-4241-BE96-B12EAF83FAE6}"),
            new StandInEnvironment("2D Model", "{F6031120-7D99-48a7-95FC-EEE8038D7996}"),
            new StandInEnvironment("Edit Block View", "{892A1CDA-12AE-4619-BB69-C5156C929832}"),
            new StandInEnvironment("Edit Block InPlace", "{308A1927-CDCE-4b92-B654-241362608CDE}"),
        };

        public int Count => _items.Count;

        /// <summary>By 1-based index, by name or by CATID.</summary>
        public Environment Item(object Index) => Find(Index) ?? throw new ArgumentException("No environment " + Index);

        public StandInEnvironment Find(object index)
        {
            if (index is int i) return _items[i - 1];
            string key = Convert.ToString(index);
            return _items.FirstOrDefault(e => string.Equals(e.Name, key, StringComparison.OrdinalIgnoreCase)
                                           || string.Equals(e.CATID, key, StringComparison.OrdinalIgnoreCase));
        }

        public IEnumerator GetEnumerator() => _items.GetEnumerator();
    }

    public class StandInEnvironment : Environment
    {
        private readonly StandInCommandBars _commandBars = new StandInCommandBars();

        public StandInEnvironment(string name, string catid)
        {
            Name = name;
            CATID = catid;
        }

        public string Name { get; }
        public string CATID { get; }
        public CommandBars CommandBars => _commandBars;
        public StandInCommandBars Buttons => _commandBars;
    }

    /// <summary>The buttons add-ins added to one environment, in the order they were added.</summary>
    public class StandInCommandBars : CommandBars, IEnumerable<StandInCommandBarButton>
    {
        private readonly List<StandInCommandBarButton> _buttons = new List<StandInCommandBarButton>();

        public CommandBarButton FindControl(SeControlType Type, object Id, object Tag, object Visible)
        {
            int id = Convert.ToInt32(Id);
            // Only Id picks the button in this stub: Type, Tag and Visible are ignored, and the
            // first button added with that command ID is returned, or null when none has it. Solid
            // Edge's FindControl also uses Type, Tag and Visible as search criteria.
            return _buttons.FirstOrDefault(b => b.CommandID == id);
        }

        internal void Add(StandInCommandBarButton button) => _buttons.Add(button);

        public IEnumerator<StandInCommandBarButton> GetEnumerator() => _buttons.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => _buttons.GetEnumerator();
    }

    public class StandInCommandBarButton : CommandBarButton
    {
        public StandInCommandBarButton(StandInAddIn addIn, string commandBarName, int commandId)
        {
            AddIn = addIn;
            CommandBarName = commandBarName;
            CommandID = commandId;
        }

        public StandInAddIn AddIn { get; }
        /// <summary>Ribbon tab and group, joined by a line feed.</summary>
        public string CommandBarName { get; }
        public int CommandID { get; }
        /// <summary>The image file LoadFace was given.</summary>
        public string FaceFile { get; private set; }
        public int Style { get; set; }
        public string HelpFile { get; set; }
        public int HelpContextId { get; set; }

        public void LoadFace(string FileName)
        {
            if (!System.IO.File.Exists(FileName)) throw new System.IO.FileNotFoundException("No button image", FileName);
            FaceFile = FileName;
        }
    }
}
