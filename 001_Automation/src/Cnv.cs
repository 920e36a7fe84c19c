/*
 * Turns a list of image streams into a PDF with PdfSharp, one image per page, and turns a stream
 * back into a GDI+ Image. The two CreatePdfFromImages overloads build the same pages; they differ
 * only in returning the MemoryStream or a copy of its bytes.
 */
using System.Drawing;
using System.Collections.Generic;
using System.Web;   // for HttpPostedFile

using System.Web.UI.WebControls;    // for FileUpload
using PdfSharp.Pdf;
using PdfSharp.Drawing;
using System.IO;



public static class Cnv
{
    /// <summary>
    /// Image.FromStream needs ms to stay open for as long as the returned Image is in use.
    /// </summary>
    public static System.Drawing.Image byteArrayToImage(System.IO.MemoryStream ms)
    {
        return System.Drawing.Image.FromStream(ms);
    }

    // TmpFolderName == @"c:\temp\Automation\payam2\";
    public static System.IO.MemoryStream CreatePdfFromImages(List<System.IO.MemoryStream> msList, string TmpFolderName)
    {
        System.IO.MemoryStream stream = new MemoryStream();

        PdfSharp.Pdf.PdfDocument doc = new PdfSharp.Pdf.PdfDocument();
        doc.Pages.Add(new PdfPage());
        PdfSharp.Drawing.XGraphics xgraph = XGraphics.FromPdfPage(doc.Pages[0]);
        // msList must hold at least one stream, because index 0 is read before the loop; an empty
        // list throws.
        PdfSharp.Drawing.XImage img = PdfSharp.Drawing.XImage.FromStream(msList[0]);
        // Each image is scaled to 600 by 768 points from the top-left corner of its page, whatever
        // its own size or aspect ratio.
        xgraph.DrawImage(img, 0, 0, 600, 768);
        for (int i = 1; i < msList.Count; i++)
        {
            doc.Pages.Add(new PdfPage());
            // Page i was added on the line above, so for three streams pages 0, 1 and 2 each get
            // one image, in list order.
            xgraph = XGraphics.FromPdfPage(doc.Pages[i]);
            img = PdfSharp.Drawing.XImage.FromStream(msList[i]);
            xgraph.DrawImage(img, 0, 0, 600, 768);
        }
        doc.Save(stream);
        doc.Close();
        return stream;
    }


    /////////////////////////////////////////
    /// <summary>
    /// تبدیل لیست تصاویر به ایمیج به فرمت پی دی اف
    /// توسط این توابع تصویر به پی دی اف و سپس برای کوچک شدن در مایکروسافت ورد ساخته می شوند
    /// </summary>
    /// <param name="msList"></param>
    /// <returns></returns>
    public static byte[] CreatePdfFromImages(List<System.IO.MemoryStream> msList)
    {
        PdfSharp.Pdf.PdfDocument doc = new PdfSharp.Pdf.PdfDocument();
        doc.Pages.Add(new PdfPage());
        PdfSharp.Drawing.XGraphics xgraph = XGraphics.FromPdfPage(doc.Pages[0]);
        PdfSharp.Drawing.XImage img = PdfSharp.Drawing.XImage.FromStream(msList[0]);
        xgraph.DrawImage(img, 0, 0, 600, 768);
        for (int i = 1; i < msList.Count; i++)
        {
            doc.Pages.Add(new PdfPage());
            xgraph = XGraphics.FromPdfPage(doc.Pages[i]);
            img = PdfSharp.Drawing.XImage.FromStream(msList[i]);
            xgraph.DrawImage(img, 0, 0, 600, 768);
        }

        MemoryStream stream = new MemoryStream();
        doc.Save(stream);
        doc.Close();
         
        // ToArray copies the whole buffer, whatever the stream position is after Save.
        return stream.ToArray();
    }

}
