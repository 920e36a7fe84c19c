// Stand-in for GemBox.Document's PDF and image output, written for this project from its callers: a plain
// renderer, not a word processor's layout. It lays the document's text (word-wrapped, aligned, one font) and
// pictures onto pages of each section's size, with the default header and footer on every page, then draws
// them with PDFsharp (PDF) or System.Drawing (TIFF, JPEG, BMP, PNG). No bidi reordering or shaping is done.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using DocumentFormat.OpenXml;
using DocumentFormat.OpenXml.Packaging;
using PdfSharp.Drawing;
using PdfSharp.Fonts;
using PdfSharp.Pdf;
using W = DocumentFormat.OpenXml.Wordprocessing;
using DW = DocumentFormat.OpenXml.Drawing.Wordprocessing;
using A = DocumentFormat.OpenXml.Drawing;

namespace GemBox.Document
{
    /// <summary>One thing drawn on a page, in points from the page's top left: a line of text or a picture.</summary>
    internal sealed class PageItem { public double X, Y, W, H, FontSize; public string Text; public byte[] Image; }
    internal sealed class LaidPage { public double Width, Height; public List<PageItem> Items = new List<PageItem>(); }

    internal static class Render
    {
        /// <summary>Text width in points. Works in pixels at 96 dpi: libgdiplus does not honour Graphics.PageUnit for text.</summary>
        internal static Func<string, double, double> GdiMeasure()
        {
            var g = Graphics.FromImage(new Bitmap(1, 1));
            return (s, size) => { using (var f = GdiFont(size, 96)) return g.MeasureString(s, f, PointF.Empty, StringFormat.GenericTypographic).Width * 72 / 96; };
        }
        /// <summary>
        /// Every run is drawn in the generic sans-serif family at one weight and style, unlike
        /// GemBox.Document, which uses the font, boldness and slant each run names.
        /// </summary>
        static Font GdiFont(double points, double dpi) => new Font(FontFamily.GenericSansSerif, (float)(points * dpi / 72), GraphicsUnit.Pixel);

        internal static List<LaidPage> Layout(DocumentModel doc, Func<string, double, double> measure)
        {
            var pages = new List<LaidPage>();
            var styles = doc.Main.StyleDefinitionsPart?.Styles;
            double defSize = (styles?.DocDefaults?.RunPropertiesDefault?.RunPropertiesBaseStyle?.FontSize?.Val?.Value is string sz && double.TryParse(sz, out var hp)) ? hp / 2 : 11;
            foreach (var section in doc.Sections)
            {
                var sp = section.Props;
                var ps = sp.GetFirstChild<W.PageSize>(); var pm = sp.GetFirstChild<W.PageMargin>();
                double pw = (ps?.Width?.Value ?? 11906) / 20.0, ph = (ps?.Height?.Value ?? 16838) / 20.0;
                double top = Math.Abs(pm?.Top?.Value ?? 1440) / 20.0, bottom = ph - Math.Abs(pm?.Bottom?.Value ?? 1440) / 20.0;
                double left = (pm?.Left?.Value ?? 1440) / 20.0, right = pw - (pm?.Right?.Value ?? 1440) / 20.0;
                // The default header and footer, laid out once and copied onto each page of the section.
                var hdr = new LaidPage { Width = pw, Height = ph }; var ftr = new LaidPage { Width = pw, Height = ph };
                // Only the default header and footer are used on every page, unlike
                // GemBox.Document, which also uses a section's first-page and even-page headers
                // and footers when the section asks for them.
                var hr = sp.Elements<W.HeaderReference>().FirstOrDefault(r => r.Type == null || r.Type.Value == W.HeaderFooterValues.Default);
                var fr = sp.Elements<W.FooterReference>().FirstOrDefault(r => r.Type == null || r.Type.Value == W.HeaderFooterValues.Default);
                if (hr != null && doc.Main.GetPartById(hr.Id) is HeaderPart hpart)
                    Flow(new List<LaidPage> { hdr }, hpart, hpart.Header.Descendants<W.Paragraph>(), (pm?.Header?.Value ?? 708) / 20.0, top, double.MaxValue, left, right, defSize, measure);
                if (fr != null && doc.Main.GetPartById(fr.Id) is FooterPart fpart)
                {
                    double fy = ph - (pm?.Footer?.Value ?? 708) / 20.0;
                    var f = new List<LaidPage> { new LaidPage() };
                    Flow(f, fpart, fpart.Footer.Descendants<W.Paragraph>(), 0, 0, double.MaxValue, left, right, defSize, measure);
                    double fh = f[0].Items.Count == 0 ? 0 : f[0].Items.Max(i => i.Y + i.H);
                    foreach (var i in f[0].Items) { i.Y += fy - fh; ftr.Items.Add(i); }
                }
                var mine = new List<LaidPage> { new LaidPage { Width = pw, Height = ph } };
                // Tables and other containers are flattened to their paragraphs in document order,
                // so table cells are stacked one under another with no borders, unlike
                // GemBox.Document, which lays tables out as grids.
                var paras = section.Children().SelectMany(e => e is W.Paragraph p ? new[] { p } : e.Descendants<W.Paragraph>());
                Flow(mine, doc.Main, paras, top, top, bottom, left, right, defSize, measure);
                foreach (var pg in mine) { pg.Items.InsertRange(0, hdr.Items.Concat(ftr.Items)); pages.Add(pg); }
            }
            if (pages.Count == 0) pages.Add(new LaidPage { Width = 595.3, Height = 841.9 });
            return pages;
        }

