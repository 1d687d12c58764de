/*
 * Represents one page of ink and drawing elements, with its size, stationery and optional
 * background image, and keeps them in step with the owning Document. The stroke container (InkIds)
 * is built lazily: the Ink and InkIds getters call Reconstitute, which creates an empty Ink and
 * hands it to every draw element and then every ink element before building the AnalysisInfo.
 * Stroke notifications pass that AnalysisInfo, the strokes and the stationery minimum size to the
 * Document and set fAnalysisNeeded, which UpdateRecognition later clears. Load and Save read and
 * write the page as XML, and hit-test methods search the draw and ink element lists. Most state is
 * guarded by locking the Document, while stationery and binder access also lock the page.
 */
using System;
using System.Drawing;
using System.Globalization;
using System.Xml;
using System.Collections;

using Microsoft.Ink;

namespace Garviria.Ink.Scribble
{
   // Scribble Page.
   public class Page : IComparable
   {
      // Associated document.
      private Document fDocument;

      // InkIds data.
      private InkIds fDoNotUseDirectlyInkIds;

      // Ink Elements.
      private Elements fInkElements;
      
      // Draw Elements.
      private Elements fDrawElements;

      // Page stationery.
      private Stationery fStationery;

      // Page size.
      private Size fSize;

      // Page ink size.
      private Size fInkSize = Size.Empty;

      // Page wrap size.
      private Size fWrapSize = Size.Empty;

      // Page analysis.
      private AnalysisInfo fAnalysis;

      // Background image
      private IBinder fIBinder;
      
      // Background image identifier
      private int fBinderId;

      // Reconstitute delegate
      private ReconstituteHandler fReconstitute;

      // Analysis needed for client.
      private bool fAnalysisNeeded;

      // Page constructor.
      public Page(Document document) :
         this(document, new Stationery(), 0, 0, new Elements(document, typeof(InkElement)), new Elements(document, typeof(DrawElement))) {}

      // Page constructor.
      public Page(Document document, Stationery stationery) :
         this(document, stationery, stationery.MinWidth, stationery.MinHeight, new Elements(document, typeof(InkElement)), new Elements(document, typeof(DrawElement))) {}

      // Page constructor.
      private Page(Document document, Stationery stationery, int width, int height, Elements inkElements, Elements drawElements)
      {
         fDocument = document;
         fInkElements = inkElements;
         fDrawElements = drawElements;
         // Left null so that the first use of InkIds or Ink rebuilds the ink from the element
         // lists through Reconstitute.
         fDoNotUseDirectlyInkIds = null;
         fStationery = stationery;
         fSize = new Size(width, height);
         fAnalysis = null;
         // This delegate is handed to the ink element readers in Factory together with the
         // current, possibly null, InkIds field.
         fReconstitute = new ReconstituteHandler(Reconstitute);
      }

      // Document property.
      public Document Document {get {return fDocument;}}

      // Ink elements property.
      public Elements InkElements {get {return fInkElements;}}

      // Draw elements property.
      public Elements DrawElements {get {return fDrawElements;}}

      // InkIds property.
      public InkIds InkIds
      {
         get
         {
            lock (fDocument)
            {
               // Reconstitute runs first, so the getter never returns null; on first access it
               // builds the ink from the elements.
               Reconstitute();
               return fDoNotUseDirectlyInkIds;
            }
         }
      }

      // Ink property.
      public Microsoft.Ink.Ink Ink
      {
         get
         {
            lock (fDocument)
            {
               // Goes through the InkIds property, so reading Ink can trigger reconstitution.
               return InkIds.Ink;
            }
         }

         set
         {
            lock (fDocument)
            {
               if (value == null) throw new ArgumentNullException();

               // Setting Ink replaces everything: the new InkIds wraps the value, both element
               // lists are emptied and a fresh AnalysisInfo is built before any notification,
               // because StrokesMoved passes fAnalysis to the Document.
               fDoNotUseDirectlyInkIds = new InkIds(value);
               fDrawElements.Clear();
               fInkElements.Clear();
               fAnalysis = new AnalysisInfo(this, fDoNotUseDirectlyInkIds);

               // Every stroke is reported as moved so the document analyzes the new ink; the
               // Reconstitute inside StrokesMoved finds the field set and does nothing.
               StrokesMoved(fDoNotUseDirectlyInkIds.Ink.Strokes);
            }
         }
      }


