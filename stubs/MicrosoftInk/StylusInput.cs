// Stand-in for Microsoft.StylusInput (Tablet PC SDK): the real-time stylus, fed here by mouse events.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Drawing;
using Microsoft.Ink;
using Microsoft.StylusInput.PluginData;

namespace Microsoft.StylusInput
{
    [Flags]
    public enum DataInterestMask
    {
        None = 0, Error = 1, RealTimeStylusEnabled = 2, RealTimeStylusDisabled = 4, StylusNew = 8, StylusInRange = 16,
        InAirPackets = 32, StylusOutOfRange = 64, StylusDown = 128, Packets = 256, StylusUp = 512, StylusButtonUp = 1024,
        StylusButtonDown = 2048, SystemGesture = 4096, TabletAdded = 8192, TabletRemoved = 16384, CustomStylusDataAdded = 32768,
        AllStylusData = 65535, DefaultStylusData = 4095
    }

    public interface IStylusSyncPlugin
    {
        DataInterestMask DataInterest { get; }
        void RealTimeStylusEnabled(RealTimeStylus sender, RealTimeStylusEnabledData data);
        void RealTimeStylusDisabled(RealTimeStylus sender, RealTimeStylusDisabledData data);
        void StylusInRange(RealTimeStylus sender, StylusInRangeData data);
        void StylusOutOfRange(RealTimeStylus sender, StylusOutOfRangeData data);
        void StylusDown(RealTimeStylus sender, StylusDownData data);
        void StylusUp(RealTimeStylus sender, StylusUpData data);
        void StylusButtonDown(RealTimeStylus sender, StylusButtonDownData data);
        void StylusButtonUp(RealTimeStylus sender, StylusButtonUpData data);
        void InAirPackets(RealTimeStylus sender, InAirPacketsData data);
        void Packets(RealTimeStylus sender, PacketsData data);
        void SystemGesture(RealTimeStylus sender, SystemGestureData data);
        void TabletAdded(RealTimeStylus sender, TabletAddedData data);
        void TabletRemoved(RealTimeStylus sender, TabletRemovedData data);
        void CustomStylusDataAdded(RealTimeStylus sender, CustomStylusData data);
        void Error(RealTimeStylus sender, ErrorData data);
    }
    public interface IStylusAsyncPlugin
    {
        DataInterestMask DataInterest { get; }
        void RealTimeStylusEnabled(RealTimeStylus sender, RealTimeStylusEnabledData data);
        void RealTimeStylusDisabled(RealTimeStylus sender, RealTimeStylusDisabledData data);
        void StylusInRange(RealTimeStylus sender, StylusInRangeData data);
        void StylusOutOfRange(RealTimeStylus sender, StylusOutOfRangeData data);
        void StylusDown(RealTimeStylus sender, StylusDownData data);
        void StylusUp(RealTimeStylus sender, StylusUpData data);
        void StylusButtonDown(RealTimeStylus sender, StylusButtonDownData data);
        void StylusButtonUp(RealTimeStylus sender, StylusButtonUpData data);
        void InAirPackets(RealTimeStylus sender, InAirPacketsData data);
        void Packets(RealTimeStylus sender, PacketsData data);
        void SystemGesture(RealTimeStylus sender, SystemGestureData data);
        void TabletAdded(RealTimeStylus sender, TabletAddedData data);
        void TabletRemoved(RealTimeStylus sender, TabletRemovedData data);
        void CustomStylusDataAdded(RealTimeStylus sender, CustomStylusData data);
        void Error(RealTimeStylus sender, ErrorData data);
    }
}

namespace Microsoft.StylusInput
{
    public enum StylusQueues { Input = 1, Output = 2, OutputImmediate = 3 }

    public class TabletPropertyDescription
    {
        private Guid id;

        public TabletPropertyDescription(Guid packetPropertyId)
        {
            id = packetPropertyId;
        }

        public Guid PacketPropertyId { get { return id; } }
    }

