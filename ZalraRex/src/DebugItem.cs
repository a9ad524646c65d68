/*
 * Holds one debug entry's name and checked state, which are written as the name and selected XML
 * attributes of each debugItem element.
 */
using System.Xml.Serialization;

namespace ZalraRex
{
    public class DebugItem
    {
        [XmlAttribute("name")]
        public string name;
        [XmlAttribute("selected")]
        public bool selected;

        public DebugItem()
        { }

        public DebugItem(string Name, bool Selected)
        {
            name = Name;
            selected = Selected;
        }
    }

}
