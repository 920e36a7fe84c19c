// Stand-in for GemBox.Document, written for this project from its callers; hands the work on to
// DocumentFormat.OpenXml: a DocumentModel holds a WordprocessingDocument in a MemoryStream and every
// element below is a thin view of an Open XML element. Only the members the project calls are here.
// Saving as PDF or images is a plain renderer (Render.cs).
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using DocumentFormat.OpenXml;
using DocumentFormat.OpenXml.Packaging;
using W = DocumentFormat.OpenXml.Wordprocessing;
using DW = DocumentFormat.OpenXml.Drawing.Wordprocessing;
using A = DocumentFormat.OpenXml.Drawing;

namespace GemBox.Document
{
    public class LoadOptions { public static LoadOptions DocxDefault { get; } = new LoadOptions(); }

    public abstract class SaveOptions
    {
        public static DocxSaveOptions DocxDefault => new DocxSaveOptions();
        public static PdfSaveOptions PdfDefault => new PdfSaveOptions();
    }
    public sealed class DocxSaveOptions : SaveOptions { }
    public sealed class PdfSaveOptions : SaveOptions { }
    public enum ImageSaveFormat { Png, Bmp, Jpeg, Tiff }
    /// <summary>PageNumber is 0-based; PageCount defaults to every page for TIFF and one page otherwise.</summary>
    public sealed class ImageSaveOptions : SaveOptions
    {
        public ImageSaveOptions() { }
        public ImageSaveOptions(ImageSaveFormat format) { Format = format; }
        public ImageSaveFormat Format { get; set; }
        public int PageNumber { get; set; }
        public int PageCount { get; set; } = -1;
    }

    public enum ElementType { Paragraph }
    public enum HeaderFooterType { HeaderDefault }
    public enum HorizontalAlignment { Left, Center, Right }
    public enum LengthUnit { Point, Pixel }

    /// <summary>Width and height in points.</summary>
    public struct Size
    {
        public Size(double width, double height, LengthUnit unit)
        {
            double k = unit == LengthUnit.Pixel ? 0.75 : 1;
            Width = width * k; Height = height * k;
        }
        public double Width { get; }
        public double Height { get; }
    }

    public struct Color
    {
        public Color(int red, int green, int blue) { Hex = $"{red & 255:X2}{green & 255:X2}{blue & 255:X2}"; }
        internal string Hex { get; }
    }

    public sealed class DocumentModel
    {
        internal readonly WordprocessingDocument Pkg;
        int nextPictureId = 1000;

        public DocumentModel()
        {
            Pkg = WordprocessingDocument.Create(new MemoryStream(), WordprocessingDocumentType.Document);
            Pkg.AddMainDocumentPart().Document = new W.Document(new W.Body());
        }
        DocumentModel(Stream input)
        {
            var ms = new MemoryStream();
            input.CopyTo(ms);
            ms.Position = 0;
            Pkg = WordprocessingDocument.Open(ms, true);
            // A loaded document has at least one section, as a Word file without a sectPr has.
            if (!Body.Descendants<W.SectionProperties>().Any()) Body.AppendChild(new W.SectionProperties());
        }
        public static DocumentModel Load(Stream stream) => new DocumentModel(stream);
        /// <summary>
        /// The options are never read here: this stub always opens the stream as a DOCX package,
        /// whereas GemBox takes the input format from the type of options passed, such as PDF, HTML
        /// or RTF load options.
        /// </summary>
        public static DocumentModel Load(Stream stream, LoadOptions options) => new DocumentModel(stream);

        internal MainDocumentPart Main => Pkg.MainDocumentPart;
        internal W.Body Body => Main.Document.Body;
        internal int NextPictureId() => nextPictureId++;

        /// <summary>A section ends at a paragraph whose properties hold a sectPr, or at the body's own last sectPr.</summary>
        public ElementCollection<Section> Sections => new ElementCollection<Section>(
            () => Body.Elements().Select(e => e as W.SectionProperties ?? (e as W.Paragraph)?.ParagraphProperties?.SectionProperties)
                      .Where(sp => sp != null).Select(sp => new Section(this, sp)).ToList(),
            AddSection);