    public class TabletPropertyDescriptionCollection : IEnumerable
    {
        private List<TabletPropertyDescription> list = new List<TabletPropertyDescription>();

        public void Add(TabletPropertyDescription d) { list.Add(d); }
        public int Count { get { return list.Count; } }
        public TabletPropertyDescription this[int index] { get { return list[index]; } }
        public IEnumerator GetEnumerator() { return list.GetEnumerator(); }
    }

    public class StylusSyncPluginCollection : IEnumerable
    {
        internal List<IStylusSyncPlugin> list = new List<IStylusSyncPlugin>();

        public void Add(IStylusSyncPlugin plugin) { list.Add(plugin); }
        public void Insert(int index, IStylusSyncPlugin plugin) { list.Insert(index, plugin); }
        public void Remove(IStylusSyncPlugin plugin) { list.Remove(plugin); }
        public void RemoveAt(int index) { list.RemoveAt(index); }
        public void Clear() { list.Clear(); }
        public int Count { get { return list.Count; } }
        public IStylusSyncPlugin this[int index] { get { return list[index]; } }
        public IEnumerator GetEnumerator() { return list.GetEnumerator(); }
    }

    public class StylusAsyncPluginCollection : IEnumerable
    {
        internal List<IStylusAsyncPlugin> list = new List<IStylusAsyncPlugin>();

        public void Add(IStylusAsyncPlugin plugin) { list.Add(plugin); }
        public void Insert(int index, IStylusAsyncPlugin plugin) { list.Insert(index, plugin); }
        public void Remove(IStylusAsyncPlugin plugin) { list.Remove(plugin); }
        public void RemoveAt(int index) { list.RemoveAt(index); }
        public void Clear() { list.Clear(); }
        public int Count { get { return list.Count; } }
        public IStylusAsyncPlugin this[int index] { get { return list[index]; } }
        public IEnumerator GetEnumerator() { return list.GetEnumerator(); }
    }

    /// <summary>
    /// The real-time stylus of a window, fed here by the window's mouse: the left button is the
    /// pen tip, the right button the barrel switch. Packets hold X and Y in ink space (HIMETRIC,
    /// relative to the window's client area), pressure and status, in the order the desired
    /// packet description asks. Sync plug-ins get each notification first, then async ones.
    /// </summary>
    public class RealTimeStylus : IDisposable
    {
        private Control control;
        private IntPtr handle;
        private bool enabled;
        private StylusSyncPluginCollection syncPlugins = new StylusSyncPluginCollection();
        private StylusAsyncPluginCollection asyncPlugins = new StylusAsyncPluginCollection();
        private Guid[] packetDescription = { PacketProperty.X, PacketProperty.Y, PacketProperty.NormalPressure };
        private Rectangle windowInputRectangle;
        private Microsoft.Ink.Stylus stylus = new Microsoft.Ink.Stylus(1, "Mouse", 1);
        private bool down;
        private bool inRange;
        private bool barrel;
        private bool disposed;

        public RealTimeStylus() { }

        public RealTimeStylus(Control attachedControl) : this(attachedControl, true) { }

        public RealTimeStylus(Control attachedControl, bool useMouseForInput)
        {
            control = attachedControl;
            handle = attachedControl.Handle;
        }

        public RealTimeStylus(IntPtr handle) : this(handle, true) { }

        public RealTimeStylus(IntPtr handle, Microsoft.Ink.Tablet tablet) : this(handle, true) { }

        public RealTimeStylus(Control attachedControl, Microsoft.Ink.Tablet tablet) : this(attachedControl, true) { }

        public RealTimeStylus(IntPtr handle, bool useMouseForInput)
        {
            this.handle = handle;
        }

        public StylusSyncPluginCollection SyncPluginCollection { get { return syncPlugins; } }
        public StylusAsyncPluginCollection AsyncPluginCollection { get { return asyncPlugins; } }

        public Rectangle WindowInputRectangle
        {
            get { return windowInputRectangle; }
            set { windowInputRectangle = value; }
        }