        /// <summary>Lays paragraphs from y downwards, starting a new page (at top) when a line passes bottom.</summary>
        static void Flow(List<LaidPage> pages, OpenXmlPart part, IEnumerable<W.Paragraph> paras, double y, double top, double bottom,
                         double left, double right, double defSize, Func<string, double, double> measure)
        {
            double width = right - left;
            foreach (var p in paras)
            {
                var runs = p.Descendants<W.Run>().Where(r => r.Ancestors<W.Paragraph>().First() == p).ToList();
                // The first run that names a size sets the size for the whole paragraph, unlike
                // GemBox.Document, which draws each run at its own size.
                double size = runs.Select(r => r.RunProperties?.FontSize?.Val?.Value).Where(v => v != null).Select(v => double.TryParse(v, out var h) ? h / 2 : defSize).FirstOrDefault();
                if (size <= 0) size = defSize;
                double lh = size * 1.25;
                var jc = p.ParagraphProperties?.Justification?.Val;
                bool rtl = p.ParagraphProperties?.BiDi != null && (p.ParagraphProperties.BiDi.Val == null || p.ParagraphProperties.BiDi.Val.Value);
                // Word mirrors left and right in a right-to-left paragraph.
                int align = jc == null ? (rtl ? 2 : 0) : jc.Value == W.JustificationValues.Center ? 1
                    : (jc.Value == W.JustificationValues.Right || jc.Value == W.JustificationValues.End) ^ rtl ? 2 : 0;
                string line = "";
                void NewPageIfNeeded(double h) { if (y + h > bottom && y > top) { pages.Add(new LaidPage { Width = pages[0].Width, Height = pages[0].Height }); y = top; } }
                void EndLine()
                {
                    NewPageIfNeeded(lh);
                    string t = line.TrimEnd();
                    double w = t.Length == 0 ? 0 : measure(t, size);
                    if (t.Length > 0) pages.Last().Items.Add(new PageItem { Text = t, FontSize = size, W = w, H = lh, Y = y, X = align == 0 ? left : align == 1 ? left + (width - w) / 2 : right - w });
                    y += lh; line = "";
                }
                foreach (var e in runs.SelectMany(r => r.Elements()))
                {
                    if (e is W.Text t)
                        foreach (var word in System.Text.RegularExpressions.Regex.Split(t.Text, @"(?<=\s)"))
                        {
                            if (line.Length > 0 && measure((line + word).TrimEnd(), size) > width) EndLine();
                            line += word;
                        }
                    else if (e is W.TabChar) line += "    ";
                    else if (e is W.Break br)
                    {
                        EndLine();
                        if (br.Type?.Value == W.BreakValues.Page) { pages.Add(new LaidPage { Width = pages[0].Width, Height = pages[0].Height }); y = top; }
                    }
                    else if (e is W.Drawing d && d.Descendants<A.Blip>().FirstOrDefault()?.Embed?.Value is string rid && part.GetPartById(rid) is ImagePart ip)
                    {
                        if (line.Length > 0) EndLine();
                        var ext = d.Descendants<DW.Extent>().FirstOrDefault();
                        double w = (ext?.Cx?.Value ?? 0) / 12700.0, h = (ext?.Cy?.Value ?? 0) / 12700.0;
                        double k = Math.Min(1, Math.Min(width / Math.Max(w, 1), (bottom == double.MaxValue ? h : bottom - top) / Math.Max(h, 1)));
                        w *= k; h *= k;
                        NewPageIfNeeded(h);
                        byte[] data;
                        using (var s = ip.GetStream()) { var ms = new MemoryStream(); s.CopyTo(ms); data = ms.ToArray(); }
                        pages.Last().Items.Add(new PageItem { Image = data, W = w, H = h, Y = y, X = align == 0 ? left : align == 1 ? left + (width - w) / 2 : right - w });
                        y += h;
                    }
                }
                EndLine();
            }
        }

