/*
 * Builds TIFF files from JPEG page images and splits TIFFs back into JPEG page files, using
 * System.Drawing. A text label can be stamped on the first page. The TIFF writers use the first
 * page as the master image and save it with the MultiFrame flag. They append the other pages with
 * SaveAdd and FrameDimensionPage, then finish with a Flush flag; GDI+ needs this order to write a
 * multi-page file. The paint helpers draw text in a gray box at the top-left corner and re-encode
 * the result as JPEG, and getCodecForstring supplies the TIFF encoder.
 */
namespace Automation
{
    using System;
    using System.Collections.Generic;
    using System.Drawing;
    using System.Drawing.Imaging;
    using System.IO;

    public static class ImageUtil
    {
        /// <summary>
        /// fet list of files in format of JPEG and convert them to single tiff file
        /// </summary>
        /// <param name="files">list of files in jpg format</param>
        /// <param name="StrToAdd">in case must paint on first page it stting is not Empty</param>
        /// <returns>memory stream</returns>
        public static MemoryStream CnvJpgtoSingleTiff(List<byte[]> files, string StrToAdd = "")
        {
            MemoryStream ms = new MemoryStream();
            Image image = null;
            // Picks the encoder whose FormatDescription is exactly "TIFF"; see getCodecForstring
            // for the null case.
            ImageCodecInfo myImageCodecInfo = getCodecForstring("TIFF");
            // files[0] becomes the master frame, so an empty list throws from the List indexer.
            // GDI+ needs the source stream to stay open for the Image's lifetime, which is why it
            // is not wrapped in using.
            image = Image.FromStream(new MemoryStream(files[0]));

            // Any value other than the empty string, null included, takes the paint path.
            if (StrToAdd != string.Empty)
                image = PaintOnImage(image, StrToAdd);

            // A single page needs no save flag, so only the compression parameter is passed.
            if (files.Count == 1)
            {
                EncoderParameters myEncoderParameters = new EncoderParameters(1);
                Encoder myEncoder = Encoder.Compression;
                EncoderParameter myEncoderParameter = new EncoderParameter(myEncoder, (long)EncoderValue.CompressionCCITT4);
                myEncoderParameters.Param[0] = myEncoderParameter;

                image.Save(ms, myImageCodecInfo, myEncoderParameters);
            }
            else
            {
                Encoder myEncoder, myEncoder2;
                EncoderParameter myEncoderParameter, myEncoderParameter2;
                // Slot 0 holds compression and slot 1 holds the save flag; the loop and the flush
                // step below rely on these positions.
                EncoderParameters myEncoderParameters = new EncoderParameters(2);

                myEncoder = Encoder.SaveFlag;
                myEncoder2 = Encoder.Compression;

                // MultiFrame makes the first Save open a multi-frame TIFF that stays open for the
                // later SaveAdd calls.
                myEncoderParameter = new EncoderParameter(myEncoder, (long)EncoderValue.MultiFrame);
                myEncoderParameter2 = new EncoderParameter(myEncoder2, (long)EncoderValue.CompressionCCITT4);

                myEncoderParameters.Param[0] = myEncoderParameter2;
                myEncoderParameters.Param[1] = myEncoderParameter;

                /*Save the first page (frame). */
                image.Save(ms, myImageCodecInfo, myEncoderParameters);

                // Starts at 1 because files[0] is already written as the master frame.
                for (int i = 1; i < files.Count; i++)
                {
                    // FrameDimensionPage makes each appended image a new page of the open file.
                    myEncoderParameter = new EncoderParameter(myEncoder, (long)EncoderValue.FrameDimensionPage);
                    myEncoderParameter2 = new EncoderParameter(myEncoder2, (long)EncoderValue.CompressionCCITT4);

                    myEncoderParameters.Param[0] = myEncoderParameter2;
                    myEncoderParameters.Param[1] = myEncoderParameter;

                    // Each page image is disposed once its frame has been appended, so only the
                    // master stays in memory.
                    using (Image image2 = Image.FromStream(new MemoryStream(files[i])))
                    {
                        /* Save the next page (frame). */
                        image.SaveAdd(image2, myEncoderParameters);
                    }
                }

                // Flush closes the multi-frame file. It replaces the compression value in slot 0,
                // while slot 1 still holds the last FrameDimensionPage flag.
                myEncoderParameter = new EncoderParameter(myEncoder, (long)EncoderValue.Flush);
                myEncoderParameters.Param[0] = myEncoderParameter;
                image.SaveAdd(myEncoderParameters);
            }

            if (image != null)
            {
                image.Dispose();
                image = null;
            }

            return ms;
        }

