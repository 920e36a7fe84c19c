/*
 * Fills Word (.docx) templates held as byte arrays. Each public method copies the bytes into a
 * MemoryStream, opens it as a WordprocessingDocument through the Open XML SDK, and then reads or
 * edits the headers or the body. It returns either new bytes or a result.
 * CreateOutputDocFile_OpenXML drives the process: it passes the template through a chain of header
 * and body replacements, an optional signature picture and an appended list, and each step takes
 * the previous step's output bytes. No state is shared between calls, so every step reopens and
 * re-serializes the whole package.
 */
using System;
using System.Linq;
using System.IO;
using DocumentFormat.OpenXml.Packaging;
using DocumentFormat.OpenXml.Wordprocessing;
using A = DocumentFormat.OpenXml.Drawing;
using DW = DocumentFormat.OpenXml.Drawing.Wordprocessing;
using DocumentFormat.OpenXml.Drawing.Pictures;
using DocumentFormat.OpenXml;
using DocumentFormat.OpenXml.Drawing.Wordprocessing;
using System.Collections.Generic;
using System.Security.Cryptography;
using Ionic.Zip;
using Automation;

public static class OpenXml
{
	/// <summary>
	/// Opens the package read-only and looks in the first compat element of the settings part for a
	/// compatSetting whose name attribute is compatibilityMode. The val of the first such setting
	/// is reported. If the main part, the settings part, the compat element or a matching setting
	/// is missing, the method falls through to the fixed message.
	/// </summary>
	public static string CheckWordVersionCompatibility(byte[] docxBytes)
	{
		string result;
		using (MemoryStream docxStream = new System.IO.MemoryStream(docxBytes))
		using (WordprocessingDocument wordDocument = WordprocessingDocument.Open(docxStream, false))
		{
			var mainPart = wordDocument.MainDocumentPart;
			if (mainPart != null)
			{
				var settingsPart = mainPart.DocumentSettingsPart;
				if (settingsPart != null && settingsPart.Settings != null)
				{
					var compatibilityElement = settingsPart.Settings.Elements<DocumentFormat.OpenXml.Wordprocessing.Compatibility>().FirstOrDefault();
					if (compatibilityElement != null)
					{

						// Matching on LocalName finds compatSetting elements whatever typed class
						// the SDK gives them. Their attributes are then read in the
						// WordprocessingML main namespace.
						var compatSettings = compatibilityElement.Descendants().Where(e => e.LocalName == "compatSetting");
						foreach (var setting in compatSettings)
						{
							var name = setting.GetAttribute("name", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
							var val = setting.GetAttribute("val", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
							if (name.Value == "compatibilityMode")
							{
								result = string.Format("Compatibility mode set for Word version: {0}", val.Value);
								return result;
							}
						}
					}
				}
			}
		}
		result = "Document is not in any specific compatibility mode or does not contain compatibility settings.";
		return result;
	}
	/// <summary>
	/// The paragraph test uses the paragraph's joined text, but only a Text node whose whole text
	/// equals searchString is replaced. A placeholder split over several runs, or embedded in
	/// longer text in one node, is left unchanged.
	/// </summary>
	public static byte[] ReplaceString_Header(byte[] docByteArray, string searchString, string replacementText)
	{
		// The bytes are written into an expandable MemoryStream rather than wrapping the array
		// directly. This lets the edited package be saved at a different length.
		using (MemoryStream ms = new MemoryStream())
		{
			ms.Write(docByteArray, 0, docByteArray.Length);
			using (var newDoc = WordprocessingDocument.Open(ms, true))
			{
				foreach (HeaderPart header in newDoc.MainDocumentPart.HeaderParts)
				{
					foreach (Paragraph p in header.RootElement.Descendants<Paragraph>())
					{
						if (p.InnerText.Contains(searchString))
						{
							foreach (Run run in p.Descendants<Run>())
							{
								foreach (Text t in run.Descendants<Text>())
								{
									if (t.Text == searchString)
										t.Text = replacementText;
								}
							}
						}
					}
				}
				newDoc.MainDocumentPart.Document.Save();
			}
			ms.Seek(0, SeekOrigin.Begin);
			// ToArray copies the whole buffer whatever the stream position. It runs after the
			// document is disposed, so it returns the closed package.
			return ms.ToArray();
		}
	}

	/// <summary>
	/// Replaces only the first occurrence in each paragraph and keeps the existing runs and their
	/// formatting. It does this by mapping each paragraph character index to a run index and an
	/// offset within that run.
	/// </summary>
	public static byte[] ReplaceStringInDocBody(byte[] docByteArray, string searchString, string replacementText)
	{
		using (MemoryStream ms = new MemoryStream())
		{
			ms.Write(docByteArray, 0, docByteArray.Length);
			using (var newDoc = WordprocessingDocument.Open(ms, true))
			{
				var d = newDoc.MainDocumentPart;
				foreach (Paragraph p in d.RootElement.Descendants<Paragraph>())
				{
					string paragraphText = p.InnerText;
					if (paragraphText.Contains(searchString))
					{

						// Each entry has the form "run index,offset,character". Only parts 0 and 1
						// are parsed later, so a comma in the text does not disturb the lookup.
						List<string> charPositions = new List<string>();
						int i = 0;
						foreach (Run run in p.Descendants<Run>())
						{
							for (var j = 0; j < run.InnerText.Length; j++)
							{
								charPositions.Add(i + "," + j + "," + run.InnerText[j]);
							}
							i++;
						}
						// Example: with runs "He", "llo W" and "orld" and search "lo Wo", the
						// match starts at paragraph index 3, whose entry is "1,1,l". Run 1 has 5 -
						// 1 = 4 characters from the offset on, fewer than 5. It therefore becomes
						// "l" plus the replacement, charsToRemove is set to 1, and the next run
						// "orld" becomes "rld".
						var matchIndex = paragraphText.IndexOf(searchString);
						var matchStart = charPositions[matchIndex].Split(',');
						var isFind = false;
						i = 0;
						var k = 0;
						var charsToRemove = 0;
						foreach (Run run in p.Descendants<Run>())
						{
							var matchRun = int.Parse(matchStart[0]);
							var matchOffset = int.Parse(matchStart[1]);
							if (i >= matchRun && !isFind)
							{
								foreach (Text t in run.Descendants<Text>())
								{

									// If the run holds the whole match from the match offset
									// onward, it is replaced in place. Otherwise the run is cut at
									// the offset and the replacement is appended, and charsToRemove
									// records how many characters to delete from the start of the
									// runs that follow.
									if ((t.Text.Length - matchOffset) >= searchString.Length)
									{
										// String.Replace changes every occurrence inside this Text
										// node, not only the one at matchOffset.
										t.Text = t.Text.Replace(searchString, replacementText);
									}
									else
									{
										charsToRemove = searchString.Length - (t.Text.Length - matchOffset);
										t.Text = t.Text.Substring(0, matchOffset) + replacementText;
									}
									isFind = true;
								}
							}
							else if (isFind)
							{
								foreach (Text t in run.Descendants<Text>())
								{
									// y stays 0, so each pass deletes the current first character.
									// k is shared across Text nodes and runs, so deletion carries
									// into the following runs until charsToRemove characters are
									// gone.
									int y = 0;
									while (k < charsToRemove && y < t.Text.Length)
									{

										t.Text = t.Text.Remove(y, 1);

										k++;
									}

								}
							}
							i++;
						}
					}
				}
				newDoc.MainDocumentPart.Document.Save();
			}
			ms.Seek(0, SeekOrigin.Begin);
			return ms.ToArray();
		}
	}
	/// <summary>
	/// Checks the body's joined text, so a match split across runs is still found. Any exception,
	/// including a failure to open the bytes as a package, makes the method return true.
	/// </summary>
	public static bool SearchStringInWordDocument(byte[] byteArray, string searchString)
	{

		try
		{
			using (MemoryStream ms = new MemoryStream())
			{
				ms.Write(byteArray, 0, byteArray.Length);
				using (WordprocessingDocument wordDoc = WordprocessingDocument.Open(ms, false))
				{

					string docText = wordDoc.MainDocumentPart.Document.Body.InnerText;
					if (docText.Contains(searchString))
					{
						return true;
					}
				}
				ms.Seek(0, SeekOrigin.Begin);
			}
			return false;
		}
		catch (Exception)
		{

			return true;
		}

	}
	/// <summary>
	/// Wraps the array directly in a fixed-size stream, which the read-only open allows. Each Text
	/// node is tested on its own, so a placeholder split across runs is not found. The search stops
	/// at the first hit.
	/// </summary>
	public static bool SearchStringInWordHeader(byte[] matn, string searchString)
	{
		using (MemoryStream ms = new MemoryStream(matn))
		{
			using (var newDoc = WordprocessingDocument.Open(ms, false))
			{
				bool isFind = false;
				foreach (HeaderPart header in newDoc.MainDocumentPart.HeaderParts)
				{
					foreach (Text t in header.RootElement.Descendants<Text>())
					{
						if (t.Text.Contains(searchString))
						{
							isFind = true;
							break;
						}
					}
					if (isFind)
						break;
				}
				return isFind;
			}
		}
	}


	/// <summary>
	/// Joins the Text of every run in the paragraph and replaces every occurrence. It then removes
	/// the paragraph's direct-child runs and appends one plain run holding the result. Run
	/// formatting is therefore lost, and the text lands after any other remaining children of the
	/// paragraph. Newlines are not turned into breaks here.
	/// </summary>
	public static byte[] ReplaceStringInWordHeader_OpenXml(byte[] matn, string searchString, string replacementText)
	{
		using (MemoryStream ms = new MemoryStream())
		{
			ms.Write(matn, 0, matn.Length);
			using (var newDoc = WordprocessingDocument.Open(ms, true))
			{
				foreach (HeaderPart header in newDoc.MainDocumentPart.HeaderParts)
				{
					foreach (Paragraph p in header.RootElement.Descendants<Paragraph>())
					{
						string paragraphText = "";
						foreach (Run run in p.Descendants<Run>())
						{
							foreach (Text txt1 in run.Descendants<Text>())
								paragraphText += txt1.Text;
						}
						if (paragraphText.Contains(searchString))
						{
							paragraphText = paragraphText.Replace(searchString, replacementText);
							// ToList takes a snapshot of the runs, because removing elements while
							// enumerating the live Elements sequence would break the enumeration.
							foreach (Run run in p.Elements<Run>().ToList())
							{
								run.Remove();
							}
							p.AppendChild<Run>(new Run(new DocumentFormat.OpenXml.Wordprocessing.Text(paragraphText)));
						}
					}
					newDoc.MainDocumentPart.Document.Save();
				}
			}
			ms.Seek(0, SeekOrigin.Begin);
			return ms.ToArray();
		}
	}
	/// <summary>
	/// Performs the same paragraph rebuild as the header version, but splits the result on
	/// Environment.NewLine and places a Break between the pieces.
	/// </summary>
	public static byte[] ReplaceStringInWordBody_OpenXml(byte[] matn, string searchString, string replacementText)
	{

		using (MemoryStream ms = new MemoryStream())
		{
			ms.Write(matn, 0, matn.Length);
			using (var newDoc = WordprocessingDocument.Open(ms, true))
			{
				var d = newDoc.MainDocumentPart;
				foreach (Paragraph p in d.RootElement.Descendants<Paragraph>())
				{
					string paragraphText = "";
					foreach (Run run in p.Descendants<Run>())
					{
						foreach (Text txt1 in run.Descendants<Text>())
							paragraphText += txt1.Text;
					}
					if (paragraphText.Contains(searchString))
					{
						paragraphText = paragraphText.Replace(searchString, replacementText);
						foreach (Run run in p.Elements<Run>().ToList())
						{
							run.Remove();
						}
						// StringSplitOptions.None keeps empty pieces. For example, "A" + NewLine +
						// "B" gives Text A, Break, Text B. A value that starts with a newline, as
						// for @MatnE, gives an empty first Text followed by a Break.
						string[] lines = paragraphText.Split(new string[] { Environment.NewLine }, StringSplitOptions.None);
						Run newRun = new Run(new DocumentFormat.OpenXml.Wordprocessing.Text(lines[0]));
						for (int n = 1; n < lines.Length; n++)
						{
							newRun.Append(new DocumentFormat.OpenXml.Wordprocessing.Break());
							newRun.Append(new DocumentFormat.OpenXml.Wordprocessing.Text(lines[n]));
						}
						p.AppendChild<Run>(newRun);
					}
				}
				d.Document.Save();
			}

			ms.Seek(0, SeekOrigin.Begin);
			return ms.ToArray();
		}
	}
	/// <summary>
	/// Stores the bytes as a JPEG image part of the main part. The part's relationship id then ties
	/// the drawing placed at the body placeholder to this image.
	/// </summary>
	public static byte[] InsertAPicture(byte[] matn, byte[] imageByteArray, string placeHolderText)
	{
		using (MemoryStream ms = new MemoryStream())
		{
			ms.Write(matn, 0, matn.Length);

			using (var newDoc = WordprocessingDocument.Open(ms, true))
			{
				var d = newDoc.MainDocumentPart;
				ImagePart imagePart = d.AddImagePart(ImagePartType.Jpeg);

				using (BinaryWriter writer = new BinaryWriter(imagePart.GetStream()))
				{
					writer.Write(imageByteArray, 0, imageByteArray.Length);
				}

				AddImageToBody(newDoc, d.GetIdOfPart(imagePart), placeHolderText);
				d.Document.Save();
			}
			ms.Seek(0, SeekOrigin.Begin);
			return ms.ToArray();
		}
	}

	private static void AddImageToBody(WordprocessingDocument wordDoc, string relationshipId, string placeHolderText)
	{
		// Both the Extent and the Transform2D extents are 990000 by 792000 EMU. At 360000 EMU per
		// centimetre, this is 2.75 cm by 2.2 cm.
		var element =
				 new DocumentFormat.OpenXml.Wordprocessing.Drawing(
					 new DocumentFormat.OpenXml.Drawing.Wordprocessing.Inline(
						 new DocumentFormat.OpenXml.Drawing.Wordprocessing.Extent
						 { Cx = 990000L, Cy = 792000L },
						 new DocumentFormat.OpenXml.Drawing.Wordprocessing.EffectExtent
						 {
							 LeftEdge = 0L,
							 TopEdge = 0L,
							 RightEdge = 0L,
							 BottomEdge = 0L
						 },
						 new DocumentFormat.OpenXml.Drawing.Wordprocessing.DocProperties
						 {
							 Id = (UInt32Value)1U,
							 Name = "Picture 1"
						 },
						 new DocumentFormat.OpenXml.Drawing.Wordprocessing.NonVisualGraphicFrameDrawingProperties(
							 new DocumentFormat.OpenXml.Drawing.GraphicFrameLocks() { NoChangeAspect = true }),
						 new DocumentFormat.OpenXml.Drawing.Graphic(
							 new DocumentFormat.OpenXml.Drawing.GraphicData(
								 new DocumentFormat.OpenXml.Drawing.Pictures.Picture(
									 new DocumentFormat.OpenXml.Drawing.Pictures.NonVisualPictureProperties(
										 new DocumentFormat.OpenXml.Drawing.Pictures.NonVisualDrawingProperties
										 {
											 Id = (UInt32Value)0U,
											 Name = "New Bitmap Image.jpg"
										 },
										 new DocumentFormat.OpenXml.Drawing.Pictures.NonVisualPictureDrawingProperties()),
									 new DocumentFormat.OpenXml.Drawing.Pictures.BlipFill(
										 new DocumentFormat.OpenXml.Drawing.Blip(
											 new DocumentFormat.OpenXml.Drawing.BlipExtensionList(
												 new DocumentFormat.OpenXml.Drawing.BlipExtension
												 {
													 Uri =
														  "{28A0092B-C50C-407E-A947-70E740481C1C}"
												 })
										  )
										 {
											 // Embed links the Blip to the image part through the
											 // relationship id. Without it, the picture would have
											 // no image data.
											 Embed = relationshipId,
											 CompressionState =
												 DocumentFormat.OpenXml.Drawing.BlipCompressionValues.Print
										 },
										 new DocumentFormat.OpenXml.Drawing.Stretch(
											 new DocumentFormat.OpenXml.Drawing.FillRectangle())),
									 new DocumentFormat.OpenXml.Drawing.Pictures.ShapeProperties(
										 new DocumentFormat.OpenXml.Drawing.Transform2D(
											 new DocumentFormat.OpenXml.Drawing.Offset { X = 0L, Y = 0L },
											 new DocumentFormat.OpenXml.Drawing.Extents
											 { Cx = 990000L, Cy = 792000L }),
										 new DocumentFormat.OpenXml.Drawing.PresetGeometry(
											 new DocumentFormat.OpenXml.Drawing.AdjustValueList()
										 )
										 { Preset = DocumentFormat.OpenXml.Drawing.ShapeTypeValues.Rectangle }))
							 )
							 { Uri = "http://schemas.openxmlformats.org/drawingml/2006/picture" })
					 )
					 {
						 DistanceFromTop = (UInt32Value)0U,
						 DistanceFromBottom = (UInt32Value)0U,
						 DistanceFromLeft = (UInt32Value)0U,
						 DistanceFromRight = (UInt32Value)0U,
						 EditId = "50D07946"
					 });

		// First() throws if no body Text node equals the placeholder, with or without a leading
		// "@". Text inside headers is not searched.
		var tElement = wordDoc.MainDocumentPart.Document.Body.Descendants<Text>().Where(x => x.Text == placeHolderText || x.Text == "@" + placeHolderText).First();
		//replace and add image
		tElement.Parent.InsertAfter(element, tElement);

		// Scans only the body's direct-child paragraphs, not paragraphs inside tables. For each
		// pair of neighbouring runs, a run whose first Text contains "@" is removed when the next
		// run's first Text contains the placeholder. This clears an "@" the template kept in a
		// separate run. A run with no Text throws NullReferenceException in
		// GetFirstChild<Text>().Text, and the empty catch skips that pair.
		foreach (Paragraph p in wordDoc.MainDocumentPart.Document.Body.Elements<Paragraph>())
		{

			Run previousRun = null;
			Run run = null;

			foreach (Run run2 in p.Elements<Run>())
			{
				previousRun = run;
				run = run2;


				try
				{
					if (previousRun != null && run != null)
					{
						string previousRunText = previousRun.GetFirstChild<Text>().Text;
						string runText = run.GetFirstChild<Text>().Text;

						if (previousRunText.Contains("@") && runText.Contains(placeHolderText))
						{
							previousRun.Remove();
						}
					}
				}
				catch (Exception)
				{

				}
			}
		}

		// Removing the placeholder Text leaves the drawing in the run where the text stood.
		tElement.Remove();

	}

	/// <summary>
	/// Appends two paragraphs at the end of the body. The first holds a fixed right-justified
	/// heading, and the second holds appendText with default properties. Newlines in appendText are
	/// not turned into breaks.
	/// </summary>
	public static byte[] AppendParafkonandehaInWordBody_OpenXml(byte[] matn, string appendText)
	{
		using (MemoryStream ms = new MemoryStream())
		{
			ms.Write(matn, 0, matn.Length);
			using (var newDoc = WordprocessingDocument.Open(ms, true))
			{
				var d = newDoc.MainDocumentPart;
				var body = d.Document.Body;

				var p = new Paragraph(
					new ParagraphProperties(
						new Justification() { Val = JustificationValues.Right }

					 ),
					new Run(
						new Text("اقدام کننده ها:")
					)
				);

				body.Append(p);

				p = new Paragraph(
					new Run(
						new Text(appendText)
					)
				);

				body.Append(p);

				d.Document.Save();
			}
			ms.Seek(0, SeekOrigin.Begin);
			return ms.ToArray();
		}
	}
	/// <summary>
	/// Each step below replaces the matn bytes with the output of the previous step, so the order
	/// of calls is the order in which placeholders are filled.
	/// </summary>
	public static byte[] CreateOutputDocFile_OpenXML(Output outp)
	{


		byte[] matn = outp.OutMatn.matn;
		// Puts the signer title and ZirEmza on two lines. The body replacement later turns the
		// newline into a Break.
		string EmzaTitle = outp.JKarbar_Signer.EmzaTitle + Environment.NewLine + outp.JKarbar_Signer.ZirEmza;


		// Example: department code "12" and SHOM_SABT "345" give shom = "12/345". An empty
		// department code leaves shom as "345".
		string shom = outp.SHOM_SABT.Trim();
		if (outp.DepartmentCode.Trim() != string.Empty)
			shom = outp.DepartmentCode.Trim() + "/" + shom;

		string[] shom1;

		try
		{
			if (GlVariables.DocDateDirection == 0)
			{
				// When DocDateDirection is 0, the parts are written in reverse order. A two-part
				// split writes the converted 345 part before the converted 12 part. With no
				// department code the split has one part, so shom1[1] throws
				// IndexOutOfRangeException, and the inner catch writes the number unswapped. A
				// negative Cnv2Int value adds a fixed suffix.
				shom1 = GlUtils.Num2Farsi(shom.Trim()).Split(new char[] { '/' });
				try
				{
					if (GlUtils.Cnv2Int(outp.SHOM_SABT) >= 0)
						matn = ReplaceStringInWordHeader_OpenXml(matn, "@Shomare", shom1[1] + "/" + shom1[0]);
					else
						matn = ReplaceStringInWordHeader_OpenXml(matn, "@Shomare", shom1[1] + "/" + shom1[0] + " موقت");
				}
				catch (Exception)
				{
					if (GlUtils.Cnv2Int(outp.SHOM_SABT) >= 0)
						matn = ReplaceStringInWordHeader_OpenXml(matn, "@Shomare", GlUtils.Num2Farsi(shom));
					else
						matn = ReplaceStringInWordHeader_OpenXml(matn, "@Shomare", GlUtils.Num2Farsi(shom) + " موقت");
				}


				// A date "a/b/c" is written as "c/b/a", followed by " - " and the time when
				// HourInLetter is set. A date with fewer than three parts throws, and the outer
				// catch handles it.
				string[] dat1 = GlUtils.Num2Farsi(outp.SABT_DATE.Trim()).Split(new char[] { '/' });



				if (GlVariables.HourInLetter)
					matn = ReplaceStringInWordHeader_OpenXml(matn, "@Tarikh", dat1[2] + "/" + dat1[1] + "/" + dat1[0] + " - " + GlUtils.Num2Farsi(outp.SABT_TIME));
				else
					matn = ReplaceStringInWordHeader_OpenXml(matn, "@Tarikh", dat1[2] + "/" + dat1[1] + "/" + dat1[0]);

			}

			else
			{
				if (GlUtils.Cnv2Int(outp.SHOM_SABT) >= 0)
					matn = ReplaceStringInWordHeader_OpenXml(matn, "@Shomare", GlUtils.Num2Farsi(shom));
				else
					matn = ReplaceStringInWordHeader_OpenXml(matn, "@Shomare", GlUtils.Num2Farsi(shom) + " موقت");

				if (GlVariables.HourInLetter)
					matn = ReplaceStringInWordHeader_OpenXml(matn, "@Tarikh", GlUtils.Num2Farsi(outp.SABT_DATE.Trim()) + " - " + GlUtils.Num2Farsi(outp.SABT_TIME));
				else
					matn = ReplaceStringInWordHeader_OpenXml(matn, "@Tarikh", GlUtils.Num2Farsi(outp.SABT_DATE.Trim()));
			}

		}
		catch (Exception)
		{
			// Any exception in the number or date handling lands here and empties @Tarikh.
			// Depending on where the failure came, @Shomare may already have been replaced.
			matn = ReplaceStringInWordHeader_OpenXml(matn, "@Tarikh", string.Empty);
		}

		// Each body placeholder is handled in its own call, which reopens the package. @Onvan and
		// @MatnS are always emptied.
		matn = ReplaceStringInWordBody_OpenXml(matn, "@Onvan", string.Empty);
		matn = ReplaceStringInWordBody_OpenXml(matn, "@MatnS", string.Empty);
		// When AtPayShom is not empty, the leading newline becomes a Break, so the fixed label and
		// the converted number start a new line.
		matn = ReplaceStringInWordBody_OpenXml(matn, "@MatnE", outp.AtPayShom != string.Empty ? System.Environment.NewLine + " عطفی" + GlUtils.Num2Farsi(outp.AtPayShom) : string.Empty);
		matn = ReplaceStringInWordBody_OpenXml(matn, "@Girande", outp.Girande_all);

		// The image path looks for a Text node equal to "Emza" or "@Emza", and removes a
		// preceding "@" run if there is one. The text path replaces "@Emza".
		if (outp.PrintWithEmzaImage)
			matn = InsertAPicture(matn, outp.JKarbar_Signer.EmzaImg, "Emza");
		else
		{
			matn = ReplaceStringInWordBody_OpenXml(matn, "@Emza", EmzaTitle);
		}

		// The label, a newline and the list of copy recipients become a Text, a Break and a Text.
		// An empty list just removes the placeholder.
		matn = ReplaceStringInWordBody_OpenXml(matn, "@Roonevesht", outp.GirandeRoo_all != string.Empty ? "رونوشت:" + Environment.NewLine + outp.GirandeRoo_all : string.Empty);
		matn = ReplaceStringInWordBody_OpenXml(matn, "@usercode", GlUtils.Num2Farsi(UserInfo.Code.ToString()));

		// The appended paragraphs go after everything already in the body, so they are added only
		// after all placeholder replacements.
		if (outp.AllParafkonandeToPrint != string.Empty)
			matn = AppendParafkonandehaInWordBody_OpenXml(matn, outp.AllParafkonandeToPrint);

		return matn;
	}
}
