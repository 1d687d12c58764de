// Stand-in for Microsoft.Ink (Tablet PC SDK): handwriting recognition and ink division. The machine
// has no handwriting recognizer (a device's software), so no recognizer is installed: contexts
// recognize no text, and the divider finds drawings only.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing.Drawing2D;
using System.Threading;

namespace Microsoft.Ink
{
    public class Recognizers : IEnumerable
    {
        public int Count { get { return 0; } }

        public Recognizer this[int index]
        {
            get { throw new ArgumentOutOfRangeException("index", "No recognizer is installed."); }
        }

        public Recognizer GetDefaultRecognizer()
        {
            throw new InvalidOperationException("No recognizer is installed.");
        }

        public IEnumerator GetEnumerator()
        {
            return new Recognizer[0].GetEnumerator();
        }
    }

    public class Recognizer
    {
        public string Name { get { return ""; } }

        public RecognizerContext CreateRecognizerContext()
        {
            return new RecognizerContext();
        }
    }

    public delegate void RecognizerContextRecognitionWithAlternatesEventHandler(object sender, RecognizerContextRecognitionWithAlternatesEventArgs e);

    public class RecognizerContextRecognitionWithAlternatesEventArgs : EventArgs
    {
        private RecognitionResult result;
        private object customData;
        private RecognitionStatus status;

        public RecognizerContextRecognitionWithAlternatesEventArgs(RecognitionResult result, object customData, RecognitionStatus status)
        {
            this.result = result;
            this.customData = customData;
            this.status = status;
        }

        public RecognitionResult Result { get { return result; } }
        public object CustomData { get { return customData; } }
        public RecognitionStatus RecognitionStatus { get { return status; } }
    }

    public class RecognizerContext : IDisposable, ICloneable
    {
        private Strokes strokes;
        private RecognitionModes flags;
        private string factoid = "";
        private volatile bool stopped;

        public event RecognizerContextRecognitionWithAlternatesEventHandler RecognitionWithAlternates;

        public Strokes Strokes
        {
            get { return strokes; }
            set { strokes = value; }
        }

        public RecognitionModes RecognitionFlags
        {
            get { return flags; }
            set { flags = value; }
        }

        public string Factoid
        {
            get { return factoid; }
            set { factoid = value; }
        }

        public RecognitionResult Recognize(out RecognitionStatus status)
        {
            status = RecognitionStatus.NoError;
            return new RecognitionResult(strokes);
        }

        /// <summary>
        /// Raises RecognitionWithAlternates from a worker thread with an empty result.
        /// </summary>
        public void BackgroundRecognizeWithAlternates(object customData)
        {
            stopped = false;
            Strokes current = strokes;
            ThreadPool.QueueUserWorkItem(delegate
            {
                RecognizerContextRecognitionWithAlternatesEventHandler handler = RecognitionWithAlternates;
                if (!stopped && handler != null)
                    handler(this, new RecognizerContextRecognitionWithAlternatesEventArgs(new RecognitionResult(current), customData, RecognitionStatus.NoError));
            });
        }

        public void BackgroundRecognizeWithAlternates()
        {
            BackgroundRecognizeWithAlternates(null);
        }

        public void StopBackgroundRecognition()
        {
            stopped = true;
        }

        public void EndInkInput()
        {
        }

        public RecognizerContext Clone()
        {
            RecognizerContext c = new RecognizerContext();
            c.flags = flags;
            c.factoid = factoid;
            return c;
        }

        object ICloneable.Clone()
        {
            return Clone();
        }

        public void Dispose()
        {
            stopped = true;
        }
    }

    public class RecognitionResult
    {
        private Strokes strokes;

        internal RecognitionResult(Strokes strokes)
        {
            this.strokes = strokes;
        }

        public Strokes Strokes { get { return strokes; } }
        public string TopString { get { return ""; } }
        public RecognitionConfidence TopConfidence { get { return RecognitionConfidence.Poor; } }
        public RecognitionAlternate TopAlternate { get { return new RecognitionAlternate(strokes); } }

        public RecognitionAlternates GetAlternatesFromSelection()
        {
            return new RecognitionAlternates();
        }

        public RecognitionAlternates GetAlternatesFromSelection(int selectionStart, int selectionLength)
        {
            return new RecognitionAlternates();
        }

