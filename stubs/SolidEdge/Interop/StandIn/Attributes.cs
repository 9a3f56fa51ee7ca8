// Stand-in for Solid Edge's attribute sets (the host is not rebuilt): named sets of named values kept on an
// object's element (dimension, hole data, model) as
//   <AttributeSet Name="PBUCAMAction"><Attribute Name="NominalValue" Type="Double" Value="0.025"/></AttributeSet>
// Type is Double for numbers, absent for texts.
using System;
using System.Collections;
using System.Globalization;
using System.Linq;
using System.Xml.Linq;
using SolidEdgeFramework_VALRETIA;

namespace SolidEdge.StandIn
{
    public class StandInAttributeSets : AttributeSets
    {
        private readonly StandInDocument _doc;
        private readonly XElement _owner;

        public StandInAttributeSets(StandInDocument doc, XElement owner)
        {
            _doc = doc;
            _owner = owner;
        }

        public AttributeSet Add(string Name)
        {
            var set = new XElement("AttributeSet", new XAttribute("Name", Name));
            _owner.Add(set);
            _doc.Dirty = true;
            return new StandInValueSet(_doc, set, "Attribute");
        }

        public void Remove(string Name)
        {
            _owner.Elements("AttributeSet").Where(e => (string)e.Attribute("Name") == Name).Remove();
            _doc.Dirty = true;
        }

        public IEnumerator GetEnumerator() =>
            _owner.Elements("AttributeSet").Select(e => new StandInValueSet(_doc, e, "Attribute")).ToList().GetEnumerator();
    }

    /// <summary>A set of named values: an attribute set (Attribute children) or a property set (Property children).</summary>
    public class StandInValueSet : AttributeSet, Properties
    {
        private readonly StandInDocument _doc;
        private readonly XElement _node;
        private readonly string _itemName;

        public StandInValueSet(StandInDocument doc, XElement node, string itemName)
        {
            _doc = doc;
            _node = node;
            _itemName = itemName;
        }

        public string SetName => (string)_node.Attribute("Name");
        public int Count => _node.Elements(_itemName).Count();

        public SolidEdgeFramework_VALRETIA.Attribute Add(string Name) => AddValue(Name);

        public void Remove(string Name)
        {
            _node.Elements(_itemName).Where(e => (string)e.Attribute("Name") == Name).Remove();
            _doc.Dirty = true;
        }

        public Property Add(string Name, object Value)
        {
            StandInNamedValue property = AddValue(Name);
            property.Value = Value;
            return property;
        }

        private StandInNamedValue AddValue(string name)
        {
            var a = new XElement(_itemName, new XAttribute("Name", name), new XAttribute("Value", ""));
            _node.Add(a);
            _doc.Dirty = true;
            return new StandInNamedValue(_doc, a);
        }

        /// <summary>The value of that name; throws when there is none.</summary>
        public Property Item(object Index)
        {
            XElement item = _node.Elements(_itemName).FirstOrDefault(e => (string)e.Attribute("Name") == Convert.ToString(Index));
            return item == null ? throw new ArgumentException("No " + _itemName + " " + Index + " in " + SetName) : new StandInNamedValue(_doc, item);
        }

        public IEnumerator GetEnumerator() =>
            _node.Elements(_itemName).Select(e => new StandInNamedValue(_doc, e)).ToList().GetEnumerator();
    }

    /// <summary>An attribute or a property: Name and Value attributes, Type="Double" for a number.</summary>
    public class StandInNamedValue : SolidEdgeFramework_VALRETIA.Attribute, Property
    {
        private readonly StandInDocument _doc;
        private readonly XElement _node;

        public StandInNamedValue(StandInDocument doc, XElement node)
        {
            _doc = doc;
            _node = node;
        }

        public string Name => (string)_node.Attribute("Name");

        /// <summary>The variant type by the Type attribute: 3 Integer, 5 Double, 11 Boolean, 64 Date, else 31 (text).</summary>
        public int Type
        {
            get
            {
                switch ((string)_node.Attribute("Type"))
                {
                    case "Integer": return 3;
                    case "Double": return 5;
                    case "Boolean": return 11;
                    case "Date": return 64;
                    default: return 31;
                }
            }
        }

        public void Delete()
        {
            _node.Remove();
            _doc.Dirty = true;
        }

        /// <summary>A double for Type="Double", else the text.</summary>
        public object Value
        {
            get => (string)_node.Attribute("Type") == "Double" ? (object)Xml.GetDouble(_node, "Value") : (string)_node.Attribute("Value");
            set
            {
                bool number = value is double || value is float;
                _node.SetAttributeValue("Type", number ? "Double" : null);
                _node.SetAttributeValue("Value", number ? Xml.Format(Convert.ToDouble(value)) : Convert.ToString(value, CultureInfo.InvariantCulture));
                _doc.Dirty = true;
            }
        }
    }
}
