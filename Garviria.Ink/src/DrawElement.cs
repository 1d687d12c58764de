/*
 * Base for elements painted on a page: it keeps the owning page, a flag list and the helpers that
 * lay flags out and draw them. Flags with icon index 80 get no icon. The others form a strip of
 * square icons running left from the box's top-left corner. Hit testing, the rectangle list and
 * drawing all walk the list from last to first, so they agree on every slot. Every access to the
 * flag list is meant to happen under SyncRoot, and flags are stored in XML through SaveFlags and
 * LoadFlags.
 */
using System;
using System.Collections;
using System.Drawing;
using System.Drawing.Imaging;
using System.Xml;

using Garviria.Ink.Scribble;

namespace Garviria.Ink
{
	#region - DrawElement -

	public abstract class DrawElement : Element
	{
		private Page fPage;
		private Flags fFlags;

		public abstract void Draw(DrawElementArgs args);

		protected DrawElement(Page page, Rectangle boundingBox) :
			this(page, boundingBox, new Elements(null, null))
		{
		}

		protected DrawElement(Page page, Rectangle boundingBox, Type type) :
			this(page, boundingBox, new Elements(null, type))
		{
		}

		protected DrawElement(Page page, Rectangle boundingBox, Elements elements) :
			base(null, boundingBox, elements)
		{
			SetPage(page);
		}

		public Page Page
		{
			get {return fPage;}
		}

		/// <summary>
		/// With a page that has a document, the document becomes the lock object, so the elements
		/// of a document all share one lock. Without one, the element locks on itself. SetSyncRoot
		/// pushes the root down to all children.
		/// </summary>
		internal void SetPage(Page page)
		{
			if (page != null && page.Document != null)
				SetSyncRoot(page.Document);
			else
				SetSyncRoot(this);

			fPage = page;
		}

		/// <summary>
		/// Returns a new list of cloned flags, so callers can change the result freely. With no
		/// flags set it returns an empty list, not null.
		/// </summary>
		public virtual Flags GetFlags()
		{
			lock (SyncRoot)
			{
				if (fFlags == null)
					return new Flags();

				Flags flags = new Flags();
				foreach (Flag flag in fFlags)
					flags.Add((Flag) flag.Clone());

				return flags;
			}
		}

		public virtual void SetFlags(Flags flags)
		{
			lock (SyncRoot)
			{
				fFlags = new Flags();
				fFlags.AddRange(flags);
			}
		}

		public virtual bool HitTest(Point location)
		{
			return BoundingBox.Contains(location);
		}

		/// <summary>
		/// The first slot ends FLAG_OFFSET left of the box and each icon flag steps FLAG_SIZE
		/// further left. With box X = 1000, the last flag covers X 323 to 746 and the one before
		/// covers -100 to 323.
		/// </summary>
		public virtual Flag HitTestFlag(Point location)
		{
			lock (SyncRoot)
			{
				if (fFlags != null && fFlags.Count > 0)
				{
					Rectangle rectangle = Rectangle.Empty;
					rectangle.Location = BoundingBox.Location;
					rectangle.Width = FLAG_SIZE;
					rectangle.Height = FLAG_SIZE;
					rectangle.Offset(-FLAG_OFFSET, 0);

					for (int index = fFlags.Count - 1; index >= 0; index--)
					{
						Flag flag = fFlags[index];

						if (flag.IconIndex != 80)
						{
							rectangle.Offset(-FLAG_SIZE, 0);
							if (rectangle.Contains(location))
								return flag;
						}
					}
				}

				return null;
			}
		}

		/// <summary>
		/// Returns one rectangle per flag, in list order, with Rectangle.Empty for index-80 flags.
		/// The indexes therefore line up with those of GetFlags.
		/// </summary>
		public virtual Rectangle[] GetFlagBoundingBoxes()
		{
			ArrayList list = new ArrayList();

			lock (SyncRoot)
			{
				if (fFlags != null)
				{
					Rectangle rectangle = Rectangle.Empty;
					rectangle.Location = BoundingBox.Location;
					rectangle.Height = FLAG_SIZE;
					rectangle.Width = FLAG_SIZE;
					rectangle.X -= FLAG_OFFSET;

					for (int index = fFlags.Count - 1; index >= 0; index--)
					{
						Flag flag = fFlags[index];

						if (flag.IconIndex != 80)
						{
							// Walked from last to first like DrawFlags, so the last icon flag sits
							// next to the box, matching the drawing order.
							rectangle.X -= FLAG_SIZE;
							list.Insert(0, rectangle);
						}
						else
						{
							list.Insert(0, Rectangle.Empty);
						}
					}
				}
			}

			return (Rectangle[]) list.ToArray(typeof(Rectangle));
		}

		public virtual Rectangle BoundingBoxWithAdornments
		{
			get
			{
				lock (SyncRoot)
				{
					Rectangle rectangle = BoundingBox;
					Rectangle flag = GetFlagBoundingBox();
					if (rectangle.IsEmpty)
						return flag;

					if (flag.IsEmpty)
						return rectangle;

					return Rectangle.Union(rectangle, flag);
				}
			}
		}

		public virtual void UpdateSizeHandles(ArrayList sizeHandles) // virtual since "most" DrawElements support this
		{
			foreach (Element element in Elements)
			{
				if (element is DrawElement)
					((DrawElement) element).UpdateSizeHandles(sizeHandles);
			}
		}

		public virtual Rectangle GetSnapRectangle() // virtual since "most" DrawElements support this
		{
			return BoundingBox;
		}

