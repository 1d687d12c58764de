using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Garviria.Ink.Scribble
{
	/// <summary>
	/// Lets a handler cancel a hyperlink launch or change the address that gets started.
	/// </summary>
	public class HyperlinkCancelEventArgs : CancelEventArgs
	{
		private string fUrl;

		public HyperlinkCancelEventArgs(string url)
		{
			fUrl = url;
		}

		public string Url
		{
			get { return fUrl; }
			set { fUrl = value; }
		}
	}

	public partial class Scribble : Doodle
	{
		/// <summary>
		/// The zoom steps of ZoomIn and ZoomOut, ascending.
		/// </summary>
		private static readonly float[] fZoomLevels = new float[] { 0.33f, 0.5f, 0.67f, 0.75f, 1.0f, 1.25f, 1.5f, 2.0f, 4.0f, 8.0f };

		/// <summary>
		/// Pixels from the edge within which a drag over the control scrolls it.
		/// </summary>
		private const int DRAG_SCROLL_MARGIN = 20;

		// Backing fields of the DocumentChanging, DocumentChanged, PageChanging, PageChanged and
		// LaunchingHyperlink events.
		private EventHandler fDocumentChanging;
		private EventHandler fDocumentChanged;
		private EventHandler fPageChanging;
		private EventHandler fPageChanged;
		private HyperlinkCancelEventHandler fLaunchingHyperlink;

		private delegate void HyperlinkDelegate(string url);
		private delegate void SetDocumentDelegate(Document document);

		/// <summary>
		/// Which edges of a rectangle snap, or were snapped to.
		/// </summary>
		[Flags]
		internal enum SnapLocations
		{
			None = 0,
			Left = 1,
			Right = 2,
			Top = 4,
			Bottom = 8,
			Horizontal = Left | Right,
			Vertical = Top | Bottom,
			All = Horizontal | Vertical
		}

		/// <summary>
		/// What a rectangle snapped to: nothing (Auto), the grid (Default), a stationery line or
		/// another element.
		/// </summary>
		internal enum SnapType
		{
			Auto = 0,
			Default,
			Line,
			Element
		}

		/// <summary>
		/// The result of Snap: the moved source rectangle and what it snapped to on each axis.
		/// </summary>
		internal class SnapInfo
		{
			public Rectangle SourceRectangle;
			public SnapLocations SourceLocations;
			public SnapLocations TargetLocations;
			public SnapType HorizontalType;
			public SnapType VerticalType;
			public DrawElement TargetHorizontalElement;
			public DrawElement TargetVerticalElement;
			public Rectangle TargetHorizontalRectangle;
			public Rectangle TargetVerticalRectangle;
		}

		/// <summary>
		/// A handle box shown around an element, and what a hit test found in it.
		/// </summary>
		internal class BubbleInfo
		{
			public Rectangle BubbleRectangle;
			public DrawElement Element;
			public int TextParagraph = -1;
			public bool WholeBox;
			public ArrayList ColumnBreaks = new ArrayList();
			public bool SizeHit;
			public int ColumnHit = -1;
		}

		/// <summary>
		/// The X and Y scale from object space to pixels.
		/// </summary>
		internal struct Scale2d
		{
			public float X;
			public float Y;

			public Scale2d(float x, float y)
			{
				X = x;
				Y = y;
			}
		}

		internal enum FitOperation
		{
			Width,
			Height,
			Page
		}

		/// <summary>
		/// Orders rectangles top to bottom, then left to right.
		/// </summary>
		private class Rectangle2DComparer : IComparer
		{
			public int Compare(object x, object y)
			{
				Rectangle a = (Rectangle)x;
				Rectangle b = (Rectangle)y;
				if (a.Y != b.Y)
					return a.Y.CompareTo(b.Y);
				return a.X.CompareTo(b.X);
			}
		}

		/// <summary>
		/// While something is dragged over the control, scrolls it when the pointer is near an edge.
		/// </summary>
		private void DragTimer_Tick(object sender, EventArgs e)
		{
			Point client = PointToClient(fDragPoint);
			if (!ClientRectangle.Contains(client))
			{
				fDragTimer.Stop();
				return;
			}
			int dx = 0, dy = 0;
			int step = PixelToInkSpaceX(DRAG_SCROLL_MARGIN);
			if (client.X < DRAG_SCROLL_MARGIN) dx = -step;
			else if (client.X > ClientSize.Width - DRAG_SCROLL_MARGIN) dx = step;
			if (client.Y < DRAG_SCROLL_MARGIN) dy = -step;
			else if (client.Y > ClientSize.Height - DRAG_SCROLL_MARGIN) dy = step;
			if (dx != 0 || dy != 0)
			{
				Point position = ScrollPosition;
				ScrollPosition = new Point(Math.Max(0, position.X + dx), Math.Max(0, position.Y + dy));
			}
		}
	}
}
