/*
 * Holds one word element together with its start and end index.
 */
using System.Windows.Forms;
using System.Xml.Serialization;
    
namespace Garviria.Ink.Dialogs
{
    class Mapping
    {
        public InkWordElement Word;
        public int StartIndex, EndIndex;
    }
}
