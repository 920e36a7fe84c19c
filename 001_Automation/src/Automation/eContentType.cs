/*
 * Lists content kinds; the capitalized members are aliases that share the lowercase members'
 * values, so Image equals tiff.
 */
namespace Automation
{
    public enum eContentType
    {
        jpeg,

        tiff,

        gif,

        png,

        msword,

        pdf,

        text,
        Jpeg = jpeg,
        Tif = tiff,
        /// <summary>A letter's page image (TIFF).</summary>
        Image = tiff,
        Png = png,
        Word = msword,
        Pdf = pdf,
        Txt = text
    }
}