        void AddSection(Section s)
        {
            var last = Body.Elements<W.SectionProperties>().LastOrDefault();
            if (last != null)
            {   // the section that was last now ends at its last paragraph (or at a new empty one)
                var prev = last.PreviousSibling() as W.Paragraph;
                last.Remove();
                if (prev == null || prev.ParagraphProperties?.SectionProperties != null) prev = Body.AppendChild(new W.Paragraph());
                (prev.ParagraphProperties ?? (prev.ParagraphProperties = new W.ParagraphProperties())).SectionProperties = last;
            }
            Body.AppendChild(s.Props);
            foreach (var e in s.Pending) s.Props.InsertBeforeSelf(e);
            s.Pending.Clear();
        }

        /// <summary>The body's paragraphs, then those of the headers and footers.</summary>
        public ContentRange Content => new ContentRange(this, () => Body.Descendants<W.Paragraph>()
            .Concat(Main.HeaderParts.SelectMany(h => h.Header.Descendants<W.Paragraph>()))
            .Concat(Main.FooterParts.SelectMany(f => f.Footer.Descendants<W.Paragraph>())));

        public void Save(Stream stream, SaveOptions options)
        {
            if (options is PdfSaveOptions) Render.SavePdf(this, stream);
            else if (options is ImageSaveOptions io) Render.SaveImages(this, stream, io);
            else using (Pkg.Clone(stream)) { }
        }
        public void Save(string path, SaveOptions options)
        {
            using (var f = File.Create(path)) Save(f, options);
        }

        public DocumentModelPaginator GetPaginator() => new DocumentModelPaginator(Render.Layout(this, Render.GdiMeasure()));
    }

    public sealed class DocumentModelPaginator
    {
        internal DocumentModelPaginator(List<LaidPage> pages) { Pages = pages.Select(p => new DocumentModelPage()).ToList(); }
        public IList<DocumentModelPage> Pages { get; }
    }
    /// <summary>
    /// A page here carries nothing beyond being counted in Pages, whereas a GemBox page can itself
    /// be saved or converted to an image.
    /// </summary>
    public sealed class DocumentModelPage { internal DocumentModelPage() { } }

    /// <summary>
    /// Only Add and enumeration exist in this stub, whereas GemBox's collection also offers Count,
    /// indexing, Insert and Remove.
    /// </summary>
    public sealed class ElementCollection<T> : IEnumerable<T>
    {
        readonly Func<IEnumerable<T>> items; readonly Action<T> add;
        internal ElementCollection(Func<IEnumerable<T>> items, Action<T> add) { this.items = items; this.add = add; }
        public void Add(T item) => add(item);
        public IEnumerator<T> GetEnumerator() => items().GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public abstract class Element
    {
        internal readonly DocumentModel Doc;
        internal readonly OpenXmlElement X;
        internal Element(DocumentModel doc, OpenXmlElement x) { Doc = doc; X = x; }
        internal virtual IEnumerable<OpenXmlElement> Children() => X.Elements();

        internal static Element Wrap(DocumentModel d, OpenXmlElement e) =>
            e is W.Paragraph p ? new Paragraph(d, p) : e is W.Table t ? new Table(d, t)
            : e is W.Run r ? (r.GetFirstChild<W.Drawing>() != null ? new Picture(d, r) : (Element)new Run(d, r)) : null;

        public IEnumerable<Element> GetChildElements(bool recursive, params ElementType[] elementTypes) =>
            (recursive ? Children().SelectMany(c => new[] { c }.Concat(c.Descendants())) : Children())
                .Select(e => Wrap(Doc, e)).Where(e => e != null && elementTypes.Any(t => t.ToString() == e.GetType().Name)).ToList();
    }
    public abstract class Block : Element { internal Block(DocumentModel d, OpenXmlElement x) : base(d, x) { } }
    public abstract class Inline : Element { internal Inline(DocumentModel d, OpenXmlElement x) : base(d, x) { } }