        /// <summary>
        /// Does the same work as the stream overload but reads pages from paths and writes the TIFF
        /// to TiffFileName. Any existing file there is removed first.
        /// </summary>
        public static void CnvJpgtoSingleTiff(string[] fileNames, string TiffFileName, string StrToAdd = "")
        {
            if (File.Exists(TiffFileName))
                File.Delete(TiffFileName);

            System.Drawing.Image image = null;
            ImageCodecInfo myImageCodecInfo = getCodecForstring("TIFF");
            // Image.FromFile keeps the source file open until the image is disposed.
            image = System.Drawing.Image.FromFile(fileNames[0]);

            if (StrToAdd != string.Empty)
            {
                // The painted image is decoded from its own stream and does not depend on the
                // original, so the original can be disposed here.
                System.Drawing.Image painted = PaintOnImage(image, StrToAdd);
                image.Dispose();
                image = painted;
            }

            if (fileNames.Length == 1)
            {
                EncoderParameters myEncoderParameters = new EncoderParameters(1);
                Encoder myEncoder = Encoder.Compression;
                // The single-page file uses LZW compression, while the multi-page branch below
                // uses CCITT4.
                EncoderParameter myEncoderParameter = new EncoderParameter(myEncoder, (long)EncoderValue.CompressionLZW);
                myEncoderParameters.Param[0] = myEncoderParameter;

                image.Save(TiffFileName, myImageCodecInfo, myEncoderParameters);
            }
            else
            {
                Encoder myEncoder, myEncoder2;
                EncoderParameter myEncoderParameter, myEncoderParameter2;
                EncoderParameters myEncoderParameters = new EncoderParameters(2);

                myEncoder = Encoder.SaveFlag;
                myEncoder2 = Encoder.Compression;

                myEncoderParameter = new EncoderParameter(myEncoder, (long)EncoderValue.MultiFrame);
                myEncoderParameter2 = new EncoderParameter(myEncoder2, (long)EncoderValue.CompressionCCITT4);

                myEncoderParameters.Param[0] = myEncoderParameter2;
                myEncoderParameters.Param[1] = myEncoderParameter;

                /*Save the first page (frame). */
                image.Save(TiffFileName, myImageCodecInfo, myEncoderParameters);

                for (int i = 1; i < fileNames.Length; i++)
                {
                    myEncoderParameter = new EncoderParameter(myEncoder, (long)EncoderValue.FrameDimensionPage);
                    myEncoderParameter2 = new EncoderParameter(myEncoder2, (long)EncoderValue.CompressionCCITT4);

                    myEncoderParameters.Param[0] = myEncoderParameter2;
                    myEncoderParameters.Param[1] = myEncoderParameter;
                    using (System.Drawing.Image image2 = System.Drawing.Image.FromFile(fileNames[i]))
                    {
                        /* Save the next page (frame). */
                        image.SaveAdd(image2, myEncoderParameters);
                    }
                }

                myEncoderParameter = new EncoderParameter(myEncoder, (long)EncoderValue.Flush);
                myEncoderParameters.Param[0] = myEncoderParameter;
                image.SaveAdd(myEncoderParameters);
            }

            if (image != null)
            {
                image.Dispose();
                image = null;
            }
        }

