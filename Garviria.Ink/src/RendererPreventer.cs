/*
 * A synchronous real-time stylus plug-in that turns the live ink renderer off and on. While the
 * pen hovers, it reads the PacketStatus value once per entry into range. When the barrel bit
 * changes, it queues a synthetic barrel-button up or down as custom data. Hovering with the
 * inverted end or with the barrel bit set hides live ink; otherwise ink is shown again. Barrel
 * button events, stylus down and stylus up also drive the same InvisibleMode switch.
 * fPreviousPacketStatus and fInvisibleMode are shared between these callbacks, so each handler
 * keeps them consistent with the others.
 */
using System;
using System.Drawing;
using Microsoft.StylusInput;
using Microsoft.StylusInput.PluginData;
using Microsoft.Ink;

namespace Garviria.Ink
{
	internal class RendererPreventer : IStylusSyncPlugin
	{
		// fields
		private RtsOverlay fOverlay;
		private DynamicRenderer fRenderer;
		private bool fInvisibleMode;
		private int fPreviousPacketStatus;
		/// <summary>
		/// Set again on every StylusInRange, so the packet status is sampled only once per hover.
		/// </summary>
		private bool fFirstPackets = true;
				
		public RendererPreventer(RtsOverlay overlay, DynamicRenderer renderer)
		{
			this.fOverlay = overlay;
			this.fRenderer = renderer;
		}

		#region IStylusSyncPlugin Members
		public void TabletRemoved(Microsoft.StylusInput.RealTimeStylus sender, Microsoft.StylusInput.PluginData.TabletRemovedData data)
		{
		}

		public void CustomStylusDataAdded(Microsoft.StylusInput.RealTimeStylus sender, Microsoft.StylusInput.PluginData.CustomStylusData data)
		{
		}

		public void RealTimeStylusDisabled(Microsoft.StylusInput.RealTimeStylus sender, Microsoft.StylusInput.PluginData.RealTimeStylusDisabledData data)
		{
		}

		public DataInterestMask DataInterest
		{
			get
			{
				return DataInterestMask.AllStylusData;
			}
		}

		public void StylusOutOfRange(Microsoft.StylusInput.RealTimeStylus sender, Microsoft.StylusInput.PluginData.StylusOutOfRangeData data)
		{
		}

		public void StylusInRange(Microsoft.StylusInput.RealTimeStylus sender, Microsoft.StylusInput.PluginData.StylusInRangeData data)
		{
			fFirstPackets = true;
		}

		public void RealTimeStylusEnabled(Microsoft.StylusInput.RealTimeStylus sender, Microsoft.StylusInput.PluginData.RealTimeStylusEnabledData data)
		{
		}

		public void SystemGesture(Microsoft.StylusInput.RealTimeStylus sender, Microsoft.StylusInput.PluginData.SystemGestureData data)
		{
		}

		public void TabletAdded(Microsoft.StylusInput.RealTimeStylus sender, Microsoft.StylusInput.PluginData.TabletAddedData data)
		{
		}

		public void Error(Microsoft.StylusInput.RealTimeStylus sender, Microsoft.StylusInput.PluginData.ErrorData data)
		{
		}

		public void InAirPackets(Microsoft.StylusInput.RealTimeStylus sender, Microsoft.StylusInput.PluginData.InAirPacketsData data)
		{
			// Finds where the PacketStatus property sits in the packet layout; i ends up as the
			// number of properties that come before it.
			TabletPropertyDescriptionCollection packetSchema = sender.GetTabletPropertyDescriptionCollection(data.Stylus.TabletContextId);

			int i = 0;
			foreach(TabletPropertyDescription desc in packetSchema)
			{
				if (desc.PacketPropertyId == PacketProperty.PacketStatus)
					break;

				i += 1;
			}

			// Only the first in-air packet after the pen enters range is checked, and only when
			// the status property is not the first one in the layout.
			if (i > 0 && fFirstPackets)
			{
				fFirstPackets = false;

				int packetStatus = data.GetData()[i];
				// Compares only the barrel bit. For example, a status of 8 after a previous status
				// of 0 differs, so the switch reaches case TpsBarrelDown and queues a button-down.
				if ((packetStatus & TpsBarrelDown) !=
					(fPreviousPacketStatus & TpsBarrelDown))
				{
					switch (packetStatus & TpsBarrelDown)
					{
						case 0:
							StylusButtonUpData upData = new StylusButtonUpData(data.Stylus, BarrelSwitchButtonIndex);
							sender.AddCustomStylusDataToQueue(StylusQueues.Input, System.Guid.NewGuid(), upData);
							break;
						case TpsBarrelDown:
							StylusButtonDownData downData = new StylusButtonDownData(data.Stylus, BarrelSwitchButtonIndex);
							sender.AddCustomStylusDataToQueue(StylusQueues.Input, System.Guid.NewGuid(), downData);
							break;
					}
				}

				// Remembered so the next comparison, and the inverted test below, use the latest
				// barrel state.
				fPreviousPacketStatus = packetStatus;
			}

			{
				// Hovering with the inverted end hides live ink, and the normal end shows it
				// again unless the barrel button is held.
				bool inverted = data.Stylus.Inverted || (fPreviousPacketStatus & TpsBarrelDown) != 0;
				// Calls InvisibleMode only when the wanted state differs from the current one.
				if (fInvisibleMode != inverted)
				{
					if (inverted)
						InvisibleMode(true);
					else
						InvisibleMode(false);
				}
			}
		}

