/*
 * Checks three library helpers through round trips: Cryptographer restores strings, bytes and line
 * files only with the key they were encrypted with, OpenXml fills placeholders in a .docx and
 * appends signers, and ImageUtil turns a JPEG into a TIFF and back. Template and Text build a
 * .docx in memory and read its text back, so each OpenXml test starts from the same document and
 * checks only the replaced text.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using DocumentFormat.OpenXml.Packaging;
using W = DocumentFormat.OpenXml.Wordprocessing;
using Xunit;

namespace Automation.Tests
{
    public class CryptographerTests
    {
        [Fact]
        public void PasswordsRoundTripOnlyWithTheirKey()
        {
            string cipher = Cryptographer.Encrypt("100", "315");
            Assert.NotEqual("100", cipher);
            // Encrypting the same text with the same key gives the same cipher twice, so ciphers
            // can be compared as stored values.
            Assert.Equal(cipher, Cryptographer.Encrypt("100", "315"));
            Assert.Equal("100", Cryptographer.Decrypt(cipher, "315"));
            // A wrong key has to throw, not return other text.
            Assert.ThrowsAny<Exception>(() => Cryptographer.Decrypt(cipher, "316"));
        }

        [Fact]
        public void BytesAndLineFilesRoundTrip()
        {
            byte[] data = { 0, 1, 2, 250, 255 };
            Assert.Equal(data, Cryptographer.Decrypt(Cryptographer.Encrypt(data, "k"), "k"));
            string file = Path.GetTempFileName();
            // The Persian line checks that non-ASCII text survives the file round trip.
            Cryptographer.Encrypt(new[] { "first", "دوم" }, file, "k");
            string[] lines = null;
            Cryptographer.Decrypt(file, ref lines, "k");
            // Empty entries are dropped before comparing, so only the two written lines are
            // checked.
            Assert.Equal(new[] { "first", "دوم" }, lines.Where(l => l != "").ToArray());
        }
    }

    public class OpenXmlTests
    {
        internal static byte[] Template()
        {
            using (MemoryStream ms = new MemoryStream())
            {
                using (WordprocessingDocument doc = WordprocessingDocument.Create(ms, DocumentFormat.OpenXml.WordprocessingDocumentType.Document))
                {
                    MainDocumentPart main = doc.AddMainDocumentPart();
                    HeaderPart header = main.AddNewPart<HeaderPart>();
                    // The header holds "@Shomare" in a single run.
                    header.Header = new W.Header(new W.Paragraph(new W.Run(new W.Text("No: @Shomare"))));
                    // "@Girande" is split over two runs ("To: @Gir" and "ande"), so a replacement
                    // that searched run by run would miss it.
                    main.Document = new W.Document(new W.Body(
                        new W.Paragraph(new W.Run(new W.Text("To: @Gir")), new W.Run(new W.Text("ande"))),
                        new W.Paragraph(new W.Run(new W.Text("@Emza")))));
                }
                // The bytes are read only after the inner using has disposed the package, which is
                // when the SDK writes its parts into the stream.
                return ms.ToArray();
            }
        }

        internal static string Text(byte[] docx, bool header)
        {
            // InnerText joins the paragraphs with no separator, so the body reads "To: مدیر
            // کل@Emza" after the fill.
            using (WordprocessingDocument doc = WordprocessingDocument.Open(new MemoryStream(docx), false))
                return header ? doc.MainDocumentPart.HeaderParts.First().Header.InnerText : doc.MainDocumentPart.Document.Body.InnerText;
        }

        [Fact]
        public void FillsPlaceholdersInHeaderAndBodyEvenWhenSplitAcrossRuns()
        {
            byte[] doc = OpenXml.ReplaceStringInWordHeader_OpenXml(Template(), "@Shomare", "۱۲/۳۴");
            doc = OpenXml.ReplaceStringInWordBody_OpenXml(doc, "@Girande", "مدیر کل");
            Assert.Equal("No: ۱۲/۳۴", Text(doc, true));
            Assert.StartsWith("To: مدیر کل@Emza", Text(doc, false));
            Assert.True(OpenXml.SearchStringInWordDocument(doc, "@Emza"));
            // After the fill, the split placeholder must be gone from the document.
            Assert.False(OpenXml.SearchStringInWordDocument(doc, "@Girande"));
        }

        [Fact]
        public void AppendsTheSignersAfterTheBody()
        {
            byte[] doc = OpenXml.AppendParafkonandehaInWordBody_OpenXml(Template(), "علی - رضا");
            // The signers are appended after the label, as the last text of the body.
            Assert.EndsWith("اقدام کننده ها:علی - رضا", Text(doc, false));
        }
    }

    public class ImageUtilTests
    {
        static byte[] Jpeg(Color color)
        {
            using (Bitmap bmp = new Bitmap(40, 30))
            using (MemoryStream ms = new MemoryStream())
            {
                using (Graphics g = Graphics.FromImage(bmp)) g.Clear(color);
                bmp.Save(ms, ImageFormat.Jpeg);
                return ms.ToArray();
            }
        }

        [Fact]
        public void AJpegBecomesATiffAndBackAJpegStretchedToThePage()
        {
            // The page is 40 by 30 pixels, far smaller than the 1000-pixel width checked below.
            MemoryStream tiff = ImageUtil.CnvJpgtoSingleTiff(new List<byte[]> { Jpeg(Color.Blue) });
            string dir = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString());
            Directory.CreateDirectory(dir);
            // The TIFF bytes go in with a .tif path inside a fresh directory, and the paths of the
            // JPEG pages written come back.
            string[] pages = ImageUtil.CnvTiffToJpeg(tiff.ToArray(), Path.Combine(dir, "page.tif"));
            Assert.Single(pages);
            using (Bitmap second = new Bitmap(pages[0]))
            {
                Assert.Equal(1000, second.Width);
                // A point near the middle must still be strongly blue, which allows for JPEG loss.
                Assert.True(second.GetPixel(500, 375).B > 200);
            }
        }
    }
}