    public sealed class Section : Element
    {
        internal readonly List<OpenXmlElement> Pending = new List<OpenXmlElement>();
        public Section(DocumentModel document) : this(document, new W.SectionProperties(
            new W.PageSize { Width = 11906U, Height = 16838U },
            new W.PageMargin { Top = 1440, Right = 1440U, Bottom = 1440, Left = 1440U, Header = 708U, Footer = 708U, Gutter = 0U })) { }
        internal Section(DocumentModel doc, W.SectionProperties sp) : base(doc, sp) { }
        internal W.SectionProperties Props => (W.SectionProperties)X;

        internal override IEnumerable<OpenXmlElement> Children()
        {
            if (Props.Parent == null) return Pending.ToList();
            var items = new List<OpenXmlElement>();
            foreach (var e in Doc.Body.Elements())
            {
                if (e is W.SectionProperties) break;
                items.Add(e);
                var sp = (e as W.Paragraph)?.ParagraphProperties?.SectionProperties;
                if (sp == Props) return items;
                if (sp != null) items.Clear();
            }
            return Props.Parent is W.Body ? items : new List<OpenXmlElement>();
        }

        void Append(OpenXmlElement e)
        {
            if (Props.Parent == null) Pending.Add(e);
            else (Props.Parent is W.Body ? Props : Props.Parent.Parent).InsertBeforeSelf(e);
        }

        public ElementCollection<Block> Blocks => new ElementCollection<Block>(
            () => Children().Select(e => Wrap(Doc, e)).OfType<Block>().ToList(), b => Append(b.X));

        public ElementCollection<HeaderFooter> HeadersFooters => new ElementCollection<HeaderFooter>(
            () => Props.Elements<W.HeaderReference>().Select(r => new HeaderFooter(Doc, ((HeaderPart)Doc.Main.GetPartById(r.Id)).Header)).ToList(),
            AddHeaderFooter);

        /// <summary>Adds a header part and references it from this section's properties.</summary>
        void AddHeaderFooter(HeaderFooter hf)
        {
            var part = Doc.Main.AddNewPart<HeaderPart>();
            part.Header = (W.Header)hf.X;
            Props.PrependChild(new W.HeaderReference { Type = W.HeaderFooterValues.Default, Id = Doc.Main.GetIdOfPart(part) });
        }
    }

    public sealed class HeaderFooter : Element
    {
        public HeaderFooter(DocumentModel document, HeaderFooterType type) : base(document, new W.Header()) { }
        internal HeaderFooter(DocumentModel doc, OpenXmlElement x) : base(doc, x) { }
        public ElementCollection<Block> Blocks => new ElementCollection<Block>(
            () => X.Elements().Select(e => Wrap(Doc, e)).OfType<Block>().ToList(), b => X.AppendChild(b.X));
    }

    public sealed class Table : Block { internal Table(DocumentModel d, W.Table t) : base(d, t) { } }

    public sealed class Paragraph : Block
    {
        public Paragraph(DocumentModel document) : base(document, new W.Paragraph()) { }
        internal Paragraph(DocumentModel d, W.Paragraph p) : base(d, p) { }
        public ElementCollection<Inline> Inlines => new ElementCollection<Inline>(
            () => X.Elements<W.Run>().Select(r => (Inline)Wrap(Doc, r)).ToList(), i => X.AppendChild(i.X));
        public ParagraphFormat ParagraphFormat => new ParagraphFormat(Doc, (W.Paragraph)X);
        public ContentRange Content => new ContentRange(Doc, () => new[] { (W.Paragraph)X });
    }

    public sealed class ParagraphFormat
    {
        readonly DocumentModel doc; readonly W.Paragraph p;
        internal ParagraphFormat(DocumentModel doc, W.Paragraph p) { this.doc = doc; this.p = p; }
        W.ParagraphProperties Props => p.ParagraphProperties ?? (p.ParagraphProperties = new W.ParagraphProperties());

