/*
 * Base for all page elements: a bounding box, a collection of child elements and a lock object
 * that the element shares with its children. Resizing a parent moves and scales its children to
 * match. Long strings are written in wrapped form and read back from it, and elements sort in
 * reading order.
 */
using System;
using System.Drawing;
using System.Xml;

namespace Garviria.Ink
{
	#region - Element -

	public abstract class Element : ICloneable, IComparable
	{
		private object fRoot;
		private Rectangle fBoundingBox;
		private Elements fElements;

		public abstract void Save(XmlWriter xml);

		public abstract object Clone();

		protected Element(object root, Rectangle boundingBox, Type type) :
			this(root, boundingBox, new Elements(root, type))
		{
		}

		protected Element(object root, Rectangle boundingBox, Elements elements)
		{
			fRoot = root;
			fBoundingBox = boundingBox;
			fElements = elements;
		}

		public object SyncRoot
		{
			get {return fRoot;}
		}

		/// <summary>
		/// Recurses, so a whole subtree switches to the new lock together.
		/// </summary>
		internal void SetSyncRoot(object root)
		{
			fRoot = root;
			fElements.SetSyncRoot(root);
			foreach (Element element in fElements)
				element.SetSyncRoot(root);
		}

		public virtual Rectangle BoundingBox
		{
			get
			{
				lock (fRoot)
				{
					return fBoundingBox;
				}
			}

			// The children are moved by the change in position and scaled from the old origin.
			// fBoundingBox is assigned only at the end, because the loop reads the old box.
			// Example: the box goes from (0,0,100,100) to (0,0,200,100) and a child sits at
			// (20,20,10,10). xScale is 2, the child moves right by 20 to X 40, and its width
			// becomes 20.
			set
			{
				lock (fRoot)
				{
					if (Elements.Count > 0)
					{
						double xScale = value.Width / (double)BoundingBox.Width;
						double yScale = value.Height / (double)BoundingBox.Height;

						int xOffset = value.X - BoundingBox.X;
						int yOffset = value.Y - BoundingBox.Y;

						foreach (Element element in Elements)
						{
							Rectangle elementRectangle = element.BoundingBox;
							elementRectangle.Offset(xOffset, yOffset);

							if (xScale != 1.0 || yScale != 1.0)
							{
								int xElOffset = elementRectangle.X - BoundingBox.X;
								int yElOffset = elementRectangle.Y - BoundingBox.Y;
								elementRectangle.Offset((int)-(xElOffset * (1.0 - xScale)),
									(int)-(yElOffset * (1.0 - yScale)));

								elementRectangle.Width = (int)(elementRectangle.Width * xScale);
								elementRectangle.Height = (int)(elementRectangle.Height * yScale);
							}

							element.BoundingBox = elementRectangle;
						}
					}

					fBoundingBox = value;
				}
			}
		}

		public Elements Elements
		{
			get
			{
				return fElements;
			}
		}

		internal virtual void Reconstitute(InkIds inkIds)
		{
			foreach (Element element in Elements)
				element.Reconstitute(inkIds);
		}

		/// <summary>
		/// Splits the value into 80-character chunks joined by CRLF. A 200-character value becomes
		/// 80 + 80 + 40 characters with two line breaks.
		/// </summary>
		internal static void WriteLongString(XmlWriter xml, string localName, string value)
		{
			xml.WriteStartElement(localName);

			for (int index = 0; index < value.Length; index += 80)
			{
				int length = Math.Min(80, value.Length - index);

				xml.WriteString(value.Substring(index, length));

				if (index + length < value.Length)
					xml.WriteWhitespace("\r\n");
			}

			xml.WriteEndElement();
		}

		internal static string ReadLongString(XmlReader xml, string localName)
		{
			string value = xml.ReadElementString(localName);
			value = value.Replace("\r\n", "");

			return value;
		}

		#region - IComparable Members -

		/// <summary>
		/// Orders elements top to bottom, then left to right. Boxes that overlap both vertically
		/// and horizontally are ordered by top edge and then by left edge, and they compare equal
		/// only when both edges match.
		/// </summary>
		public int CompareTo( object obj )
		{
			if( !(obj is Element ) )
			{
				throw new ArgumentException( "obj is not the same type as this instance." );
			}

			Element element = obj as Element;

			// if they are definitely above
			if (BoundingBox.Bottom <= element.BoundingBox.Top)
			{
				return -1;
			}

			// if they are definitely below
			if (element.BoundingBox.Bottom <= BoundingBox.Top)
			{
				return 1;
			}

			// if this element comes before to
			if (BoundingBox.Right <= element.BoundingBox.Left)
			{
				return -1;
			}

			// if the element is before this element
			if (element.BoundingBox.Right <= BoundingBox.Left)
			{
				return 1;
			}

			if (BoundingBox.Top < element.BoundingBox.Top)
			{
				return -1;
			}

			if (element.BoundingBox.Top < BoundingBox.Top)
			{
				return 1;
			}

			if (BoundingBox.Left < element.BoundingBox.Left)
			{
				return -1;
			}

			if (element.BoundingBox.Left < BoundingBox.Left)
			{
				return 1;
			}

			return 0;
		}

		#endregion
	}

	#endregion
}