        public IntPtr HWND
        {
            get { return handle; }
            set { handle = value; }
        }

        /// <summary>
        /// Turning the stylus on hooks the window's mouse events.
        /// </summary>
        public bool Enabled
        {
            get { return enabled; }
            set
            {
                if (disposed)
                    throw new ObjectDisposedException("RealTimeStylus");
                if (value == enabled)
                    return;
                enabled = value;
                if (control == null)
                    control = Control.FromHandle(handle);
                if (control == null)
                    return;
                if (enabled)
                {
                    control.MouseDown += Control_MouseDown;
                    control.MouseMove += Control_MouseMove;
                    control.MouseUp += Control_MouseUp;
                    control.MouseEnter += Control_MouseEnter;
                    control.MouseLeave += Control_MouseLeave;
                    Notify(delegate(IStylusSyncPlugin p) { p.RealTimeStylusEnabled(this, new RealTimeStylusEnabledData(this)); },
                        delegate(IStylusAsyncPlugin p) { p.RealTimeStylusEnabled(this, new RealTimeStylusEnabledData(this)); }, DataInterestMask.RealTimeStylusEnabled);
                }
                else
                {
                    control.MouseDown -= Control_MouseDown;
                    control.MouseMove -= Control_MouseMove;
                    control.MouseUp -= Control_MouseUp;
                    control.MouseEnter -= Control_MouseEnter;
                    control.MouseLeave -= Control_MouseLeave;
                    Notify(delegate(IStylusSyncPlugin p) { p.RealTimeStylusDisabled(this, new RealTimeStylusDisabledData(this)); },
                        delegate(IStylusAsyncPlugin p) { p.RealTimeStylusDisabled(this, new RealTimeStylusDisabledData(this)); }, DataInterestMask.RealTimeStylusDisabled);
                }
            }
        }

        public void SetDesiredPacketDescription(Guid[] desiredPacketProperties)
        {
            packetDescription = (Guid[])desiredPacketProperties.Clone();
        }

        public Guid[] GetDesiredPacketDescription()
        {
            return (Guid[])packetDescription.Clone();
        }

        public TabletPropertyDescriptionCollection GetTabletPropertyDescriptionCollection(int tabletContextId)
        {
            TabletPropertyDescriptionCollection c = new TabletPropertyDescriptionCollection();
            foreach (Guid g in packetDescription)
                c.Add(new TabletPropertyDescription(g));
            return c;
        }

        /// <summary>
        /// Delivers the data to the plug-ins as CustomStylusData; stylus button data is also
        /// delivered as what it is.
        /// </summary>
        public void AddCustomStylusDataToQueue(StylusQueues queue, Guid guid, object data)
        {
            CustomStylusData custom = new CustomStylusData(stylus, guid, data);
            Notify(delegate(IStylusSyncPlugin p) { p.CustomStylusDataAdded(this, custom); },
                delegate(IStylusAsyncPlugin p) { p.CustomStylusDataAdded(this, custom); }, DataInterestMask.CustomStylusDataAdded);
        }

        private void Notify(Action<IStylusSyncPlugin> sync, Action<IStylusAsyncPlugin> async, DataInterestMask interest)
        {
            foreach (IStylusSyncPlugin p in syncPlugins.list.ToArray())
                if ((p.DataInterest & interest) != 0)
                    sync(p);
            foreach (IStylusAsyncPlugin p in asyncPlugins.list.ToArray())
                if ((p.DataInterest & interest) != 0)
                    async(p);
        }