      // Associated stationery property.
      public Stationery Stationery
      {
         get
         {
            // The getter locks only the page, while the setter takes the Document lock and then
            // the page lock, the same order the IBinder setter uses.
            lock (this)
            {
               return fStationery;
            }
         }

         set
         {
            if (value == null) throw new ArgumentNullException();

            lock (fDocument)
            lock (this)
            {
               fStationery = value;

               // Existing strokes are reported again because StrokesMoved now passes the new
               // stationery's MinSize to the Document.
               if (Ink.Strokes.Count > 0) StrokesMoved(Ink.Strokes);

               // The size is recomputed against the new minimums before the Document is told that
               // the stationery changed.
               UpdateSize();

               Document.StationeryChange(this);
            }
         }
      }

      // Background image property
      public IBinder IBinder
      {
         get
         {
            lock(this)
            {
               // When only an identifier is set, as after Load reads binderId, the image is
               // fetched from the Document on every read and is not cached in fIBinder.
               if (fIBinder == null && fBinderId != 0)
                  return fDocument.GetBinder(fBinderId);

               return fIBinder;
            }
         }

         set
         {
            lock (fDocument)
            lock(this)
            {
               fIBinder = value;
               // Clearing the identifier makes the assigned image the only source, so Save embeds
               // it rather than writing a binderId attribute.
               fBinderId = 0;
               UpdateSize();
            }
         }
      }

      // Background image property
      public int BinderId
      {
         get
         {
            lock(this)
            {
               return fBinderId;
            }
         }

         set
         {
            lock(this)
            {
               // Setting the identifier neither clears fIBinder nor recomputes the size; a
               // non-null fIBinder still takes precedence in the getter.
               fBinderId = value;
            }
         }
      }
      
      // Page ink size.
      internal Size InkSize
      {
         get
         {
            lock (fDocument)
            {
               return fInkSize;
            }
         }

         set
         {
            lock (fDocument)
            {
               fInkSize = value;
            }
         }
      }

      // Page ink width.
      internal int InkWidth
      {
         get
         {
            lock (fDocument)
            {
               return fInkSize.Width;
            }
         }

         set
         {
            lock (fDocument)
            {
               // Size is a struct, so assigning Width on the field changes the stored value in
               // place.
               fInkSize.Width = value;
            }
         }
      }

      // Page ink height.
      internal int InkHeight
      {
         get
         {
            lock (fDocument)
            {
               return fInkSize.Height;
            }
         }

         set
         {
            lock (fDocument)
            {
               fInkSize.Height = value;
            }
         }
      }

      // Page size.
      public Size Size
      {
         get
         {
            lock (fDocument)
            {
               return fSize;
            }
         }

         set
         {
            lock (fDocument)
            {
               fSize = value;
            }
         }
      }

      // Page width.
      public int Width
      {
         get
         {
            lock (fDocument)
            {
               return fSize.Width;
            }
         }

         set
         {
            lock (fDocument)
            {
               fSize.Width = value;
            }
         }
      }

      // Page height.
      public int Height
      {
         get
         {
            lock (fDocument)
            {
               return fSize.Height;
            }
         }

         set
         {
            lock (fDocument)
            {
               fSize.Height = value;
            }
         }
      }

      // Page is empty property.
      public bool IsEmpty
      {
         get
         {
            lock (fDocument)
            {
               // Reading Ink here can rebuild the ink; a page counts as empty only with no strokes
               // and no draw elements.
               return ((Ink.Strokes == null || Ink.Strokes.Count == 0) && fDrawElements.Count == 0);
            }
         }
      }

      // Page wrap size.
      internal Size WrapSize
      {
         get
         {
            lock (fDocument)
            {
               return fWrapSize;
            }
         }

         set
         {
            lock (fDocument)
            {
               fWrapSize = value;
            }
         }
      }

      // Analysis needed property.
      internal bool AnalysisNeeded
      {
         get
         {
            // Read without a lock; set by the stroke notifications and Load, cleared only by
            // UpdateRecognition.
            return fAnalysisNeeded;
         }
      }

      // Starts background analysis on the page.
      internal void StartBackgroundAnalysis()
      {
         if (fAnalysisNeeded)
         {
            // Gathers the strokes of every top-level ink element into one collection and reports
            // them as moved, so the Document reanalyzes them; the flag stays true until
            // UpdateRecognition.
            Strokes strokes = Ink.CreateStrokes();

            foreach (InkElement inkElement in fInkElements)
            {
               strokes.Add(inkElement.GetStrokes());
            }

            StrokesMoved(strokes);
         }
      }


