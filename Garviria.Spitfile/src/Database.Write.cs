using System.Collections;
using System.Globalization;
using System.Xml;

namespace Garviria.Spitfile
{
	public partial class Database
	{
		// Recursively writes the content of a complex element whose start tag is already written:
		// its attributes first, then its text value and its child elements, the inverse of
		// LoadComplexElement (repeated children stand in an ArrayList).
		private void WriteComplexElement(XmlTextWriter xml, IDictionary data)
		{
			if (data[AttributesKey] is IDictionary)
				WriteAttributes(xml, (IDictionary)data[AttributesKey]);

			foreach (DictionaryEntry item in data)
			{
				string key = (string)item.Key;
				if (key == AttributesKey || item.Value == null)
					continue;
				if (key == ValueKey)
				{
					foreach (object value in (item.Value is ArrayList ? (ArrayList)item.Value : new ArrayList { item.Value }))
						xml.WriteString(System.Convert.ToString(value, CultureInfo.InvariantCulture));
					continue;
				}
				foreach (object value in (item.Value is ArrayList ? (ArrayList)item.Value : new ArrayList { item.Value }))
				{
					xml.WriteStartElement(key);
					if (value is IDictionary)
						WriteComplexElement(xml, (IDictionary)value);
					else if (value != null)
						xml.WriteString(System.Convert.ToString(value, CultureInfo.InvariantCulture));
					xml.WriteEndElement();
				}
			}
		}
	}
}