        private int[] Packet(MouseEventArgs e, bool pressed)
        {
            float dpiX = 96, dpiY = 96;
            if (control != null)
                using (Graphics g = control.CreateGraphics())
                {
                    dpiX = g.DpiX;
                    dpiY = g.DpiY;
                }
            int[] packet = new int[packetDescription.Length];
            for (int i = 0; i < packet.Length; i++)
            {
                Guid g = packetDescription[i];
                if (g == PacketProperty.X) packet[i] = (int)Math.Round(e.X * 2540 / dpiX);
                else if (g == PacketProperty.Y) packet[i] = (int)Math.Round(e.Y * 2540 / dpiY);
                else if (g == PacketProperty.NormalPressure) packet[i] = pressed ? 512 : 0;
                else if (g == PacketProperty.PacketStatus) packet[i] = (pressed ? 1 : 0) | (barrel ? 8 : 0);
            }
            return packet;
        }

        private void EnterRange()
        {
            if (inRange)
                return;
            inRange = true;
            StylusInRangeData d = new StylusInRangeData(stylus);
            Notify(delegate(IStylusSyncPlugin p) { p.StylusInRange(this, d); },
                delegate(IStylusAsyncPlugin p) { p.StylusInRange(this, d); }, DataInterestMask.StylusInRange);
        }

        private void Control_MouseEnter(object sender, EventArgs e)
        {
            EnterRange();
        }

        private void Control_MouseLeave(object sender, EventArgs e)
        {
            if (!inRange || down)
                return;
            inRange = false;
            StylusOutOfRangeData d = new StylusOutOfRangeData(stylus);
            Notify(delegate(IStylusSyncPlugin p) { p.StylusOutOfRange(this, d); },
                delegate(IStylusAsyncPlugin p) { p.StylusOutOfRange(this, d); }, DataInterestMask.StylusOutOfRange);
        }

        private void Control_MouseDown(object sender, MouseEventArgs e)
        {
            if (down || (e.Button != MouseButtons.Left && e.Button != MouseButtons.Right))
                return;
            EnterRange();
            if (e.Button == MouseButtons.Right)
            {
                barrel = true;
                StylusButtonDownData b = new StylusButtonDownData(stylus, 1);
                Notify(delegate(IStylusSyncPlugin p) { p.StylusButtonDown(this, b); },
                    delegate(IStylusAsyncPlugin p) { p.StylusButtonDown(this, b); }, DataInterestMask.StylusButtonDown);
            }
            down = true;
            StylusDownData d = new StylusDownData(stylus, packetDescription.Length, Packet(e, true));
            Notify(delegate(IStylusSyncPlugin p) { p.StylusDown(this, d); },
                delegate(IStylusAsyncPlugin p) { p.StylusDown(this, d); }, DataInterestMask.StylusDown);
        }

        private void Control_MouseMove(object sender, MouseEventArgs e)
        {
            EnterRange();
            if (down)
            {
                PacketsData d = new PacketsData(stylus, packetDescription.Length, Packet(e, true));
                Notify(delegate(IStylusSyncPlugin p) { p.Packets(this, d); },
                    delegate(IStylusAsyncPlugin p) { p.Packets(this, d); }, DataInterestMask.Packets);
            }
            else
            {
                InAirPacketsData d = new InAirPacketsData(stylus, packetDescription.Length, Packet(e, false));
                Notify(delegate(IStylusSyncPlugin p) { p.InAirPackets(this, d); },
                    delegate(IStylusAsyncPlugin p) { p.InAirPackets(this, d); }, DataInterestMask.InAirPackets);
            }
        }

        private void Control_MouseUp(object sender, MouseEventArgs e)
        {
            if (!down)
                return;
            down = false;
            StylusUpData d = new StylusUpData(stylus, packetDescription.Length, Packet(e, false));
            Notify(delegate(IStylusSyncPlugin p) { p.StylusUp(this, d); },
                delegate(IStylusAsyncPlugin p) { p.StylusUp(this, d); }, DataInterestMask.StylusUp);
            if (barrel)
            {
                barrel = false;
                StylusButtonUpData b = new StylusButtonUpData(stylus, 1);
                Notify(delegate(IStylusSyncPlugin p) { p.StylusButtonUp(this, b); },
                    delegate(IStylusAsyncPlugin p) { p.StylusButtonUp(this, b); }, DataInterestMask.StylusButtonUp);
            }
        }

