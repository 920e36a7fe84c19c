using System.Collections.Generic;
using System.IO;
using Ionic.Zip;

namespace Automation
{
    /// <summary>
    /// The scanned pages of a letter are stored as one zip of images ("zipjpgs").
    /// </summary>
    public static class Zip
    {
        /// <summary>The pages as one zip, entries 0.jpg, 1.jpg, ... in order.</summary>
        public static byte[] CreateZip(List<byte[]> pages)
        {
            using (ZipFile zip = new ZipFile())
            using (MemoryStream output = new MemoryStream())
            {
                for (int i = 0; i < pages.Count; i++) zip.AddEntry(i + ".jpg", pages[i]);
                zip.Save(output);
                return output.ToArray();
            }
        }

        /// <summary>Each entry of the zip, in order, as its own stream.</summary>
        public static List<MemoryStream> ReadZip(MemoryStream zipStream)
        {
            List<MemoryStream> entries = new List<MemoryStream>();
            zipStream.Position = 0;
            using (ZipFile zip = ZipFile.Read(zipStream))
            {
                foreach (ZipEntry entry in zip)
                {
                    MemoryStream ms = new MemoryStream();
                    entry.Extract(ms);
                    ms.Position = 0;
                    entries.Add(ms);
                }
            }
            return entries;
        }
    }
}