        /// <summary>
        /// Draws directly onto the caller's image, then round-trips it through JPEG and returns the
        /// decoded copy. The returned Image is backed by mss, which must stay open while it is
        /// used.
        /// </summary>
        public static Image PaintOnImage(Image image, string TextToPaint)
        {
            Graphics g = Graphics.FromImage(image);
            Font font = new Font("Tahoma", 11, FontStyle.Bold);

            // Sizes the box from the measured text, truncated by the int cast. For example, a
            // measured size of 80.6 x 17.3 gives y = 17 + 4 = 21 and x = 80 + 20 = 100.
            int y = (int)g.MeasureString(TextToPaint, font).Height + 4;
            int x = (int)g.MeasureString(TextToPaint, font).Width + 20;

            g.FillRectangle(System.Drawing.Brushes.LightGray, new Rectangle(0, 0, x, y));

            StringFormat format = new StringFormat();
            // Far alignment pushes the text to the right edge of the box, and Center centres it
            // vertically.
            format.Alignment = StringAlignment.Far;
            format.LineAlignment = StringAlignment.Center;

            g.DrawString(TextToPaint, font, System.Drawing.Brushes.Black, new RectangleF(2, 0, x - 2, y - 1), format);

            MemoryStream ms = new MemoryStream();
            // Re-encoding as JPEG is lossy, so the whole page is recompressed, not only the
            // stamped area.
            image.Save(ms, System.Drawing.Imaging.ImageFormat.Jpeg);

            byte[] bArray = new byte[ms.Length];
            // Save leaves the stream position after the written data, so it must be rewound;
            // otherwise Read would copy nothing.
            ms.Position = 0;
            ms.Read(bArray, 0, Convert.ToInt32(ms.Length));

            MemoryStream mss = new MemoryStream(bArray);
            return System.Drawing.Image.FromStream(mss);
        }

        /// <summary>
        /// Works like the Image overload but takes and returns JPEG bytes; the input array itself
        /// is not modified.
        /// </summary>
        public static byte[] PaintOnImage(byte[] bArray, string TextToPaint)
        {
            MemoryStream inMS = new MemoryStream(bArray);
            Image image = Image.FromStream(inMS);

            Graphics g = Graphics.FromImage(image);
            Font font = new Font("Tahoma", 11, FontStyle.Bold);

            int y = (int)g.MeasureString(TextToPaint, font).Height + 4;
            int x = (int)g.MeasureString(TextToPaint, font).Width + 20;

            g.FillRectangle(System.Drawing.Brushes.LightGray, new Rectangle(0, 0, x, y));

            StringFormat format = new StringFormat();
            format.Alignment = StringAlignment.Far;
            format.LineAlignment = StringAlignment.Center;

            g.DrawString(TextToPaint, font, System.Drawing.Brushes.Black, new RectangleF(2, 0, x - 2, y - 1), format);

            MemoryStream ms = new MemoryStream();
            image.Save(ms, System.Drawing.Imaging.ImageFormat.Jpeg);

            byte[] newByteArray = new byte[ms.Length];
            ms.Position = 0;
            ms.Read(newByteArray, 0, Convert.ToInt32(ms.Length));


            return newByteArray;
        }

        /// <summary>
        /// Draws two gray boxes on the top row: the label box at the left, and a box for Tarikh
        /// that starts 10 pixels after it. It uses a 9-point font and adds no vertical padding.
        /// </summary>
        public static byte[] PaintShomSabtVaTarikhOnImage(byte[] bArray, string TextToPaint, string Tarikh)
        {
            MemoryStream inMS = new MemoryStream(bArray);
            Image image = Image.FromStream(inMS);

            Graphics g = Graphics.FromImage(image);
            Font font = new Font("Tahoma", 9, FontStyle.Bold);

            int y = (int)g.MeasureString(TextToPaint, font).Height;
            int x = (int)g.MeasureString(TextToPaint, font).Width + 10;
            // Worked example: a label 60.4 wide gives x = 70, and a date 70.2 wide gives
            // dateBoxWidth = 80. The date box then spans 80 to 160.
            int dateBoxWidth = (int)g.MeasureString(Tarikh, font).Width + 10;

            g.FillRectangle(System.Drawing.Brushes.LightGray, new Rectangle(0, 0, x, y));
            g.FillRectangle(System.Drawing.Brushes.LightGray, new Rectangle(x + 10, 0, dateBoxWidth, y));

            StringFormat format = new StringFormat();
            format.Alignment = StringAlignment.Far;
            format.LineAlignment = StringAlignment.Center;

            g.DrawString(TextToPaint, font, System.Drawing.Brushes.Black, new RectangleF(2, 0, x - 2, y - 1), format);
            // This rectangle runs from x to x + dateBoxWidth + 10, which is the date box's right
            // edge. The right-aligned date therefore ends flush with its box, for example at 160
            // in the case above.
            g.DrawString(Tarikh, font, System.Drawing.Brushes.Black, new RectangleF(x, 0, dateBoxWidth + 10, y - 1), format);

            MemoryStream ms = new MemoryStream();
            image.Save(ms, System.Drawing.Imaging.ImageFormat.Jpeg);

            byte[] newByteArray = new byte[ms.Length];
            ms.Position = 0;
            ms.Read(newByteArray, 0, Convert.ToInt32(ms.Length));


            return newByteArray;
        }