        public void Dispose()
        {
            if (enabled)
                Enabled = false;
            disposed = true;
        }
    }

    /// <summary>
    /// Draws ink as it is written: a line from packet to packet on the window, in the drawing
    /// attributes' colour and width.
    /// </summary>
    public class DynamicRenderer : IStylusSyncPlugin, IDisposable
    {
        private IntPtr handle;
        private Control control;
        private DrawingAttributes drawingAttributes = new DrawingAttributes();
        private bool enabled;
        private Rectangle clipRectangle = Rectangle.Empty;
        private Point last;
        private bool drawing;

        public DynamicRenderer(IntPtr handle)
        {
            this.handle = handle;
        }

        public DynamicRenderer(Control control)
        {
            this.control = control;
            handle = control.Handle;
        }

        public DrawingAttributes DrawingAttributes
        {
            get { return drawingAttributes; }
            set { drawingAttributes = value; }
        }

        public bool Enabled
        {
            get { return enabled; }
            set { enabled = value; }
        }

        public Rectangle ClipRectangle
        {
            get { return clipRectangle; }
            set { clipRectangle = value; }
        }

        public DataInterestMask DataInterest
        {
            get { return DataInterestMask.StylusDown | DataInterestMask.Packets | DataInterestMask.StylusUp; }
        }

        public void Refresh()
        {
        }

        public void Dispose()
        {
            enabled = false;
        }

        private Point ToPixel(Graphics g, int[] data, int index)
        {
            return new Point((int)Math.Round(data[index] * g.DpiX / 2540), (int)Math.Round(data[index + 1] * g.DpiY / 2540));
        }

        private void Draw(StylusDataBase data)
        {
            if (!enabled || data.Count < 2 || data[0] == int.MinValue)
                return;
            Control c = control != null ? control : Control.FromHandle(handle);
            if (c == null || !c.IsHandleCreated)
                return;
            using (Graphics g = c.CreateGraphics())
            {
                if (!clipRectangle.IsEmpty)
                    g.SetClip(clipRectangle);
                g.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias;
                float width = Math.Max(1f, drawingAttributes.Width * g.DpiX / 2540);
                using (Pen pen = new Pen(drawingAttributes.Color, width))
                {
                    pen.StartCap = pen.EndCap = System.Drawing.Drawing2D.LineCap.Round;
                    int[] d = data.GetData();
                    for (int i = 0; i + 1 < d.Length; i += data.PacketPropertyCount)
                    {
                        Point p = ToPixel(g, d, i);
                        if (drawing)
                            g.DrawLine(pen, last, p);
                        last = p;
                        drawing = true;
                    }
                }
            }
        }

        void IStylusSyncPlugin.StylusDown(RealTimeStylus sender, StylusDownData data) { drawing = false; Draw(data); }
        void IStylusSyncPlugin.Packets(RealTimeStylus sender, PacketsData data) { Draw(data); }
        void IStylusSyncPlugin.StylusUp(RealTimeStylus sender, StylusUpData data) { drawing = false; }
        void IStylusSyncPlugin.RealTimeStylusEnabled(RealTimeStylus sender, RealTimeStylusEnabledData data) { }
        void IStylusSyncPlugin.RealTimeStylusDisabled(RealTimeStylus sender, RealTimeStylusDisabledData data) { }
        void IStylusSyncPlugin.StylusInRange(RealTimeStylus sender, StylusInRangeData data) { }
        void IStylusSyncPlugin.StylusOutOfRange(RealTimeStylus sender, StylusOutOfRangeData data) { }
        void IStylusSyncPlugin.StylusButtonDown(RealTimeStylus sender, StylusButtonDownData data) { }
        void IStylusSyncPlugin.StylusButtonUp(RealTimeStylus sender, StylusButtonUpData data) { }
        void IStylusSyncPlugin.InAirPackets(RealTimeStylus sender, InAirPacketsData data) { }
        void IStylusSyncPlugin.SystemGesture(RealTimeStylus sender, SystemGestureData data) { }
        void IStylusSyncPlugin.TabletAdded(RealTimeStylus sender, TabletAddedData data) { }
        void IStylusSyncPlugin.TabletRemoved(RealTimeStylus sender, TabletRemovedData data) { }
        void IStylusSyncPlugin.CustomStylusDataAdded(RealTimeStylus sender, CustomStylusData data) { }
        void IStylusSyncPlugin.Error(RealTimeStylus sender, ErrorData data) { }
    }

