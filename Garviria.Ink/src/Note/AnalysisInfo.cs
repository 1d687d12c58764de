/*
 * Keeps a separate copy of a set of ink strokes in its own Ink object for analysis, with two
 * lookup tables that link each copy back to its source. StrokeInfo takes a snapshot of a source
 * stroke: its id, its StrokeId, its points and a clone of its drawing attributes. It also flags
 * the stroke as highlighter ink when the raster operation is MaskPen. AnalysisInfo copies
 * snapshots into its own Ink, can later remove them by source id, splits them into highlighter and
 * normal ink, and turns analysis strokes back into source StrokeIds. The recognizer context is
 * only stored and exposed.
 */
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using Microsoft.Ink;

namespace Garviria.Ink.Note
{
    // ------------------------------------------------------------------------
    internal class StrokeInfo
    {
        private int         fId;
        private StrokeId    fStrokeId;
        private Point[]     fPoints;
        private DrawingAttributes fDrawingAttributes;
        private bool        fHighlighter;
        
        public StrokeInfo(InkIds inkIds, Stroke stroke)
        {
            fId = stroke.Id;
            fStrokeId = inkIds.GetStrokeId(fId);
            fPoints = stroke.GetPoints();
            // Cloned so that the snapshot keeps the attributes as they were when it was taken.
            fDrawingAttributes = stroke.DrawingAttributes.Clone();
            // MaskPen is the highlighter test both here and in CreateAnalysisStrokes, so the two
            // split strokes the same way.
            fHighlighter = fDrawingAttributes.RasterOperation == RasterOperation.MaskPen;
        }

        public int Id
        {
            get
            {
                return fId;
            }
        }
        
        public StrokeId StrokeId
        {
            get
            {
                return fStrokeId;
            }
        }
        
        public Point[] Points
        {
            get
            {
                return fPoints;
            }
        }
        
        public DrawingAttributes DrawingAttributes
        {
            get
            {
                return fDrawingAttributes;
            }
        }
        
        public bool Highlighter
        {
            get
            {
                return fHighlighter;
            }
        }
    }
    
    internal class AnalysisInfo
    {        
        private InkIds              fInkIds;
        private Microsoft.Ink.Ink   fAnalysisInk;
        /// <summary>
        /// Maps a source stroke's integer Id to its copy in the analysis ink;
        /// RemoveAnalysisStrokeInfo uses it.
        /// </summary>
        private Hashtable           fInkToAnalysisMap;
        /// <summary>
        /// Maps a copy's Id in the analysis ink to the source StrokeId;
        /// StrokeIdsFromAnalysisStrokes uses it.
        /// </summary>
        private Hashtable           fAnalysisToInkMap;
        private RecognizerContext   fContext;
        
        // --------------------------------------------------------------------
        public AnalysisInfo(InkIds inkIds, Strokes strokes,
            RecognizerContext context)
        {
            fInkIds = inkIds;
            fAnalysisInk = new Microsoft.Ink.Ink();
            fInkToAnalysisMap = new Hashtable();
            fAnalysisToInkMap = new Hashtable();
            fContext = context;
            
            // Every stroke passed in is copied into the analysis ink at once.
            StrokeInfo[] strokeInfo = StrokeInfoFromInkStrokes(strokes);

            AddAnalysisStrokeInfo(strokeInfo);
        }
        
        public InkIds InkIds
        {
            get
            {
                return fInkIds;
            }
        }        
        
        public RecognizerContext Context
        {
            get
            {
                return fContext;
            }
        }        

        // --------------------------------------------------------------------
        public StrokeInfo[] StrokeInfoFromInkStrokes(Strokes strokes)
        {
            StrokeInfo[] returnInfo = new StrokeInfo[strokes.Count];
            
            for ( int i = 0; i < strokes.Count; ++i)
            {
                returnInfo[i] = new StrokeInfo(fInkIds, strokes[i]);
            }            
            return returnInfo;
        }
        
        // --------------------------------------------------------------------
        public StrokeInfo[] FilterStrokeInfo(StrokeInfo[] info,
            bool highlighter)
        {
            System.Collections.ArrayList returnInfo =
                new System.Collections.ArrayList();
                
            foreach (StrokeInfo stroke in info)
            {
                // Keeps a stroke when its flag matches the argument: true keeps only highlighter
                // strokes and false keeps only the others. An empty input yields an empty array.
                if ((highlighter && stroke.Highlighter ||
                    !highlighter && !stroke.Highlighter))
                {
                    returnInfo.Add(stroke);
                }
            }
            
            return returnInfo.ToArray(typeof(StrokeInfo)) as StrokeInfo[];
        }

        // --------------------------------------------------------------------
        public Strokes CreateAnalysisStrokes(bool highlighter)
        {
            Strokes strokes = fAnalysisInk.CreateStrokes();
            
            foreach (Stroke stroke in fAnalysisInk.Strokes)
            {
                // The same split as FilterStrokeInfo, but over the copies in the analysis ink and
                // read from their current attributes.
                if ((highlighter && stroke.DrawingAttributes.RasterOperation ==
                    RasterOperation.MaskPen ||
                    !highlighter && stroke.DrawingAttributes.RasterOperation != 
                    RasterOperation.MaskPen))
                {
                    strokes.Add(stroke);
                }
            }
            
            return strokes;            
        }
        
        // --------------------------------------------------------------------
        public Strokes AddAnalysisStrokeInfo(StrokeInfo[] info)
        {
            Strokes strokes = fAnalysisInk.CreateStrokes();
            
            for (int i = 0; i < info.Length; ++i)
            {
                // The copy is a new stroke built from the stored points, so its Id belongs to the
                // analysis ink and not to the source ink, which is why two maps are kept.
                Stroke analysisStroke = fAnalysisInk.CreateStroke(info[i].Points);
                analysisStroke.DrawingAttributes = info[i].DrawingAttributes;
                strokes.Add(analysisStroke);
                // Hashtable.Add throws when the key is already present, so adding the same source
                // stroke twice without removing it first fails.
                fInkToAnalysisMap.Add(info[i].Id, analysisStroke);
                fAnalysisToInkMap.Add(analysisStroke.Id, info[i].StrokeId);
            }

            return strokes;
        }        
        
        // --------------------------------------------------------------------
        public Strokes RemoveAnalysisStrokeInfo(StrokeInfo[] info)
        {   
            Strokes strokes = fAnalysisInk.CreateStrokes();

            for (int i = 0; i < info.Length; ++i)
            {
                // Each info must have been added before. The copy is found by its source Id, and
                // both map entries are dropped before the copy is deleted from the analysis ink.
                Stroke analysisStroke = fInkToAnalysisMap[info[i].Id] as
                    Stroke;
                strokes.Add(analysisStroke);
                fInkToAnalysisMap.Remove(info[i].Id);
                fAnalysisToInkMap.Remove(analysisStroke.Id);
                fAnalysisInk.DeleteStroke(analysisStroke);
            }

            return strokes;
        }
        
        public StrokeIds StrokeIdsFromAnalysisStrokes(Strokes strokes)
        {
            StrokeIds returnStrokeIds = fInkIds.CreateStrokeIds();
            
            foreach (Stroke analysisStroke in strokes)
            {
                // Each stroke should be a copy from this analysis ink; the map turns its Id back
                // into the source StrokeId.
                returnStrokeIds.Add(fAnalysisToInkMap[analysisStroke.Id] as 
                    StrokeId);
            }
            
            return returnStrokeIds;
        }
    }
}