        /// <summary>
        /// Writes each frame as a JPEG next to FileName, with the frame index appended to the name.
        /// For example, "out\scan.tif" with two frames yields "out\scan0.jpg" and "out\scan1.jpg".
        /// The array of these paths is returned.
        /// </summary>
        public static string[] CnvTiffToJpeg(byte[] TiffByteArray, string FileName)
        {
            using (Image i2 = Image.FromStream(new MemoryStream(TiffByteArray)))
            {
                // Uses the first frame dimension the image reports; for a TIFF this is normally
                // the page dimension.
                FrameDimension frameDimensions = new FrameDimension(i2.FrameDimensionsList[0]);
                int numberOfFrames = i2.GetFrameCount(frameDimensions);
                string[] theFrameName = new string[numberOfFrames];
                for (int frame = 0; frame < numberOfFrames; frame++)
                {
                    //Get the current frame
                    i2.SelectActiveFrame(frameDimensions, frame);
                    // Copies the active frame into a standalone bitmap so it can be drawn
                    // independently of frame selection.
                    using (Bitmap copiedBitmap = new Bitmap(i2))
                    {
                        theFrameName[frame] = string.Format("{0}\\{1}{2}.jpg", Path.GetDirectoryName(FileName), Path.GetFileNameWithoutExtension(FileName), frame);
                        // Every page is stretched to a fixed 1000 x 750, whatever the source size
                        // or aspect ratio.
                        Image tempImage = new Bitmap(1000, 750, copiedBitmap.PixelFormat);
                        using (Graphics graph = Graphics.FromImage(tempImage))
                        {
                            graph.DrawImage(copiedBitmap, 0, 0, tempImage.Width, tempImage.Height);
                        }
                        // Saving to a path replaces any file already there under that name.
                        tempImage.Save(theFrameName[frame], ImageFormat.Jpeg);
                    }
                }
                return theFrameName;
            }
        }

        /// <summary>
        /// Same as the byte-array overload, but the page files go next to fileName itself.
        /// </summary>
        public static string[] CnvTiffToJpeg(string fileName)
        {
            // Reading the file into a byte array first means the file is not held open by the
            // decoded image.
            using (Image i2 = Image.FromStream(new MemoryStream(File.ReadAllBytes(fileName))))
            {
                FrameDimension frameDimensions = new FrameDimension(i2.FrameDimensionsList[0]);
                int numberOfFrames = i2.GetFrameCount(frameDimensions);
                string[] theFrameName = new string[numberOfFrames];
                for (int frame = 0; frame < numberOfFrames; frame++)
                {
                    //Get the current frame
                    i2.SelectActiveFrame(frameDimensions, frame);
                    using (Bitmap copiedBitmap = new Bitmap(i2))
                    {
                        theFrameName[frame] = string.Format("{0}\\{1}{2}.jpg", Path.GetDirectoryName(fileName), Path.GetFileNameWithoutExtension(fileName), frame);
                        Image tempImage = new Bitmap(1000, 750, copiedBitmap.PixelFormat);
                        using (Graphics graph = Graphics.FromImage(tempImage))
                        {
                            graph.DrawImage(copiedBitmap, 0, 0, tempImage.Width, tempImage.Height);
                        }
                        // File.Create truncates any existing file, and the using closes the stream
                        // once the JPEG is written.
                        using (FileStream jpeg = File.Create(theFrameName[frame])) tempImage.Save(jpeg, ImageFormat.Jpeg);
                    }
                }
                return theFrameName;
            }
        }
        /// <summary>
        /// Scans the installed GDI+ encoders for an exact, case-sensitive match on
        /// FormatDescription, such as "TIFF" or "JPEG". It returns null when nothing matches.
        /// </summary>
        private static ImageCodecInfo getCodecForstring(string type)
        {
            ImageCodecInfo[] info = ImageCodecInfo.GetImageEncoders();

            // Find the correct image codec
            for (int i = 0; i < info.Length; i++)
            {
                if (info[i].FormatDescription.Equals(type))
                {
                    return info[i];
                }
            }
            return null;
        }
    }

}