    /// <summary>
    /// Recognizes application gestures. With no recognizer installed it recognizes none.
    /// </summary>
    public class GestureRecognizer : IStylusSyncPlugin, IStylusAsyncPlugin, IDisposable
    {
        private bool enabled;
        private ApplicationGesture[] gestures = new ApplicationGesture[0];

        public bool Enabled
        {
            get { return enabled; }
            set { enabled = value; }
        }

        public void EnableGestures(ApplicationGesture[] applicationGestures)
        {
            gestures = (ApplicationGesture[])applicationGestures.Clone();
        }

        public void Dispose()
        {
            enabled = false;
        }

        public DataInterestMask DataInterest { get { return DataInterestMask.None; } }

        public void RealTimeStylusEnabled(RealTimeStylus sender, RealTimeStylusEnabledData data) { }
        public void RealTimeStylusDisabled(RealTimeStylus sender, RealTimeStylusDisabledData data) { }
        public void StylusInRange(RealTimeStylus sender, StylusInRangeData data) { }
        public void StylusOutOfRange(RealTimeStylus sender, StylusOutOfRangeData data) { }
        public void StylusDown(RealTimeStylus sender, StylusDownData data) { }
        public void StylusUp(RealTimeStylus sender, StylusUpData data) { }
        public void StylusButtonDown(RealTimeStylus sender, StylusButtonDownData data) { }
        public void StylusButtonUp(RealTimeStylus sender, StylusButtonUpData data) { }
        public void InAirPackets(RealTimeStylus sender, InAirPacketsData data) { }
        public void Packets(RealTimeStylus sender, PacketsData data) { }
        public void SystemGesture(RealTimeStylus sender, SystemGestureData data) { }
        public void TabletAdded(RealTimeStylus sender, TabletAddedData data) { }
        public void TabletRemoved(RealTimeStylus sender, TabletRemovedData data) { }
        public void CustomStylusDataAdded(RealTimeStylus sender, CustomStylusData data) { }
        public void Error(RealTimeStylus sender, ErrorData data) { }
    }

    /// <summary>
    /// The gestures found in strokes, delivered as custom stylus data.
    /// </summary>
    public class GestureRecognitionData : IEnumerable
    {
        private List<GestureAlternate> list = new List<GestureAlternate>();

        public int Count { get { return list.Count; } }
        public GestureAlternate this[int index] { get { return list[index]; } }
        public IEnumerator GetEnumerator() { return list.GetEnumerator(); }
    }

    public class GestureAlternate
    {
        private ApplicationGesture id;
        private RecognitionConfidence confidence;
        private int strokeCount;

        public GestureAlternate(ApplicationGesture id, RecognitionConfidence confidence, int strokeCount)
        {
            this.id = id;
            this.confidence = confidence;
            this.strokeCount = strokeCount;
        }

        public ApplicationGesture Id { get { return id; } }
        public RecognitionConfidence Confidence { get { return confidence; } }
        public int StrokeCount { get { return strokeCount; } }
    }
}

namespace Microsoft.StylusInput.PluginData
{
    /// <summary>
    /// A notification with packet data: the array GetData returns is the notification's own, so
    /// a plug-in can change it in place (setting the first value to int.MinValue cancels it).
    /// </summary>
    public abstract class StylusDataBase
    {
        private Microsoft.Ink.Stylus stylus;
        private int packetPropertyCount;
        private int[] data;