		public void Packets(Microsoft.StylusInput.RealTimeStylus sender, Microsoft.StylusInput.PluginData.PacketsData data)
		{
		}

		public void StylusButtonUp(RealTimeStylus sender, StylusButtonUpData data)
		{
			string buttonName = data.Stylus.Buttons.GetName(data.ButtonIndex);
			if (buttonName == "Barrel Switch")
			{
				// Clearing the remembered status keeps InAirPackets from treating the barrel as
				// still held.
				fPreviousPacketStatus = 0;
				InvisibleMode(false);
			}
		}

		public void StylusButtonDown(RealTimeStylus sender, StylusButtonDownData data)
		{
			string buttonName = data.Stylus.Buttons.GetName(data.ButtonIndex);
			if (buttonName == "Barrel Switch")
			{
				// Recording the barrel bit here makes later in-air packets keep live ink hidden
				// until the button is released.
				fPreviousPacketStatus = TpsBarrelDown;
				InvisibleMode(true);
			}
		}

		public void StylusUp(RealTimeStylus sender, StylusUpData data)
		{
			// Puts back the undisturbed default attributes after StylusDown replaced them with
			// scaled copies for the stroke.
			fOverlay.InkRenderer.DrawingAttributes = fOverlay.DefaultDrawingAttributes;

			if (fOverlay.CurrentMode is WritingInstrumentMode)
				InvisibleMode(false);
		}

		public void StylusDown(RealTimeStylus sender, StylusDownData data)
		{
			int i = data.GetData().Length - data.PacketPropertyCount; 
            Point point = new Point(data.GetData()[i], data.GetData()[i + 1]);

            // Outside a writing instrument mode, or while the overlay is not activated, strokes
            // are drawn without live ink.
            if (!(fOverlay.CurrentMode is WritingInstrumentMode) || !fOverlay.Activated)
                InvisibleMode(true);
            
			if (fOverlay.CurrentMode is WritingInstrumentMode)
			{
				DynamicRenderer dr = fOverlay.InkRenderer;

				// The default pen width and height are passed through the view transform as a
				// vector, so the live stroke is drawn at the size it will have on screen.
				PointF[] points = new PointF[] { new PointF(fOverlay.DefaultDrawingAttributes.Width, fOverlay.DefaultDrawingAttributes.Height) };
				fOverlay.ViewTransform.TransformVectors(points);

				// A clone is changed so that the overlay's default attributes keep their unscaled
				// size.
				dr.DrawingAttributes = fOverlay.DefaultDrawingAttributes.Clone();
				dr.DrawingAttributes.Width = points[0].X;
				dr.DrawingAttributes.Height = points[0].Y;
			}
		}

		#endregion

		private const int TpsBarrelDown = 8;
		private const int BarrelSwitchButtonIndex = 1;

		/// <summary>
		/// Does nothing when already in the requested state; otherwise records the state and
		/// enables or disables the dynamic renderer to match.
		/// </summary>
		private void InvisibleMode(bool invisible)
		{
			if (invisible)
			{
				if (!fInvisibleMode)
				{
					fInvisibleMode = true;

                    fRenderer.Enabled = false;
				}
			}
			else
			{
				if (fInvisibleMode)
				{
					fInvisibleMode = false;

                    fRenderer.Enabled = true;
				}
			}
		}
	}
}