      // Returns a bounding box for the page.
      public Rectangle GetBoundingBox()
      {
         // The ink bounds are widened by each draw element's bounding box.
         Rectangle rect = Ink.GetBoundingBox();

         foreach (DrawElement drawElement in fDrawElements)
         {
            rect = Rectangle.Union(rect, drawElement.BoundingBox);
         }

         return rect;
      }

      // Strokes added to page.
      public void StrokesAdded(Strokes strokes)
      {
         lock (fDocument)
         {
            // Null strokes are ignored and leave the analysis flag unchanged; otherwise
            // Reconstitute ensures fAnalysis exists before it is passed on.
            if (strokes != null)
            {
               Reconstitute();
               fDocument.StrokesAdded(fAnalysis, strokes, fStationery.MinSize);
               fAnalysisNeeded = true;
            }
         }
      }

      // Strokes deleting on page.
      public void StrokesDeleting(Strokes strokes)
      {
         lock (fDocument)
         {
            if (strokes != null)
            {
               Reconstitute();
               // Same pattern as StrokesAdded, with the Document told the strokes are about to be
               // removed.
               fDocument.StrokesDeleting(fAnalysis, strokes, fStationery.MinSize);
               fAnalysisNeeded = true;
            }
         }
      }

      // Strokes moved on page.
      public void StrokesMoved(Strokes strokes)
      {
         lock (fDocument)
         {
            if (strokes != null)
            {
               // Same pattern again; Ink, Stationery and StartBackgroundAnalysis all route through
               // here.
               Reconstitute();
               fDocument.StrokesMoved(fAnalysis, strokes, fStationery.MinSize);
               fAnalysisNeeded = true;
            }
         }
      }

      // Updates the Size of the page.
      public void UpdateSize()
      {
         lock (fDocument)
         {
            // The ink extent is measured from the origin using right and bottom edges: strokes
            // bounded at (100,200) with size 50x30 give InkWidth 150 and InkHeight 230. With no
            // strokes the previously stored ink size is kept.
            if (Ink.Strokes != null && Ink.Strokes.Count > 0)
            {
               Rectangle rect = Ink.Strokes.GetBoundingBox();
               InkWidth = rect.Right;
               InkHeight = rect.Bottom;
            }

            int width = InkWidth;
            int height = InkHeight;

            foreach (DrawElement drawElement in fDrawElements)
            {
               width = Math.Max(width, drawElement.BoundingBox.Right);
               height = Math.Max(height, drawElement.BoundingBox.Bottom);
            }

            // The page is the largest of ink extent, draw element extents, stationery minimum and
            // background image size; for example ink 150x230 with a stationery minimum of 800x1000
            // gives 800x1000.
            width = Math.Max(width, fStationery.MinWidth);
            height = Math.Max(height, fStationery.MinHeight);

            if (IBinder != null)
            {
               width = Math.Max(width, IBinder.Width);
               height = Math.Max(height, IBinder.Height);
            }

            // The Document is notified only when the width or height actually changes.
            if (width != Width || height != Height)
            {
               Width = width;
               Height = height;
               Document.UpdateSize(this);
            }
         }
      }