        /// <summary>
        /// Alignment and BackgroundColor can only be set in this stub, and the alignment enum has
        /// no Justify or Distribute values, whereas GemBox lets both properties be read as well.
        /// </summary>
        public HorizontalAlignment Alignment
        {
            set => Props.Justification = new W.Justification { Val = value == HorizontalAlignment.Center ? W.JustificationValues.Center
                : value == HorizontalAlignment.Right ? W.JustificationValues.Right : W.JustificationValues.Left };
        }
        public Color BackgroundColor
        {
            set => Props.Shading = new W.Shading { Val = W.ShadingPatternValues.Clear, Color = "auto", Fill = value.Hex };
        }
        /// <summary>The style's name as Word shows it ("header" is shown as "Header"); "Normal" when none is set.</summary>
        public ParagraphStyle Style
        {
            get
            {
                string id = p.ParagraphProperties?.ParagraphStyleId?.Val?.Value;
                var st = doc.Main.StyleDefinitionsPart?.Styles?.Elements<W.Style>().FirstOrDefault(s => id == null
                    ? s.Type?.Value == W.StyleValues.Paragraph && s.Default?.Value == true : s.StyleId?.Value == id);
                string name = st?.StyleName?.Val?.Value ?? id ?? "Normal";
                return new ParagraphStyle(name.Length > 0 ? char.ToUpperInvariant(name[0]) + name.Substring(1) : name);
            }
        }
    }
    public sealed class ParagraphStyle
    {
        internal ParagraphStyle(string name) { Name = name; }
        public string Name { get; }
    }

    public sealed class Run : Inline
    {
        /// <summary>New lines in the text become line breaks.</summary>
        public Run(DocumentModel document, string text) : base(document, ContentRange.AppendText(new W.Run(), text)) { }
        internal Run(DocumentModel d, W.Run r) : base(d, r) { }
    }

    /// <summary>An inline picture: a run holding a w:drawing whose blip is an image part of the main document part.</summary>
    public sealed class Picture : Inline
    {
        public Picture(DocumentModel document, Stream imageStream) : base(document, Create(document, imageStream)) { }
        internal Picture(DocumentModel d, W.Run r) : base(d, r) { }

        static W.Run Create(DocumentModel doc, Stream s)
        {
            var ms = new MemoryStream();
            s.CopyTo(ms);
            byte[] b = ms.ToArray();
            double w, h;   // points, from the pixel size and resolution
            using (var img = System.Drawing.Image.FromStream(new MemoryStream(b)))
            {
                w = img.Width * 72.0 / (img.HorizontalResolution > 0 ? img.HorizontalResolution : 96);
                h = img.Height * 72.0 / (img.VerticalResolution > 0 ? img.VerticalResolution : 96);
            }
            var type = b.Length < 4 ? ImagePartType.Jpeg : b[0] == 0x89 && b[1] == 'P' ? ImagePartType.Png : b[0] == 'G' && b[1] == 'I' ? ImagePartType.Gif
                : b[0] == 'B' && b[1] == 'M' ? ImagePartType.Bmp : (b[0] == 'I' && b[1] == 'I') || (b[0] == 'M' && b[1] == 'M') ? ImagePartType.Tiff : ImagePartType.Jpeg;
            var part = doc.Main.AddImagePart(type);
            using (var data = new MemoryStream(b)) part.FeedData(data);
            int id = doc.NextPictureId();
            long cx = (long)(w * 12700), cy = (long)(h * 12700);
            string xml = "<w:drawing xmlns:w=\"http://schemas.openxmlformats.org/wordprocessingml/2006/main\""
                + " xmlns:wp=\"http://schemas.openxmlformats.org/drawingml/2006/wordprocessingDrawing\""
                + " xmlns:a=\"http://schemas.openxmlformats.org/drawingml/2006/main\""
                + " xmlns:pic=\"http://schemas.openxmlformats.org/drawingml/2006/picture\""
                + " xmlns:r=\"http://schemas.openxmlformats.org/officeDocument/2006/relationships\">"
                + $"<wp:inline distT=\"0\" distB=\"0\" distL=\"0\" distR=\"0\"><wp:extent cx=\"{cx}\" cy=\"{cy}\"/>"
                + $"<wp:docPr id=\"{id}\" name=\"Picture {id}\"/><wp:cNvGraphicFramePr><a:graphicFrameLocks noChangeAspect=\"1\"/></wp:cNvGraphicFramePr>"
                + "<a:graphic><a:graphicData uri=\"http://schemas.openxmlformats.org/drawingml/2006/picture\"><pic:pic>"
                + $"<pic:nvPicPr><pic:cNvPr id=\"{id}\" name=\"Picture {id}\"/><pic:cNvPicPr/></pic:nvPicPr>"
                + $"<pic:blipFill><a:blip r:embed=\"{doc.Main.GetIdOfPart(part)}\"/><a:stretch><a:fillRect/></a:stretch></pic:blipFill>"
                + $"<pic:spPr><a:xfrm><a:off x=\"0\" y=\"0\"/><a:ext cx=\"{cx}\" cy=\"{cy}\"/></a:xfrm><a:prstGeom prst=\"rect\"><a:avLst/></a:prstGeom></pic:spPr>"
                + "</pic:pic></a:graphicData></a:graphic></wp:inline></w:drawing>";
            return new W.Run(new W.Drawing(xml));
        }

