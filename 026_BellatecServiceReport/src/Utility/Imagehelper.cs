using System;
using System.IO;
using System.Drawing.Imaging;
using System.Drawing;

namespace Bellatec.ServiceReport.Utility
{
	/// <summary>
	/// Provides helper methods for handling with image data
	/// </summary>
	public class Imagehelper
	{
		public Imagehelper()
		{
		}
		
		/// <summary>
		/// Converts an image into a string format for saving
		/// </summary>
		/// <param name="strImageFile">Full filepath of the stored image</param>
		/// <returns>String representation of image file which can be stored in the Database</returns>
		public static string ConvertToBase64(string strImageFile)
		{
			string strBase64Data;
			Bitmap bmpImageBitmap = new Bitmap(strImageFile, true);
			MemoryStream outStream = new MemoryStream();
			ImageFormat fileImageFormat = ImageFormat.Jpeg;
			// Pick the image format by extension; unknown extensions are saved as a bitmap
			string strExt = strImageFile.Substring(strImageFile.Length - 4, 4);
			strExt = strExt.ToLower();
			switch(strExt)
			{
				case ".bmp" : fileImageFormat = ImageFormat.Bmp; break;
				case ".jpg" : fileImageFormat = ImageFormat.Jpeg; break;
				case ".gif" : fileImageFormat = ImageFormat.Gif; break;
				case "jpeg" : fileImageFormat = ImageFormat.Jpeg; break;
				default: fileImageFormat = ImageFormat.Bmp; break;
			}

			bmpImageBitmap.Save(outStream, fileImageFormat);

			//convert to base64 string
			strBase64Data = System.Convert.ToBase64String(outStream.ToArray(), Base64FormattingOptions.InsertLineBreaks);
			
			return strBase64Data;
		}
    
		/// <summary>
		/// Converts the base64 encoded string to image
		/// </summary>
		/// <param name="strBase64Data"></param>
		/// <returns>Bitmap image</returns>
		public static Bitmap ConvertFromBase64(string strBase64Data)
		{
			Bitmap outBitmap;
			MemoryStream inStream = new MemoryStream(System.Convert.FromBase64String(strBase64Data));
			// The bitmap reads from inStream, so the stream must stay open for as long as the
			// bitmap is used.
			outBitmap = new Bitmap(inStream, true);
			return outBitmap;
		}
	}
}