      // Xml load.
      public void Load(XmlReader xml, ArrayList stationeries)
      {
         lock (fDocument)
         {
            // Attributes are read before child elements, and unknown attribute names are ignored.
            while (xml.MoveToNextAttribute())
            {
               switch (xml.Name)
               {
                  case "stationery":
                     // The attribute holds an index into the supplied stationery list, the same
                     // index Save writes.
                     fStationery = stationeries[Convert.ToInt32(xml.Value, CultureInfo.InvariantCulture)] as Stationery;
                     break;
                  
                  case "width":
                     fSize.Width = Convert.ToInt32(xml.Value, CultureInfo.InvariantCulture);
                     break;
               
                  case "height":
                     fSize.Height = Convert.ToInt32(xml.Value, CultureInfo.InvariantCulture);
                     break;

                  case "analysisNeeded":
                     fAnalysisNeeded = Convert.ToBoolean(xml.Value, CultureInfo.InvariantCulture);
                     break;

                  case "binderId":
                     fBinderId = Convert.ToInt32(xml.Value, CultureInfo.InvariantCulture);
                     break;
               }
            }

            // Returns from the attributes to the page element so IsEmptyElement reports on the
            // element itself.
            xml.MoveToElement();

            if (!xml.IsEmptyElement)
            {
               // Steps into the page's children; the loop runs until the page's end tag.
               xml.Read();

               while (xml.NodeType != XmlNodeType.EndElement)
               {
                  if (xml.NodeType == XmlNodeType.Element)
                  {
                     switch (xml.Name)
                     {
                        case "binder":
                           // Only binders of type emf are read; the reader moves to the binder's
                           // content for EmfImage.FromXml, and the following Skip calls move past
                           // the rest of the binder element.
                           if (xml.MoveToAttribute("type") && xml.Value == "emf" && !xml.IsEmptyElement)
                           {
                              xml.Read();
                              xml.MoveToContent();
                              fIBinder = EmfImage.FromXml(xml);
                              xml.Skip();
                           }
                           xml.Skip();
                           break;

                        case "elements":
                           if (!xml.IsEmptyElement)
                           {
                              xml.Read();

                              while (xml.NodeType != XmlNodeType.EndElement)
                              {
                                 if (xml.NodeType == XmlNodeType.Element)
                                 {
                                    // Each child goes through Factory; InkElement instances go to
                                    // the ink list and every other element to the draw list, and a
                                    // null result skips that child.
                                    Element e = Factory(xml);

                                    if (e != null)
                                    {
                                       if (e is InkElement) fInkElements.Add(e);
                                       else fDrawElements.Add(e);
                                    }
                                    else xml.Skip();
                                 }
                                 else
                                 {
                                    xml.Skip();
                                 }
                              }
                           }

                           // Consumes the elements end tag, or the empty elements tag itself.
                           xml.Read();
                        break;

                        default:
                           xml.Skip();
                        break;
                     }
                  }
                  else
                  {
                     xml.Skip();
                  }
               }
            }

            // Consumes the page end tag, or the empty page element, leaving the reader after the
            // page.
            xml.Read();
         }
      }

      // Xml save.
      public void Save(XmlWriter xml, ArrayList stationeries)
      {
         Save(xml, stationeries, false);
      }

      // Xml save.
      internal void Save(XmlWriter xml, ArrayList stationeries, bool useBinderStore)
      {
         lock (fDocument)
         {
            // Removes group strokes before saving.
            //
            bool needAnalysis = false;
            InkDrawingElement inkDrawingElement = null;
            Size size = Size;
            
            // While analysis is pending, the ink element list may not match the current strokes,
            // so all strokes not owned by group elements are written instead as a single
            // InkDrawingElement.
            if (fAnalysisNeeded)
            {
               needAnalysis = true;
               Strokes ungroupedStrokes = Ink.Strokes;

               foreach (DrawElement drawElement in fDrawElements)
               {
                  if (drawElement is GroupElement)
                  {
                     ungroupedStrokes.Remove(((GroupElement) drawElement).GetStrokes(true));
                  }
               }
               
               if (ungroupedStrokes.Count > 0)
               {
                  Rectangle rect = ungroupedStrokes.GetBoundingBox();
                  inkDrawingElement = new InkDrawingElement(fDocument, rect, InkIds.CreateStrokeIds(ungroupedStrokes));
                  // The written size grows to cover the ungrouped strokes, but fSize itself is
                  // left unchanged.
                  size.Width = Math.Max(Width, rect.Right);
                  size.Height = Math.Max(Height, rect.Bottom);
               }
            }
            
            xml.WriteStartElement("page");
            xml.WriteAttributeString("stationery", stationeries.IndexOf(fStationery).ToString(CultureInfo.InvariantCulture));
            xml.WriteAttributeString("width", size.Width.ToString(CultureInfo.InvariantCulture));
            xml.WriteAttributeString("height", size.Height.ToString(CultureInfo.InvariantCulture));
            
            // Written only when true; Load leaves the flag false when the attribute is absent.
            if (fAnalysisNeeded)
               xml.WriteAttributeString("analysisNeeded", fAnalysisNeeded.ToString(CultureInfo.InvariantCulture));
            
            IBinder iBinder = null;

            // An identifier-only binder is written as a binderId attribute when useBinderStore is
            // set, otherwise fetched from the Document and embedded; an assigned fIBinder is
            // always embedded. Only EmfImage binders are written.
            if (fBinderId != 0 && fIBinder == null)
            {
               if (useBinderStore)
                  xml.WriteAttributeString("binderId", fBinderId.ToString(CultureInfo.InvariantCulture));
               else
                  iBinder = fDocument.GetBinder(fBinderId);
            }

            if (fIBinder != null)
               iBinder = fIBinder;

            if (iBinder != null && iBinder is EmfImage)
            {
               xml.WriteStartElement("binder");
               xml.WriteAttributeString("type", "emf");
               ((EmfImage)iBinder).Save(xml);
               xml.WriteEndElement();
            }

            xml.WriteStartElement("elements");

            // Ink is saved either as the single ungrouped InkDrawingElement or as the existing ink
            // elements, never both; draw elements are always saved.
            if (needAnalysis)
            {
               if (inkDrawingElement != null) inkDrawingElement.Save(xml);
            }
            else
            {
               foreach (Element inkElement in fInkElements)
               {
                  inkElement.Save(xml);
               }
            }

            foreach (Element drawElement in fDrawElements)
            {
               drawElement.Save(xml);
            }

            xml.WriteEndElement();
            xml.WriteEndElement();
         }
      }
      