        sealed class FontResolver : IFontResolver
        {
            internal static readonly object Lock = new object();
            internal static readonly string File = FindFont();
            static string FindFont()
            {
                var dirs = new[] { Environment.GetFolderPath(Environment.SpecialFolder.Fonts), "/usr/share/fonts", "/usr/local/share/fonts", "/Library/Fonts" }
                    .Where(d => d.Length > 0 && Directory.Exists(d)).ToList();
                var files = dirs.SelectMany(d => Directory.EnumerateFiles(d, "*.ttf", SearchOption.AllDirectories)).ToList();
                return new[] { "tahoma.ttf", "arial.ttf", "DejaVuSans.ttf", "LiberationSans-Regular.ttf", "NotoSans-Regular.ttf" }
                    .Select(n => files.FirstOrDefault(f => string.Equals(Path.GetFileName(f), n, StringComparison.OrdinalIgnoreCase)))
                    .FirstOrDefault(f => f != null) ?? files.FirstOrDefault();
            }
            /// <summary>
            /// Bold and italic are ignored and every family maps to one font file, so PDF text is
            /// always one regular face, unlike GemBox.Document, which embeds the fonts the document
            /// uses.
            /// </summary>
            public FontResolverInfo ResolveTypeface(string familyName, bool isBold, bool isItalic) => new FontResolverInfo("StandIn");
            public byte[] GetFont(string faceName) => System.IO.File.ReadAllBytes(File);
        }

        internal static void SavePdf(DocumentModel doc, Stream stream)
        {
            lock (FontResolver.Lock) if (GlobalFontSettings.FontResolver == null && FontResolver.File != null) GlobalFontSettings.FontResolver = new FontResolver();
            bool canWrite = GlobalFontSettings.FontResolver != null;
            var fonts = new Dictionary<double, XFont>();
            XFont Font(double size) => fonts.TryGetValue(size, out var f) ? f : fonts[size] = new XFont("Arial", size, XFontStyle.Regular, new XPdfFontOptions(PdfFontEncoding.Unicode));
            var pdf = new PdfDocument();
            List<LaidPage> laid;
            using (var mg = XGraphics.CreateMeasureContext(new XSize(2000, 2000), XGraphicsUnit.Point, XPageDirection.Downwards))
                laid = Layout(doc, canWrite ? (s, size) => mg.MeasureString(s, Font(size)).Width : (Func<string, double, double>)((s, size) => s.Length * size / 2));
            foreach (var lp in laid)
            {
                var page = pdf.AddPage();
                page.Width = XUnit.FromPoint(lp.Width); page.Height = XUnit.FromPoint(lp.Height);
                using (var g = XGraphics.FromPdfPage(page))
                    foreach (var it in lp.Items)
                        if (it.Image != null) using (var img = PdfImage(it.Image)) g.DrawImage(img, it.X, it.Y, it.W, it.H);
                        else if (canWrite) g.DrawString(it.Text, Font(it.FontSize), XBrushes.Black, new XRect(it.X, it.Y, it.W + 1, it.H), XStringFormats.TopLeft);
            }
            pdf.Save(stream, false);
        }

        /// <summary>PDFsharp reads JPEG and PNG itself; other formats go through System.Drawing to PNG first.</summary>
        static XImage PdfImage(byte[] data)
        {
            if ((data[0] == 0xFF && data[1] == 0xD8) || data[0] == 0x89) return XImage.FromStream(new MemoryStream(data));
            var ms = new MemoryStream();
            using (var img = Image.FromStream(new MemoryStream(data))) img.Save(ms, ImageFormat.Png);
            ms.Position = 0;
            return XImage.FromStream(ms);
        }

