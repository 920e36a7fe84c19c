/*
 * Fills letter templates and builds image documents with GemBox.Document, and adjusts DOCX
 * settings with the Open XML SDK. CreateDocXReplacedFile_OpenXML loads the template bytes from an
 * Output record and replaces its @ placeholders with the registration number, date, recipients, CC
 * list and a text or picture signature. CreatePdfFromInputImages_OpenXML reuses that path, forcing
 * the picture signature, and re-saves the result as PDF. The image builders turn one image, or the
 * streams returned by Zip.ReadZip, into a document with one section per image and record the
 * output size on the record. DocxIsValid reports its outcome through the shared
 * UserSession.MatnError as well as its return value.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Automation;
using DocumentFormat.OpenXml;
using DocumentFormat.OpenXml.Packaging;
using DocumentFormat.OpenXml.Wordprocessing;
using GemBox.Document;
using Paragraph = GemBox.Document.Paragraph;
using Color = GemBox.Document.Color;
using Size = GemBox.Document.Size;

public static class OpenXmlGemBox
{
    /// <summary>
    /// Works on a loaded GemBox model of outp.OutMatn.matn and returns freshly saved DOCX bytes, so
    /// the input array is not changed.
    /// </summary>
    public static byte[] CreateDocXReplacedFile_OpenXML(Output outp)
    {
        byte[] docx = outp.OutMatn.matn;
        // Signer title and the line under it, joined by a newline; used only when the signature is
        // printed as text.
        string emza = outp.JKarbar_Signer.EmzaTitle + Environment.NewLine + outp.JKarbar_Signer.ZirEmza;
        string zarib = outp.SHOM_SABT.Trim();
        // With DepartmentCode "12" and SHOM_SABT "345", zarib becomes "12/345"; with an empty code
        // it stays "345".
        if (outp.DepartmentCode.Trim() != string.Empty) zarib = outp.DepartmentCode.Trim() + "/" + zarib;
        using (MemoryStream docxstream = new MemoryStream(docx))
        {
            var document = GemBox.Document.DocumentModel.Load(docxstream);

            try
            {
                // When DocDateDirection is 0, the slash-separated parts of the number and the date
                // are written in reverse order; any other value keeps them as stored.
                if (GlVariables.DocDateDirection == 0)
                {


                    string[] zaribParts = GlUtils.Num2Farsi(zarib.Trim()).Split('/');
                    // With "12/345" the parts give "345/12". Without a department code there is
                    // only one part, so index 1 throws and the catch writes the number unreversed.
                    try
                    {
                        // A negative SHOM_SABT gets the " موقت" suffix after the number; zero or
                        // more gets none.
                        if (GlUtils.Cnv2Int(outp.SHOM_SABT) >= 0) document.Content.Replace("@Shomare", zaribParts[1] + "/" + zaribParts[0]);
                        else document.Content.Replace("@Shomare", zaribParts[1] + "/" + zaribParts[0] + " موقت");
                    }
                    catch (Exception)
                    {
                        if (GlUtils.Cnv2Int(outp.SHOM_SABT) >= 0) document.Content.Replace("@Shomare", GlUtils.Num2Farsi(zarib));
                        else document.Content.Replace("@Shomare", GlUtils.Num2Farsi(zarib) + " موقت");
                    }
                    // The date needs at least three slash parts, so "a/b/c" becomes "c/b/a". Fewer
                    // parts throw into the outer catch, which leaves @Tarikh unreplaced.
                    string[] date = GlUtils.Num2Farsi(outp.SABT_DATE.Trim()).Split('/');
                    if (GlVariables.HourInLetter)
                    {
                        document.Content.Replace("@Tarikh", date[2] + "/" + date[1] + "/" + date[0] + " - " + GlUtils.Num2Farsi(outp.SABT_TIME));
                    }
                    else
                    {
                        document.Content.Replace("@Tarikh", date[2] + "/" + date[1] + "/" + date[0]);
                    }
                }
                else
                {
                    if (GlUtils.Cnv2Int(outp.SHOM_SABT) >= 0) document.Content.Replace("@Shomare", GlUtils.Num2Farsi(zarib));
                    else document.Content.Replace("@Shomare", GlUtils.Num2Farsi(zarib) + " موقت");
                    if (GlVariables.HourInLetter) document.Content.Replace("@Tarikh", GlUtils.Num2Farsi(outp.SABT_DATE.Trim()) + " - " + GlUtils.Num2Farsi(outp.SABT_TIME));
                    else document.Content.Replace("@Tarikh", GlUtils.Num2Farsi(outp.SABT_DATE.Trim()));
                }
            }
            catch
            {
            }
            // @Onvan and @MatnS are always cleared, so the template text stays as the body.
            document.Content.Replace("@Onvan", string.Empty);
            document.Content.Replace("@MatnS", string.Empty);
            // When AtPayShom is set, a new line with the عطفی label and that number is added at
            // @MatnE.
            document.Content.Replace("@MatnE", outp.AtPayShom != string.Empty ? Environment.NewLine + " عطفی" + GlUtils.Num2Farsi(outp.AtPayShom) : string.Empty);
            document.Content.Replace("@Girande", outp.Girande_all);
            // The CC heading is written only when there are CC recipients; otherwise the
            // placeholder is removed.
            document.Content.Replace("@Roonevesht", outp.GirandeRoo_all != string.Empty ? "رونوشت:" + Environment.NewLine + outp.GirandeRoo_all : string.Empty);
            document.Content.Replace("@usercode", GlUtils.Num2Farsi(UserInfo.Code.ToString()));
            // The people who acted are appended after the body, under their heading, as the OpenXml
            // version does.
            if (outp.AllParafkonandeToPrint != string.Empty)
            {
                var parafkonandeha = new GemBox.Document.Paragraph(document);
                parafkonandeha.ParagraphFormat.Alignment = GemBox.Document.HorizontalAlignment.Right;
                parafkonandeha.Inlines.Add(new GemBox.Document.Run(document, "اقدام کننده ها:" + Environment.NewLine + outp.AllParafkonandeToPrint));
                // Added to the last section, so the list follows whatever the template ends with.
                document.Sections.Last().Blocks.Add(parafkonandeha);
            }
            if (!outp.PrintWithEmzaImage)
            {
                document.Content.Replace("@Emza", emza);

                MemoryStream stream = new MemoryStream();
                document.Save(stream, GemBox.Document.SaveOptions.DocxDefault);
                byte[] byteArray = stream.ToArray();


                // ToArray has already copied the bytes, so disposing the stream does not affect
                // the returned array.
                stream.Position = 0;
                stream.Dispose();

                return byteArray;
            }
            else
            {
                // First() throws if the template has no @Emza. Only the first occurrence becomes
                // the picture, and any later ones stay as text.
                var p = document.Content.Find("@Emza").First();
                MemoryStream picturestream = new MemoryStream(outp.JKarbar_Signer.EmzaImg);
                var picture = new GemBox.Document.Picture(document, picturestream);
                // Replaces the found range with the picture built from the signer's image bytes.
                p.Set(picture.Content);

                MemoryStream stream = new MemoryStream();
                document.Save(stream, GemBox.Document.SaveOptions.DocxDefault);
                byte[] byteArray = stream.ToArray();

                // The picture stream is disposed only after Save, once the document has been
                // written out.
                picturestream.Position = 0;
                picturestream.Dispose();

                return byteArray;
            }
        }
    }

    /// <summary>
    /// Returns false at the first paragraph that fails either check, and true when every paragraph
    /// passes, including a header or footer with no paragraphs.
    /// </summary>
    private static bool ValidateHeaderFooterContent(HeaderFooter headerFooter)
    {
        foreach (Paragraph paragraph in headerFooter.GetChildElements(true, ElementType.Paragraph))
        {
            // Check that the content of headers and footers has only header and footer styles.
            if (paragraph.ParagraphFormat.Style.Name != "Header" && paragraph.ParagraphFormat.Style.Name != "Footer")
            {
                return false;
            }

            // Reject overly long header and footer paragraphs.
            if (paragraph.Content.ToString().Length > 500)
            {
                return false;
            }
        }

        return true;
    }
    /// <summary>
    /// Raises the document's compatibility mode to 15. A document without a settings part comes
    /// back re-saved but otherwise unchanged.
    /// </summary>
    public static byte[] ConvertToModernDocx(byte[] docBytes)
    {
        using MemoryStream memoryStream = new();
        // Copying into an empty MemoryStream gives an expandable stream; a stream built directly
        // on the array could not grow when the edited package is saved.
        memoryStream.Write(docBytes, 0, docBytes.Length);
        memoryStream.Position = 0;

        using WordprocessingDocument wordDoc = WordprocessingDocument.Open(memoryStream, true);
        MainDocumentPart mainPart = wordDoc.MainDocumentPart;
        DocumentSettingsPart settingsPart = mainPart.DocumentSettingsPart;

        if (settingsPart is not null)
        {
            Settings settings = settingsPart.Settings;

            // Clear existing compatibility settings
            Compatibility compat = settingsPart.Settings.Descendants<Compatibility>().FirstOrDefault();
            // Only the first Compatibility element found is removed before the new one is
            // appended.
            if (compat is not null)
            {
                compat.Remove();
            }

            // Add modern compatibility mode: Word 2013+ (Mode 15)
            settings.Append(new Compatibility(
                new CompatibilitySetting
                {
                    Name = CompatSettingNameValues.CompatibilityMode,
                    Val = "15", // Word 2013+
                    Uri = "http://schemas.microsoft.com/office/word"
                }
            ));

            settings.Save();
        }

        // Close writes the edited package into memoryStream; reading the bytes before this would
        // return the unedited content.
        wordDoc.Close();
        memoryStream.Seek(0, SeekOrigin.Begin);
        return memoryStream.ToArray();
    }
    /// <summary>
    /// GetChildElements with true also reaches nested paragraphs, such as those inside tables, so
    /// every paragraph in every section gets the colour.
    /// </summary>
    public static void SetSectionBackgroundColor(DocumentModel document, Color color)
    {
        // Iterate over each section in the document.
        foreach (var section in document.Sections)
        {
            // Iterate over each paragraph in the section.
            foreach (var paragraph in section.GetChildElements(true, ElementType.Paragraph).Cast<GemBox.Document.Paragraph>())
            {
                // Set the background color of the paragraph.
                paragraph.ParagraphFormat.BackgroundColor = color;
            }
        }
    }

    /// <summary>
    /// Images become pages in a new document, one section per image. A TextShape other than Image
    /// or ZipJpgs gives a document with no added sections.
    /// </summary>
    public static byte[] CreateOutputDocFromImages_OpenXML(Output outp)
    {
        List<MemoryStream> imageStreams = new List<MemoryStream>();
        if (outp.OutMatn.TextShape == eMatnType.Image)
            imageStreams.Add(new MemoryStream(outp.OutMatn.matn));
        else if (outp.OutMatn.TextShape == eMatnType.ZipJpgs)
            imageStreams = Zip.ReadZip(new MemoryStream(outp.OutMatn.matn));

        var document = new GemBox.Document.DocumentModel();

        foreach (var imageStream in imageStreams)
        {
            // Rewinds each stream so the picture is read from its first byte.
            imageStream.Position = 0;
            // Create a Picture element and add it to a new document section.
            var picture = new GemBox.Document.Picture(document, imageStream);            
            // The width and height numbers read in the model's default unit are set again as pixel
            // values, so the picture is rescaled by the ratio between the two units.
            picture.Layout.Size = new Size(picture.Layout.Size.Width, picture.Layout.Size.Height, LengthUnit.Pixel);
            var section = new GemBox.Document.Section(document);
            document.Sections.Add(section);
            var paragraph = new Paragraph(document);
            section.Blocks.Add(paragraph);
            paragraph.Inlines.Add(picture);
        }

        MemoryStream stream = new MemoryStream();
        document.Save(stream, new GemBox.Document.DocxSaveOptions());
        stream.Position = 0;
        byte[] byteArray = stream.ToArray();
        // UnCompressedImgSize ends up holding the size of the generated DOCX, not of the source
        // images.
        outp.OutMatn.UnCompressedImgSize = byteArray.Length;
        return byteArray;
    }
    /// <summary>
    /// An empty DakheliOutPutShomSabt means the input's own image bytes are used; otherwise the
    /// linked output's images are converted instead.
    /// </summary>
    public static byte[] CreateDocxFromInputImages_OpenXML(Input inp)
    {
        if (inp.DakheliOutPutShomSabt == string.Empty)
        {
            List<MemoryStream> imageStreams = new List<MemoryStream>();
            // Set to the raw image length first and overwritten with the DOCX length on success,
            // so the raw length remains if the build throws.
            inp.InpMath.UnCompressedImgSize = inp.InpMath.Img.Length;
            // The file name "zipjpgs" marks the bytes as an archive to split into several images.
            if (inp.InpMath.FileName != "zipjpgs")
                imageStreams.Add(new MemoryStream(inp.InpMath.Img));
            else
                imageStreams = Zip.ReadZip(new MemoryStream(inp.InpMath.Img));

            var document = new GemBox.Document.DocumentModel();

            foreach (var imageStream in imageStreams)
            {
                imageStream.Position = 0;
                // Create a Picture element and add it to a new document section.
                var picture = new GemBox.Document.Picture(document, imageStream);
                picture.Layout.Size = new Size(picture.Layout.Size.Width, picture.Layout.Size.Height, LengthUnit.Pixel);
                var section = new GemBox.Document.Section(document);
                document.Sections.Add(section);
                var paragraph = new Paragraph(document);
                section.Blocks.Add(paragraph);
                paragraph.Inlines.Add(picture);
            }
            MemoryStream stream = new MemoryStream();
            document.Save(stream, new DocxSaveOptions());
            stream.Position = 0;
            byte[] byteArray = stream.ToArray();
            inp.InpMath.UnCompressedImgSize = byteArray.Length;
            return byteArray;
        }
        else
        {
            return CreateOutputDocFromImages_OpenXML(inp.Outp);
        }
    }

    /// <summary>
    /// Input images go straight to Cnv.CreatePdfFromImages; a linked output is filled as a letter
    /// and rendered to PDF.
    /// </summary>
    public static byte[] CreatePdfFromInputImages_OpenXML(Input inp)
    {
        if (inp.DakheliOutPutShomSabt == string.Empty)
        {
            List<MemoryStream> imageStreams = new List<MemoryStream>();
            inp.InpMath.UnCompressedImgSize = inp.InpMath.Img.Length;
            if (inp.InpMath.FileName != "zipjpgs")
                imageStreams.Add(new MemoryStream(inp.InpMath.Img));
            else
                imageStreams = Zip.ReadZip(new MemoryStream(inp.InpMath.Img));
            return Cnv.CreatePdfFromImages(imageStreams);
        }
        else
        {
            // This flag stays set on inp.Outp after the call, so later uses of that Output also
            // print the signature as a picture.
            inp.Outp.PrintWithEmzaImage = true;
            var docreplaced = OpenXmlGemBox.CreateDocXReplacedFile_OpenXML(inp.Outp);
            var document = GemBox.Document.DocumentModel.Load(new MemoryStream(docreplaced), GemBox.Document.LoadOptions.DocxDefault);
            using (MemoryStream stream = new MemoryStream())
            {
                document.Save(stream, GemBox.Document.SaveOptions.PdfDefault);
                byte[] byteArray = stream.ToArray();
                return byteArray;
            }
        }
    }
    public static string DocxIsValid(byte[] byteArray, eMatnType tp)
    {
        string res= string.Empty;
        if (byteArray == null || byteArray.Length < 10) res = @"outout doc file is null or less than 10 bytes";
        if (tp==eMatnType.Doc && byteArray != null)
        {
            MemoryStream dstream = new MemoryStream(byteArray);
            var document = GemBox.Document.DocumentModel.Load(dstream);

            if (!document.Content.ToString().Contains("@Shomare")) res = @"output doc file without @Shomare or @...";
        }
        // Shared session state is updated on every call: an error text on failure and null on
        // success.
        if (res != string.Empty) UserSession.MatnError = "Output doc content failed";
        else UserSession.MatnError = null;
        return res;
    }

}