		/// <summary>
		/// Reads fFlags without locking, so callers must hold SyncRoot. For two icon flags the
		/// width is 254 + 2 × 423 = 1100, placing the strip's left edge 1100 left of BoundingBox.X.
		/// With no icon flags the rectangle stays empty.
		/// </summary>
		private Rectangle GetFlagBoundingBox()
		{
			Rectangle rectangle = Rectangle.Empty;
			if (fFlags != null)
			{
				int count = 0;
				foreach (Flag flag in fFlags)
					count += flag.IconIndex == 80 ? 0 : 1;

				if (count > 0)
				{
					rectangle.Location = BoundingBox.Location;
					rectangle.Height = FLAG_SIZE;

					int width = FLAG_OFFSET + FLAG_SIZE * count;
					rectangle.Width = width;
					rectangle.Offset(-width, 0);
				}
			}

			return rectangle;
		}

		/// <summary>
		/// Draws into the same slots that HitTestFlag reports. It does not lock, so callers hold
		/// SyncRoot.
		/// </summary>
		protected virtual void DrawFlags(Graphics graphics, Rectangle clipRectangle)
		{
			if (fFlags != null && fFlags.Count > 0)
			{
				Point location = BoundingBox.Location;
				location.X -= FLAG_OFFSET;

				for (int index = fFlags.Count - 1; index >= 0; index--)
				{
					Flag flag = fFlags[index];

					if (flag.IconIndex != 80)
					{
						location.X -= FLAG_SIZE;
						DrawFlag(graphics, clipRectangle, flag, location);
					}
				}
			}
		}

		protected virtual void DrawFlag(Graphics graphics, Rectangle clipRectangle, Flag flag, Point location)
		{
			int iconIndex = flag.IconIndex;
			if (flag.Checked)
				iconIndex = flag.CheckedIconIndex;

			if (iconIndex != 80)
			{
				Image image = FlagImages.GetImage(iconIndex);
				Rectangle destinationRectangle = Rectangle.Empty;
				destinationRectangle.Location = location;
				destinationRectangle.Height = FLAG_SIZE;
				destinationRectangle.Width = FLAG_SIZE;

				graphics.DrawImage(image, destinationRectangle);
			}
		}

		/// <summary>
		/// Only the first index-80 flag counts: its BackColor fills the whole box.
		/// </summary>
		protected virtual void DrawHighlightFlags(Graphics graphics, Rectangle clipRectangle)
		{
			if (fFlags != null && fFlags.Count > 0) 
			{
				for (int index = 0; index < fFlags.Count; index++ ) 
				{
					Flag flag = fFlags[index];
					if (flag.IconIndex == 80 ) 
					{
						Brush brush = new SolidBrush(flag.BackColor);
						graphics.FillRectangle(brush, this.BoundingBox);
						return;
					}
				}
			}
		}

		/// <summary>
		/// Uses alpha 100 of 255, so the content underneath stays visible.
		/// </summary>
		protected virtual void DrawSelection(Graphics graphics, Rectangle clipRectangle, Color color) // viewport
		{
			if (BoundingBox.IntersectsWith(clipRectangle))
			{
				Brush brush = new SolidBrush(Color.FromArgb(100, color));
				graphics.FillRectangle(brush, Rectangle.Intersect(BoundingBox, clipRectangle));
			}
		}

		/// <summary>
		/// Highlights when this element's page is in a page selection or the element is listed in
		/// an element selection. Any other selection is treated as a scribble selection, and the
		/// element is highlighted when it is that selection's cursor element.
		/// </summary>
		protected virtual void DrawSelection(Graphics graphics, Rectangle clipRectangle, Selection selection, Color color)
		{
			if (selection == null)
				return;

			if (selection is PageSelection)
			{
				foreach (Page page in (PageSelection) selection)
				{
					if (page == Page)
					{
						DrawSelection(graphics, clipRectangle, color);
						return;
					}
				}
			}
			else if (selection is ElementSelection)
			{
				foreach (ElementSelectionPage page in (ElementSelection) selection)
				{
					foreach (ElementSelectionElement element in page)
					{
						if (element.Element == this)
						{
							DrawSelection(graphics, clipRectangle, color);
							return;
						}
					}
				}
			}
			else
			{
				if ((selection as ScribbleSelection).CursorElement == this)
				{
					DrawSelection(graphics, clipRectangle, color);
					return;
				}
			}
		}

		protected virtual void SaveFlags(XmlWriter xml)
		{
			if (fFlags != null)
			{
				xml.WriteStartElement("flags");

				foreach (Flag flag in fFlags)
					flag.Save(xml);

				xml.WriteEndElement();
			}
		}

		/// <summary>
		/// Expects the reader on a flags element and skips any child that is not a flag. The final
		/// Read moves past the end tag or the empty element, leaving the caller at the next node.
		/// </summary>
		protected static Flags LoadFlags(XmlReader xml)
		{
			Flags flags = new Flags();

			if (xml.Name == "flags" && !xml.IsEmptyElement)
			{
				xml.Read();
				while (xml.NodeType != XmlNodeType.EndElement)
				{
					if (xml.NodeType == XmlNodeType.Element && xml.Name == "flag")
						flags.Add(Flag.Load(xml));
					else
						xml.Skip();
				}
			}

			xml.Read();

			return flags;
		}

		internal const int FLAG_OFFSET = 254;
		internal const int FLAG_SIZE = 423;
	}

	#endregion
}