        internal static void SaveImages(DocumentModel doc, Stream stream, ImageSaveOptions o)
        {
            const double dpi = 96;
            var laid = Layout(doc, GdiMeasure());
            int first = Math.Max(0, Math.Min(o.PageNumber, laid.Count - 1));
            int count = o.Format != ImageSaveFormat.Tiff ? 1 : o.PageCount < 0 ? laid.Count - first : Math.Max(1, Math.Min(o.PageCount, laid.Count - first));
            var bitmaps = laid.Skip(first).Take(count).Select(lp =>
            {
                var bmp = new Bitmap((int)Math.Ceiling(lp.Width * dpi / 72), (int)Math.Ceiling(lp.Height * dpi / 72), PixelFormat.Format24bppRgb);
                bmp.SetResolution((float)dpi, (float)dpi);
                using (var g = Graphics.FromImage(bmp))
                {
                    g.Clear(System.Drawing.Color.White);
                    float k = (float)(dpi / 72);
                    foreach (var it in lp.Items)
                        if (it.Image != null) using (var img = Image.FromStream(new MemoryStream(it.Image))) g.DrawImage(img, (float)it.X * k, (float)it.Y * k, (float)it.W * k, (float)it.H * k);
                        else using (var f = GdiFont(it.FontSize, dpi)) g.DrawString(it.Text, f, Brushes.Black, (float)it.X * k, (float)it.Y * k, StringFormat.GenericTypographic);
                }
                return bmp;
            }).ToList();
            try
            {
                if (o.Format == ImageSaveFormat.Tiff) { WriteTiff(bitmaps, stream, dpi); return; }
                bitmaps[0].Save(stream, o.Format == ImageSaveFormat.Jpeg ? ImageFormat.Jpeg : o.Format == ImageSaveFormat.Bmp ? ImageFormat.Bmp : ImageFormat.Png);
            }
            finally { bitmaps.ForEach(b => b.Dispose()); }
        }
        /// <summary>
        /// A multi-page RGB TIFF, each row PackBits-compressed; written here because libgdiplus (Mono) cannot
        /// add frames to a TIFF.
        /// </summary>
        static void WriteTiff(List<Bitmap> pages, Stream output, double dpi)
        {
            var o = new BinaryWriter(new MemoryStream());
            o.Write(new byte[] { 0x49, 0x49, 42, 0 }); o.Write(0);
            long link = 4;   // where the offset of the next IFD goes
            foreach (var bmp in pages)
            {
                int w = bmp.Width, h = bmp.Height;
                var data = new MemoryStream();
                var bd = bmp.LockBits(new Rectangle(0, 0, w, h), ImageLockMode.ReadOnly, PixelFormat.Format24bppRgb);
                var row = new byte[w * 3];
                for (int y = 0; y < h; y++)
                {
                    System.Runtime.InteropServices.Marshal.Copy(bd.Scan0 + y * bd.Stride, row, 0, row.Length);
                    for (int x = 0; x < row.Length; x += 3) { byte t = row[x]; row[x] = row[x + 2]; row[x + 2] = t; }   // BGR to RGB
                    for (int i = 0; i < row.Length;)
                    {
                        int run = 1;
                        while (i + run < row.Length && run < 128 && row[i + run] == row[i]) run++;
                        if (run > 1) { data.WriteByte((byte)(1 - run)); data.WriteByte(row[i]); i += run; continue; }
                        int lit = 1;
                        while (i + lit < row.Length && lit < 128 && (i + lit + 1 >= row.Length || row[i + lit] != row[i + lit + 1])) lit++;
                        data.WriteByte((byte)(lit - 1)); data.Write(row, i, lit); i += lit;
                    }
                }
                bmp.UnlockBits(bd);
                long pixels = o.BaseStream.Position; o.Write(data.ToArray());
                long extra = o.BaseStream.Position;   // bits per sample, then the two resolutions
                o.Write((short)8); o.Write((short)8); o.Write((short)8);
                o.Write((int)dpi); o.Write(1); o.Write((int)dpi); o.Write(1);
                if (o.BaseStream.Position % 2 == 1) o.Write((byte)0);
                long ifd = o.BaseStream.Position;
                o.Seek((int)link, SeekOrigin.Begin); o.Write((int)ifd); o.Seek((int)ifd, SeekOrigin.Begin);
                var tags = new (short tag, short type, int count, long value)[] {
                    (256, 4, 1, w), (257, 4, 1, h), (258, 3, 3, extra), (259, 3, 1, 32773), (262, 3, 1, 2), (273, 4, 1, pixels),
                    (277, 3, 1, 3), (278, 4, 1, h), (279, 4, 1, data.Length), (282, 5, 1, extra + 6), (283, 5, 1, extra + 14), (296, 3, 1, 2) };
                o.Write((short)tags.Length);
                foreach (var t in tags) { o.Write(t.tag); o.Write(t.type); o.Write(t.count); if (t.type == 3 && t.count == 1) { o.Write((short)t.value); o.Write((short)0); } else o.Write((int)t.value); }
                link = o.BaseStream.Position; o.Write(0);
            }
            ((MemoryStream)o.BaseStream).WriteTo(output);
        }
    }
}