      // Hit test of draw elements within rectangle.
      public DrawElement[] DrawElementsInRectangle(Rectangle rectangle, float percent)
      {
         ArrayList arrayList = new ArrayList();
         
         foreach (DrawElement drawElement in fDrawElements)
         {
            Rectangle boundingBox = drawElement.BoundingBox;

            if (boundingBox.IntersectsWith(rectangle))
            {
               Rectangle r = Rectangle.Intersect(drawElement.BoundingBox, rectangle);

               // Selection uses the share of the element's own area inside the rectangle: a 100x50
               // element (5000) overlapping 50x50 (2500) scores 50, so it is included when percent
               // is 50 or less.
               if (r.Width * r.Height / (float) (drawElement.BoundingBox.Width * drawElement.BoundingBox.Height) * 100 >= percent) arrayList.Add(drawElement);
            }
         }

         return (DrawElement[]) arrayList.ToArray(typeof(DrawElement));
      }

      // Hit test of draw elements at point.
      public DrawElement DrawElementHitTest(Point pt)
      {
         // Searches from the end of the list, so later elements win over earlier ones at the same
         // point.
         for (int index = fDrawElements.Count - 1; index >= 0; index--)
         {
            DrawElement drawElement = (DrawElement) fDrawElements[index];
            
            if (drawElement.HitTest(pt)) return drawElement;
         }

         return null;
      }

      // Hit test of ink elements within rectangle.
      public InkElement[] InkElementsInRectangle(Rectangle rectangle, float percent)
      {
         ArrayList arrayList = new ArrayList();
         arrayList.AddRange(InkElementsInRectangle(rectangle, percent, fInkElements));
         return (InkElement[]) arrayList.ToArray(typeof(InkElement));
      }
      
      // Hit test of ink elements within rectangle.
      private ArrayList InkElementsInRectangle(Rectangle rectangle, float percent, Elements elements)
      {
         ArrayList arrayList = new ArrayList();
         bool found;
         
         // Recursive: a matching element is added without searching its children, while a
         // non-matching element's children are searched with the same test.
         foreach (InkElement inkElement in elements)
         {
            found = false;
            Rectangle boundingBox = inkElement.BoundingBox;

            if (boundingBox.IntersectsWith(rectangle))
            {
               Rectangle r = Rectangle.Intersect(inkElement.BoundingBox, rectangle);

               if (r.Width * r.Height / (float) (inkElement.BoundingBox.Width * inkElement.BoundingBox.Height) * 100 >= percent)
               {
                  arrayList.Add(inkElement);
                  found = true;
               }
            }

            if (!found && inkElement.Elements.Count > 0) arrayList.AddRange(InkElementsInRectangle(rectangle, percent, inkElement.Elements));
         }

         return arrayList;
      }

      // Hit test of ink elements at point.
      public InkElement InkElementHitTest(Point pt)
      {
         for (int index = fInkElements.Count - 1; index >= 0; index--)
         {
            InkElement inkElement = (InkElement) fInkElements[index];
            
            // Only top-level ink elements are tested, by bounding box containment rather than
            // stroke geometry.
            if (inkElement.BoundingBox.Contains(pt)) return inkElement;
         }

         return null;
      }

      // Hit test of elements within rectangle.
      public Element[] ElementsInRectangle(Rectangle rectangle, float percent)
      {
         ArrayList arrayList = new ArrayList();
         arrayList.AddRange(DrawElementsInRectangle(rectangle, percent));
         arrayList.AddRange(InkElementsInRectangle(rectangle, percent));
         return (Element[]) arrayList.ToArray(typeof(Element));
      }

