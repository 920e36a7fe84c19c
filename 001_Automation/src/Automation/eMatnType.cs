namespace Automation
{
    /// <summary>
    /// Numbering starts at 1, so Image is 2 and ZipJpgs is 3.
    /// </summary>
    public enum eMatnType
    {
        Doc = 1,
        /// <summary>A text document, as Doc.</summary>
        Matn = Doc,
        /// <summary>A Word document, as Doc.</summary>
        Word = Doc,
        /// <summary>A text typed in the editor, stored as Doc.</summary>
        HTM = Doc,
        /// <summary>A .docx, as Doc.</summary>
        Docx = Doc,
        /// <summary>A text document, as Doc.</summary>
        Text = Doc,
        Image,
        ZipJpgs

    }
}