        public InlineLayout Layout => new InlineLayout((W.Run)X);
        public ContentRange Content => new ContentRange(Doc, new List<OpenXmlElement> { X });
    }

    public sealed class InlineLayout
    {
        readonly W.Run r;
        internal InlineLayout(W.Run r) { this.r = r; }
        public Size Size
        {
            get { var e = r.Descendants<DW.Extent>().First(); return new Size(e.Cx / 12700.0, e.Cy / 12700.0, LengthUnit.Point); }
            set
            {
                long cx = (long)(value.Width * 12700), cy = (long)(value.Height * 12700);
                foreach (var e in r.Descendants<DW.Extent>()) { e.Cx = cx; e.Cy = cy; }
                foreach (var e in r.Descendants<A.Extents>()) { e.Cx = cx; e.Cy = cy; }
            }
        }
    }

    /// <summary>
    /// Either some paragraphs (the document's or one paragraph's content) or some runs (a found match, a
    /// picture). Text is matched across the runs of one paragraph; runs are split at a match's edges so
    /// the match is made of whole runs that keep their formatting.
    /// </summary>
    public sealed class ContentRange
    {
        readonly DocumentModel doc;
        readonly Func<IEnumerable<W.Paragraph>> paragraphs;
        readonly List<OpenXmlElement> runs;
        internal ContentRange(DocumentModel doc, Func<IEnumerable<W.Paragraph>> paragraphs) { this.doc = doc; this.paragraphs = paragraphs; }
        internal ContentRange(DocumentModel doc, List<OpenXmlElement> runs)
        {
            this.doc = doc; this.runs = runs;
            paragraphs = () => runs.Select(r => r.Ancestors<W.Paragraph>().FirstOrDefault()).Where(p => p != null).Distinct();
        }

        static IEnumerable<W.Run> OwnRuns(W.Paragraph p) => p.Descendants<W.Run>().Where(r => r.Ancestors<W.Paragraph>().First() == p);
        static string Plain(W.Run r) => string.Concat(r.Elements<W.Text>().Select(t => t.Text));
        static string Plain(W.Paragraph p) => string.Concat(OwnRuns(p).Select(Plain));
        internal static string Shown(OpenXmlElement r) => string.Concat(r.Elements().Select(e => e is W.Text t ? t.Text
            : e is W.TabChar ? "\t" : e is W.Break || e is W.CarriageReturn ? Environment.NewLine : ""));

        internal static W.Run AppendText(W.Run r, string text)
        {
            var lines = (text ?? "").Replace("\r\n", "\n").Replace('\r', '\n').Split('\n');
            for (int i = 0; i < lines.Length; i++)
            {
                if (i > 0) r.AppendChild(new W.Break());
                if (lines[i].Length > 0) r.AppendChild(new W.Text(lines[i]) { Space = SpaceProcessingModeValues.Preserve });
            }
            return r;
        }