        public RecognitionAlternates GetAlternatesFromSelection(int selectionStart, int selectionLength, int maximumAlternates)
        {
            return new RecognitionAlternates();
        }

        public void SetResultOnStrokes()
        {
        }

        public override string ToString()
        {
            return TopString;
        }
    }

    public class RecognitionAlternate
    {
        private Strokes strokes;

        internal RecognitionAlternate(Strokes strokes)
        {
            this.strokes = strokes;
        }

        public Strokes Strokes { get { return strokes; } }
        public RecognitionConfidence Confidence { get { return RecognitionConfidence.Poor; } }

        /// <summary>
        /// The baseline under the strokes: the bottom of their box.
        /// </summary>
        public Line Baseline
        {
            get
            {
                System.Drawing.Rectangle box = strokes == null ? System.Drawing.Rectangle.Empty : strokes.GetBoundingBox();
                Line line = new Line();
                line.BeginPoint = new System.Drawing.Point(box.Left, box.Bottom);
                line.EndPoint = new System.Drawing.Point(box.Right, box.Bottom);
                return line;
            }
        }

        public Strokes GetTextRangeFromStrokes(Strokes strokes, ref int selectionStart, ref int selectionLength)
        {
            selectionStart = 0;
            selectionLength = 0;
            return strokes;
        }

        public override string ToString()
        {
            return "";
        }
    }

    public class RecognitionAlternates : IEnumerable
    {
        private List<RecognitionAlternate> list = new List<RecognitionAlternate>();

        public int Count { get { return list.Count; } }
        public RecognitionAlternate this[int index] { get { return list[index]; } }

        public IEnumerator GetEnumerator()
        {
            return list.GetEnumerator();
        }
    }

    /// <summary>
    /// Divides ink into writing and drawings. With no recognizer nothing is writing: all the
    /// strokes make one drawing.
    /// </summary>
    public class Divider : IDisposable
    {
        private Strokes strokes;
        private RecognizerContext context;

        public Divider()
        {
        }

        public Divider(Strokes strokes)
        {
            this.strokes = strokes;
        }

        public Divider(Strokes strokes, RecognizerContext recognizerContext)
        {
            this.strokes = strokes;
            context = recognizerContext;
        }

        public Strokes Strokes
        {
            get { return strokes; }
            set { strokes = value; }
        }

        public RecognizerContext RecognizerContext
        {
            get { return context; }
            set { context = value; }
        }

        public int LineHeight { get; set; }

        public DivisionResult Divide()
        {
            return new DivisionResult(strokes);
        }

        public void Dispose()
        {
        }
    }

    public class DivisionResult
    {
        private Strokes strokes;

        internal DivisionResult(Strokes strokes)
        {
            this.strokes = strokes;
        }

        public Strokes Strokes { get { return strokes; } }

        public DivisionUnits ResultByType(InkDivisionType divisionType)
        {
            DivisionUnits units = new DivisionUnits();
            if (divisionType == InkDivisionType.Drawing && strokes != null && strokes.Count > 0)
                units.Add(new DivisionUnit(strokes, InkDivisionType.Drawing));
            return units;
        }
    }

    public class DivisionUnit
    {
        private Strokes strokes;
        private InkDivisionType type;

        internal DivisionUnit(Strokes strokes, InkDivisionType type)
        {
            this.strokes = strokes;
            this.type = type;
        }

        public Strokes Strokes { get { return strokes; } }
        public InkDivisionType DivisionType { get { return type; } }
        public string RecognitionString { get { return ""; } }
        public Matrix Transform { get { return new Matrix(); } }
    }

    public class DivisionUnits : IEnumerable
    {
        private List<DivisionUnit> list = new List<DivisionUnit>();

        internal void Add(DivisionUnit unit)
        {
            list.Add(unit);
        }

        public int Count { get { return list.Count; } }
        public DivisionUnit this[int index] { get { return list[index]; } }

        public IEnumerator GetEnumerator()
        {
            return list.GetEnumerator();
        }
    }
}

namespace Microsoft.Ink
{
    /// <summary>
    /// A line through two points, such as an alternate's baseline.
    /// </summary>
    public struct Line
    {
        private System.Drawing.Point beginPoint;
        private System.Drawing.Point endPoint;

        public System.Drawing.Point BeginPoint { get { return beginPoint; } set { beginPoint = value; } }
        public System.Drawing.Point EndPoint { get { return endPoint; } set { endPoint = value; } }
    }
}