      // Hit test of elements at point.
      public Element ElementHitTest(Point pt)
      {
         // Draw elements take priority; ink elements are tried only when no draw element is hit.
         Element e = DrawElementHitTest(pt);
         if (e == null) e = InkElementHitTest(pt);
         return e;
      }

      // Client updates ink on page.
      internal void UpdateRecognition(Elements recognition)
      {
         lock (fDocument)
         {
            // Replaces the ink elements with the recognition result and marks the page as
            // analyzed.
            fInkElements.Clear();
            fInkElements.AddRange(recognition);
            fAnalysisNeeded = false;
         }
      }

      // Element factory for xml elements.
      internal Element Factory(XmlReader xml)
      {
         try
         {
            // Ink element readers receive the raw InkIds field, which is null when ink has not yet
            // been built, plus the reconstitute delegate; draw element readers receive the page.
            switch (xml.Name)
            {
               // Ink elements:
               //
               case "group":
                  return GroupElement.FromXml(this, xml);

               case "inkDrawing":
                  return InkDrawingElement.FromXml(fDocument, xml, fDoNotUseDirectlyInkIds, fReconstitute);

               case "inkLine":
                  return InkLineElement.FromXml(fDocument, xml, fDoNotUseDirectlyInkIds, fReconstitute);

               case "inkParagraph":
                  return InkParagraphElement.FromXml(fDocument, xml, fDoNotUseDirectlyInkIds, fReconstitute);

               case "inkWord":
                  return InkWordElement.FromXml(fDocument, xml, fDoNotUseDirectlyInkIds, fReconstitute);

               // Drawing elements:
               //
               case "text":
                  return TextElement.FromXml(this, xml);

               case "rectangle":
                  return RectangleElement.FromXml(this, xml);

               case "ellipse":
                  return EllipseElement.FromXml(this, xml);

               case "diamond":
                  return DiamondElement.FromXml(this, xml);

               case "triangle":
                  return TriangleElement.FromXml(this, xml);

               case "star":
                  return StarElement.FromXml(this, xml);

               case "line":
                  return LineElement.FromXml(this, xml);

               case "picture":
                  return PictureElement.FromXml(this, xml);

               case "object":
                  return ObjectElement.FromXml(this, xml);

               // Back compatability. Unknown elements are read as objects:
               //
               default:
                  // Any unrecognized element name is read as an ObjectElement.
                  return ObjectElement.FromXml(this, xml);
            }
         }
         catch (Exception) {}

         return null;
      }

      // Page has ink property.
      //
      internal bool HasInk
      {
         get
         {
            // Reads the field directly rather than through InkIds, so it reports false without
            // building the ink when it has not been built yet.
            if (fDoNotUseDirectlyInkIds != null && fDoNotUseDirectlyInkIds.Ink.Strokes.Count > 0) return true;
            return false;
         }
      }
         
      // Reconstitute routine.
      //
      internal void Reconstitute()
      {
         lock (fDocument)
         {
            // Rebuilds only once: a fresh Ink is given to each draw element and then each ink
            // element, and the AnalysisInfo is created over the result.
            if (fDoNotUseDirectlyInkIds == null)
            {
               fDoNotUseDirectlyInkIds = new InkIds(new Microsoft.Ink.Ink());

               foreach (Element e in fDrawElements)
               {
                  e.Reconstitute(fDoNotUseDirectlyInkIds);
               }
               
               foreach (Element e in fInkElements)
               {
                  e.Reconstitute(fDoNotUseDirectlyInkIds);
               }
               
               fAnalysis = new AnalysisInfo(this, fDoNotUseDirectlyInkIds);
            }
         }
      }
      
      /// <summary>
      /// Orders pages by their position in their documents' page lists, with a page not found there
      /// treated as Int32.MaxValue; pages at positions 2 and 5 compare as -3.
      /// </summary>
      public int CompareTo(object obj)
      {
         if (!(obj is Page)) throw new ArgumentException("obj is not the same type as this instance.");
         
         Page page = obj as Page;

         int index = fDocument.Pages.IndexOf(this);
         if (index == -1) index = Int32.MaxValue;

         int otherIndex = page.fDocument.Pages.IndexOf(page);
         if (otherIndex == -1) otherIndex = Int32.MaxValue;

         return index - otherIndex;
      }
   }
}