        protected StylusDataBase(Microsoft.Ink.Stylus stylus, int packetPropertyCount, int[] data)
        {
            this.stylus = stylus;
            this.packetPropertyCount = packetPropertyCount;
            this.data = data == null ? new int[0] : data;
        }

        public Microsoft.Ink.Stylus Stylus { get { return stylus; } }
        public int PacketPropertyCount { get { return packetPropertyCount; } }
        public int Count { get { return data.Length; } }

        public int this[int index]
        {
            get { return data[index]; }
            set { data[index] = value; }
        }

        public int[] GetData()
        {
            return data;
        }

        public void SetData(int[] value)
        {
            data = value == null ? new int[0] : value;
        }
    }

    public class StylusDownData : StylusDataBase
    {
        public StylusDownData(Microsoft.Ink.Stylus stylus, int packetPropertyCount, int[] data) : base(stylus, packetPropertyCount, data) { }
    }

    public class StylusUpData : StylusDataBase
    {
        public StylusUpData(Microsoft.Ink.Stylus stylus, int packetPropertyCount, int[] data) : base(stylus, packetPropertyCount, data) { }
    }

    public class PacketsData : StylusDataBase
    {
        public PacketsData(Microsoft.Ink.Stylus stylus, int packetPropertyCount, int[] data) : base(stylus, packetPropertyCount, data) { }
    }

    public class InAirPacketsData : StylusDataBase
    {
        public InAirPacketsData(Microsoft.Ink.Stylus stylus, int packetPropertyCount, int[] data) : base(stylus, packetPropertyCount, data) { }
    }

    public class StylusButtonDownData : StylusDataBase
    {
        private int buttonIndex;

        public StylusButtonDownData(Microsoft.Ink.Stylus stylus, int buttonIndex) : base(stylus, 0, null)
        {
            this.buttonIndex = buttonIndex;
        }

        public int ButtonIndex { get { return buttonIndex; } }
    }

    public class StylusButtonUpData : StylusDataBase
    {
        private int buttonIndex;

        public StylusButtonUpData(Microsoft.Ink.Stylus stylus, int buttonIndex) : base(stylus, 0, null)
        {
            this.buttonIndex = buttonIndex;
        }

        public int ButtonIndex { get { return buttonIndex; } }
    }

    public class StylusInRangeData : StylusDataBase
    {
        public StylusInRangeData(Microsoft.Ink.Stylus stylus) : base(stylus, 0, null) { }
    }

    public class StylusOutOfRangeData : StylusDataBase
    {
        public StylusOutOfRangeData(Microsoft.Ink.Stylus stylus) : base(stylus, 0, null) { }
    }

    public class SystemGestureData : StylusDataBase
    {
        public SystemGestureData(Microsoft.Ink.Stylus stylus) : base(stylus, 0, null) { }
    }

    public class CustomStylusData : StylusDataBase
    {
        private Guid customDataId;
        private object customData;

        public CustomStylusData(Microsoft.Ink.Stylus stylus, Guid customDataId, object data) : base(stylus, 0, null)
        {
            this.customDataId = customDataId;
            customData = data;
        }

        public Guid CustomDataId { get { return customDataId; } }
        public object Data { get { return customData; } }
    }

    public class TabletAddedData : StylusDataBase
    {
        public TabletAddedData() : base(null, 0, null) { }
    }

    public class TabletRemovedData : StylusDataBase
    {
        public TabletRemovedData() : base(null, 0, null) { }
    }

    public class RealTimeStylusEnabledData : StylusDataBase
    {
        public RealTimeStylusEnabledData(RealTimeStylus sender) : base(null, 0, null) { }
    }

    public class RealTimeStylusDisabledData : StylusDataBase
    {
        public RealTimeStylusDisabledData(RealTimeStylus sender) : base(null, 0, null) { }
    }

    public class ErrorData : StylusDataBase
    {
        private Exception exception;

        public ErrorData(Exception exception) : base(null, 0, null)
        {
            this.exception = exception;
        }

        public Exception InnerException { get { return exception; } }
    }
}
