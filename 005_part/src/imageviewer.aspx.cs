/*
 * Builds one numbered, clickable label per byte array in the session list, each tagged with its
 * zero-based index as a GetImage.ashx query. It then stores that list in UserSession.tmpImageArray
 * and points the image at index 0.
 */
using System;
using System.Collections.Generic;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Drawing;

public partial class ImageViewer : System.Web.UI.Page
{
    protected void Page_Load(object sender, EventArgs e)
    {
        // The log entry is written only on the first request, not on postbacks.
        if (!IsPostBack)
            Automation.GlUtils.RegLog("", System.IO.Path.GetFileName(Request.Path), "", "", "", "", "");

        // No caching means each visit rebuilds the labels from the current session list.
        Response.Cache.SetCacheability(HttpCacheability.NoCache);

        hdnNewOpen.Value = string.Empty;
        hdnNewOpen.Value = "1";
        List<byte[]> tmpImgArr;
        tmpImgArr = UserSession.tmpObject as List<byte[]>;
        // The page expects UserSession.tmpObject to hold a list of byte arrays (the letter's pages).
        // If it is missing or of another type, tmpImgArr is null and this line throws.
        txtImageCount.Value = tmpImgArr.Count.ToString();
        for (int i = 0; i < tmpImgArr.Count; i++)
        {
            Label tempLabel = new Label();
            tempLabel.CssClass = "btnClass";
            tempLabel.ForeColor = System.Drawing.Color.Black;
            tempLabel.Font.Size = FontUnit.Point(9);
            tempLabel.Width = Unit.Pixel(38);
            // The first label is highlighted because Img starts on ID 0.
            if (i == 0)
                tempLabel.Style.Add("BACKGROUND-COLOR", "#ffff99");
            else
                tempLabel.Style.Add("BACKGROUND-COLOR", "white");
            // The shown number is one-based while IDs stay zero-based: i = 2 shows 3, with ID f_2
            // and tagName GetImage.ashx?ID=2.
            tempLabel.Text = Automation.GlUtils.Num2Farsi((i + 1).ToString());
            tempLabel.Style.Add("border", "thin solid #000000");
            tempLabel.Style.Add("margin-top", "4px");
            tempLabel.Attributes.Add("tagName", "GetImage.ashx?ID=" + i.ToString());
            tempLabel.ID = "f_" + i.ToString();
            tempLabel.Attributes.Add("onclick", "ShowImg(this.id)");
            tempLabel.ToolTip = "جهت نمايش تصوير، روي اين لينک کليک نماييد";
            divZamayem.Controls.Add(tempLabel);
        }
        // The same list reference is stored, not a copy.
        UserSession.tmpImageArray = tmpImgArr;

        Img.Src = "GetImage.ashx?ID=0";
    }
}