        /// <summary>Splits the run holding plain-text offset 'at' so that a run starts there.</summary>
        static void SplitAt(W.Paragraph p, int at)
        {
            int pos = 0;
            foreach (var r in OwnRuns(p).ToList())
            {
                int len = Plain(r).Length;
                if (at > pos && at < pos + len)
                {
                    int k = at - pos, tpos = 0;
                    foreach (var t in r.Elements<W.Text>().ToList())
                    {
                        if (tpos + t.Text.Length >= k)
                        {
                            var r2 = new W.Run();
                            if (r.RunProperties != null) r2.AppendChild(r.RunProperties.CloneNode(true));
                            string rest = t.Text.Substring(k - tpos);
                            t.Text = t.Text.Substring(0, k - tpos);
                            t.Space = SpaceProcessingModeValues.Preserve;
                            if (rest.Length > 0) r2.AppendChild(new W.Text(rest) { Space = SpaceProcessingModeValues.Preserve });
                            foreach (var s in t.ElementsAfter().ToList()) { s.Remove(); r2.AppendChild(s); }
                            r.InsertAfterSelf(r2);
                            return;
                        }
                        tpos += t.Text.Length;
                    }
                }
                pos += len;
            }
        }

        static List<OpenXmlElement> Isolate(W.Paragraph p, int start, int length)
        {
            SplitAt(p, start + length);
            SplitAt(p, start);
            var res = new List<OpenXmlElement>();
            int pos = 0;
            foreach (var r in OwnRuns(p).ToList())
            {
                int len = Plain(r).Length;
                if (len > 0 ? pos >= start && pos + len <= start + length : pos > start && pos < start + length) res.Add(r);
                pos += len;
            }
            return res;
        }

        public IEnumerable<ContentRange> Find(string text)
        {
            if (string.IsNullOrEmpty(text)) yield break;
            foreach (var p in paragraphs().ToList())
                for (int i = Plain(p).IndexOf(text, StringComparison.Ordinal); i >= 0; i = Plain(p).IndexOf(text, i + text.Length, StringComparison.Ordinal))
                    yield return new ContentRange(doc, Isolate(p, i, text.Length));
        }

        /// <summary>Replaces every occurrence; the replacement takes the formatting of the match's first run.</summary>
        public void Replace(string searchText, string replaceText)
        {
            if (string.IsNullOrEmpty(searchText)) return;
            foreach (var p in paragraphs().ToList())
                for (int i = Plain(p).IndexOf(searchText, StringComparison.Ordinal); i >= 0;)
                {
                    var found = Isolate(p, i, searchText.Length);
                    var first = (W.Run)found[0];
                    foreach (var c in first.ChildElements.Where(c => !(c is W.RunProperties)).ToList()) c.Remove();
                    AppendText(first, replaceText);
                    foreach (var r in found.Skip(1)) r.Remove();
                    i = Plain(p).IndexOf(searchText, i + Plain(first).Length, StringComparison.Ordinal);
                }
        }

        /// <summary>Puts the given content (e.g. a picture's) in place of this range of runs.</summary>
        public ContentRange Set(ContentRange content)
        {
            // GemBox's Set accepts any range and any content, but this stub only replaces a run
            // range, such as one returned by Find, with run content such as a picture's, and
            // throws in every other case.
            if (runs == null || runs.Count == 0 || content.runs == null) throw new NotSupportedException("Set is supported on a found range, with a picture's content.");
            var items = content.runs.Select(r => r.Parent == null ? r : r.CloneNode(true)).ToList();
            foreach (var r in items) runs[0].InsertBeforeSelf(r);
            foreach (var r in runs) r.Remove();
            return new ContentRange(doc, items);
        }

        public override string ToString() => runs != null ? string.Concat(runs.Select(Shown))
            : string.Join(Environment.NewLine, paragraphs().Select(p => string.Concat(OwnRuns(p).Select(Shown))));
    }
}
