/*
 * Holds an embedded object element read from page XML. FromXml tries to hand the element to the
 * static FromXml of the class and assembly it names, searching only assemblies already loaded.
 * When that fails it keeps the element name, extra attributes, inner XML, an optional base64 image
 * and the failure text. Save writes these back in the same shape, so the element survives a load
 * and save round trip. Draw shows the image scaled into the bounding box or, when there is no
 * image, a translucent orange-red box.
 */
using System;
using System.Collections;
using System.IO;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Xml;

namespace Garviria.Ink
{
	internal class ObjectElement : DrawElement
	{
		/// <summary>
		/// Extra attribute kept verbatim so Save can write it back.
		/// </summary>
		private class NameValuePair
		{
			private string fName;
			private string fValue;

			public NameValuePair(string name, string value)
			{
				this.fName = name;
				this.fValue = value;
			}

			public string Name
			{
				get { return this.fName; }
			}

			public string Value
			{
				get { return this.fValue; }
			}
		}

		private ArrayList fNameValues;

		private string fClassName;
		private string fAssemblyName;

		private string fInner;
		private string fReason;
		private string fName;
		private Image fImage;
		/// <summary>
		/// Raw image bytes kept for Save; fImage is decoded from them.
		/// </summary>
		private byte[] fBytes;

		private ObjectElement(Scribble.Page page, Rectangle boundingBox) : base(page, boundingBox)
		{
			this.fName = "object";
		}

		private string Name
		{
			set { this.fName = value; }
		}

		private string InnerXML
		{
			set { this.fInner = value; }
		}

		private string Reason
		{
			set { this.fReason = value; }
		}

		private string ClassName
		{
			set { this.fClassName = value; }
		}

		private string AssemblyName
		{
			set { this.fAssemblyName = value; }
		}

		private ArrayList NameValues
		{
			set { this.fNameValues = value; }
		}

		private byte[] Bytes
		{
			// Null is ignored, leaving any earlier bytes and image in place; the memory stream
			// stays open because Image.FromStream needs it for the image's lifetime.
			set
			{
				if (value != null)
				{
					this.fBytes = value;
					MemoryStream ms = new MemoryStream();
					ms.Write(this.fBytes, 0, this.fBytes.Length);
					ms.Seek(0, System.IO.SeekOrigin.Begin);
					this.fImage = Image.FromStream(ms);
				}
			}
		}

		public override void Draw(DrawElementArgs args)
		{
			lock (this.SyncRoot)
			{
				if (this.fImage == null)
				{
					args.Graphics.FillRectangle(new SolidBrush(Color.FromArgb(64, Color.OrangeRed)), BoundingBox);
				}
				else
				{
					// The interpolation mode is restored so the high-quality setting does not
					// carry into later drawing on the same Graphics.
					InterpolationMode mode = args.Graphics.InterpolationMode;
					args.Graphics.InterpolationMode = InterpolationMode.High;
					args.Graphics.DrawImage(this.fImage, this.BoundingBox);
					args.Graphics.InterpolationMode = mode;
				}
			}
		}
		
		/// <summary>
		/// Writes the element under its original name: class, assembly and bounds first, then the
		/// kept attributes in read order, then the image and the raw inner XML. fNameValues must
		/// already be set, which FromXml and Clone do.
		/// </summary>
		public override void Save(XmlWriter xml)
		{
			lock(this.SyncRoot)
			{
				xml.WriteStartElement(fName);

				if (this.fClassName != null)
					xml.WriteAttributeString("class", this.fClassName);

				if (this.fAssemblyName != null)
					xml.WriteAttributeString("assembly", this.fAssemblyName);

				xml.WriteAttributeString("x", this.BoundingBox.X.ToString(System.Globalization.CultureInfo.InvariantCulture));
				xml.WriteAttributeString("y", this.BoundingBox.Y.ToString(System.Globalization.CultureInfo.InvariantCulture));
				xml.WriteAttributeString("width", this.BoundingBox.Width.ToString(System.Globalization.CultureInfo.InvariantCulture));
				xml.WriteAttributeString("height", this.BoundingBox.Height.ToString(System.Globalization.CultureInfo.InvariantCulture));

				foreach (NameValuePair nvp in this.fNameValues)
				{
					xml.WriteAttributeString(nvp.Name, nvp.Value);
				}

				if (this.fBytes != null)
				{
					string encoded = Convert.ToBase64String(this.fBytes);
					Element.WriteLongString(xml, "image", encoded);
				}

				if (this.fInner != null && this.fInner.Length > 0)
				{
					xml.WriteRaw(this.fInner);
				}

				xml.WriteEndElement();
			}
		}

