/*
 * Packs a byte array into a one-entry zip archive in memory, or pulls one named entry out of such
 * an archive, using SharpZipLib with entry names in code page 866. Both methods return null for
 * null input. On any exception they show its text through Alert.Warning on UserFilter.FormForAlert
 * and return null.
 */
namespace GALRIRIX.Filters.Common.Zip
{
	using System;
	using System.IO;
	using System.Windows.Forms;
	using ICSharpCode.SharpZipLib.Zip;
	
	using GALRIRIX.Common;
	using GALRIRIX.Filters.UserDefined;
	
	public class ZipUtilities
	{
		public static byte[] CompressBytes(string entryname, byte[] buffer)
		{
			if(buffer==null)
			{
				return null;
			}

			try
			{
			// set default zip codepage to 866
				ZipStrings.CodePage = 866;
				MemoryStream zipStream=new MemoryStream();
				ZipOutputStream outStream=new ZipOutputStream(zipStream);
				// Level 9 is the strongest compression.
				outStream.SetLevel(9);
				ZipEntry entry=new ZipEntry(entryname);
				entry.DateTime=DateTime.Now; 
				outStream.PutNextEntry(entry);
			
				MemoryStream inStream=new MemoryStream(buffer);

				int bufSize = 1024;
				byte[] tempBuffer = new byte[bufSize];
				while (true)
				{
					// Copies the input in 1024-byte chunks until Read returns 0.
					int bytes = inStream.Read(tempBuffer, 0, tempBuffer.Length);
					if(bytes <= 0)
						break;
					outStream.Write(tempBuffer, 0, bytes);
				}

				// Finish writes the archive's closing records, which must happen before the buffer
				// is read.
				outStream.Finish();
				outStream.Close();
				zipStream.Close();
				// GetBuffer returns the stream's whole internal array, which can be longer than
				// the archive written.
				return zipStream.GetBuffer();
			}
			catch(Exception ex)
			{
				Alert.Warning(UserFilter.FormForAlert, ex.ToString());
				return null;
			}
		}

		public static byte[] ExtractBytes(string entryname, byte[] buffer)
		{
			
			if(buffer==null)
			{
				return null;
			}

			try
			{
				ZipStrings.CodePage = 866;
				MemoryStream zipStream=new MemoryStream(buffer);
			
				ZipInputStream inStream=new ZipInputStream(zipStream);

				ZipEntry entry;
				// Entries are scanned in order, and the first one whose name matches exactly is
				// returned.
				while((entry=inStream.GetNextEntry())!=null)
				{
					if(entry.Name==entryname)
					{
						// The output size comes from entry.Size as recorded in the archive.
						byte[] dbuffer=new byte[entry.Size];

						int bufSize = 1024;
						byte[] tempBuffer = new byte[bufSize];
						long inLength=0;
						while (true)
						{
							int bytes = inStream.Read(tempBuffer, 0, tempBuffer.Length);
							if(bytes <= 0)
								break;
							// A full 1024-byte chunk is copied in one call at offset inLength; a
							// shorter final chunk is copied byte by byte: for a 2500-byte entry
							// that is 1024 at 0, 1024 at 1024, then 452 at 2048.
							if(bytes==bufSize)
							{
								tempBuffer.CopyTo(dbuffer, inLength);
							}
							else
							{
								for(int i=0; i<bytes; i++)
								{
									dbuffer[inLength+i]=tempBuffer[i];
								}
							}
							inLength+=bytes;
						}
						return dbuffer;
					}
				}

				zipStream.Close();
				return zipStream.GetBuffer();
			}
			catch(Exception ex)
			{
				Alert.Warning(UserFilter.FormForAlert, ex.ToString());
				return null;
			}
		}
	}
}