		/// <summary>
		/// Returns the named class's own element when delegation succeeds. Any failure along the
		/// way, including an exception from reflection or from the invoked method, only sets the
		/// reason and falls through to building an ObjectElement.
		/// </summary>
		public static new Element FromXml(Scribble.Page page, XmlReader xml)
		{
			Rectangle bounds = Rectangle.Empty;
			
			ArrayList nameValues = new ArrayList();
			string assembly = null;
			string objClass = null;
			byte[] bytes = null;

			// Bounds attributes are parsed as invariant integers; any attribute other than bounds,
			// class and assembly is kept as a name-value pair in document order.
			while (xml.MoveToNextAttribute())
			{
				switch (xml.Name)
				{
					case "x":
						bounds.X = Convert.ToInt32(xml.Value, System.Globalization.CultureInfo.InvariantCulture);
						break;
					case "y":
						bounds.Y = Convert.ToInt32(xml.Value, System.Globalization.CultureInfo.InvariantCulture);
						break;
					case "width":
						bounds.Width = Convert.ToInt32(xml.Value, System.Globalization.CultureInfo.InvariantCulture);
						break;
					case "height":
						bounds.Height = Convert.ToInt32(xml.Value, System.Globalization.CultureInfo.InvariantCulture);
						break;
					case "class":
						objClass = xml.Value;
						break;
					case "assembly":
						assembly = xml.Value;
						break;
					default:
						nameValues.Add(new NameValuePair(xml.Name, xml.Value));
						break;
				}
			}

			string reason = "No class or assembly specified";
			if (objClass != null && objClass.Length > 0 && assembly != null && assembly.Length > 0)
			{
				try
				{
					// Moves the reader from the attributes back onto the element before handing it
					// to the delegate FromXml.
					xml.MoveToElement();

					System.Reflection.Assembly a = FindLoadedAssembly(assembly);
					Type type = a == null ? null : a.GetType(objClass);
					if (type == null || !typeof(DrawElement).IsAssignableFrom(type))
					{
						reason = "Could not find class " + objClass + " in assembly " + assembly + ".";
					}
					else
					{
						// Looks up a public method named FromXml; if the class has several
						// overloads with that name, GetMethod throws and the exception message
						// becomes the reason.
						System.Reflection.MethodInfo m = type.GetMethod("FromXml");
						if (m == null || !m.IsStatic)
						{
							reason = "Could not find static method FromXML in class " + objClass + ".";
						}
						else
						{
							object o = m.Invoke(null, new Object[]{page, xml});
							if (o == null || !(o is DrawElement))
							{
								reason = "Could not create a DrawElement from call to FromXML";
							}
							else
							{
								return (DrawElement)o;
							}
						}
					}
				}
				catch (Exception x)
				{
					reason = x.Message;
				}
			}

			// Returns to the element node whether or not delegation was tried.
			xml.MoveToElement();

			string name = xml.Name;
			string innerXml = null;

			// An empty element has no children, so one Read moves past it.
			if (xml.IsEmptyElement)
			{
				xml.Read();
			}
			else
			{
				System.Text.StringBuilder sb = new System.Text.StringBuilder();

				int innerDepth = xml.Depth;
				xml.Read();
				// Reads child nodes until the reader is back at the element's own depth;
				// ReadElementString and ReadOuterXml each advance the reader.
				while (xml.Depth > innerDepth)
				{
					if (xml.Name == "image" && !xml.IsEmptyElement)
					{
						string text = xml.ReadElementString();
						// A leading seven-character base64: prefix is stripped before decoding, so
						// text with or without the prefix decodes the same way.
						if (string.Compare(text, 0, "base64:", 0, 7) == 0)
						{
							bytes = Convert.FromBase64String(text.Substring(7));
						}
						else
						{
							bytes = Convert.FromBase64String(text);
						}
					}
					else
					{
						sb.Append(xml.ReadOuterXml());
					}
				}
				if (sb != null)
				{
					innerXml = sb.ToString();
				}
			}

			ObjectElement element = new ObjectElement(page, bounds);
			element.Name = name;
			element.ClassName = objClass;
			element.AssemblyName = assembly;
			element.Reason = reason;
			element.NameValues = nameValues;
			element.InnerXML = innerXml;
			element.Bytes = bytes;

			return element;
		}

		/// <summary>
		/// Matches the simple name or the full name, ignoring case, against assemblies already
		/// loaded in the current domain; nothing new is loaded, and null means no match.
		/// </summary>
		private static System.Reflection.Assembly FindLoadedAssembly(string name)
		{
			foreach (System.Reflection.Assembly loaded in AppDomain.CurrentDomain.GetAssemblies())
			{
				if (string.Compare(loaded.GetName().Name, name, true, System.Globalization.CultureInfo.InvariantCulture) == 0
					|| string.Compare(loaded.FullName, name, true, System.Globalization.CultureInfo.InvariantCulture) == 0)
					return loaded;
			}
			return null;
		}

		/// <summary>
		/// The byte array is copied, so the clone decodes its own image, while the name-value list
		/// is shared with the original.
		/// </summary>
		public override object Clone()
		{
			ObjectElement element = new ObjectElement(this.Page, this.BoundingBox);
			element.AssemblyName = this.fAssemblyName;
			element.ClassName = this.fClassName;
			element.Bytes = this.fBytes == null ? null : (byte[])this.fBytes.Clone();
			element.InnerXML = this.fInner;
			element.Name = this.fName;
			element.NameValues = this.fNameValues;
			element.Reason = this.fReason;
			return element;
		}
	}
}
