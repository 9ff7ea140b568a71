using System;
using System.IO;
using System.Runtime.InteropServices;


namespace GALRIRIX.GARTARO.Search
{
    internal static class FilterFactory
    {
        private static IFilter FindIFilterByExtension(string extension)
        {
            string strClassIDString;
            string strDllName;

            GetIFilterInfoByExtension(extension, out strDllName, out strClassIDString);

            // The filter DLL is loaded from the Filters folder next to the application. Because of
            // the prefix, the string is never empty, even when the extension is unknown.
            strDllName = string.Format("{0}\\Filters\\{1}", AppDomain.CurrentDomain.BaseDirectory, strDllName);

            if (!string.IsNullOrEmpty(strDllName))
                return LoadIFilter(strDllName, strClassIDString.ToString());

            return null;
        }

        private static void GetIFilterInfoByExtension(string strExtension, out string strDllName, out string strClassIDString)
        {
            strDllName = string.Empty;
            strClassIDString = string.Empty;

            // A 4-byte pointer means a 32-bit process, which has to load the 32-bit DLL folder.
            bool x86 = (IntPtr.Size == 4);

            switch (strExtension.ToLower())
            {
                case ".doc":
                case ".xls":
                    strDllName = (!x86 ? @"Office64\offfilt.dll" : @"Office\offfilt.dll");
                    strClassIDString = "{f07f3920-7b8c-11cf-9be8-00aa004b9986}";
                    break;
                case ".docx":
                    strDllName = (x86 ? "Office\\offfiltx.dll" : "Office64\\offfiltx.dll");
                    strClassIDString = "{5A98B233-3C59-4B31-944C-0E560D85E6C3}";
                    break;
                case ".xlsx":
                    strDllName = (x86 ? "Office\\offfiltx.dll" : "Office64\\offfiltx.dll");
                    strClassIDString = "{F90DFE0C-CBDF-41FF-8598-EDD8F222A2C8}";
                    break;
                case ".htm":
                case ".html":
                    strDllName = "html\\nlhtml.dll";
                    strClassIDString = "{e0ca5340-4534-11cf-b952-00aa0051fe20}";
                    break;
            }
        }

        internal static IFilter CreateIFilterByExtension( string strFileName, string strExtension )
        {
            IFilter iFilter = FindIFilterByExtension( strExtension );
            if( iFilter == null )
                return null;

            System.Runtime.InteropServices.ComTypes.IPersistFile iPersistFile = iFilter as System.Runtime.InteropServices.ComTypes.IPersistFile;
            if( iPersistFile != null )
            {
                // Load happens before Init; a failed Init releases the COM object and returns
                // null.
                iPersistFile.Load( strFileName, 0 );

                IFILTER_INIT flags = (
                      IFILTER_INIT.CANON_PARAGRAPHS
                    | IFILTER_INIT.HARD_LINE_BREAKS
                    | IFILTER_INIT.CANON_HYPHENS
                    | IFILTER_INIT.CANON_SPACES
                    | IFILTER_INIT.APPLY_INDEX_ATTRIBUTES
                    | IFILTER_INIT.FILTER_OWNED_VALUE_OK );

                IFILTER_FLAGS filterFlags;
                // APPLY_INDEX_ATTRIBUTES and the CANON flags ask the filter for normalised text
                // meant for indexing.
                uint hr = (uint)iFilter.Init(flags, 0, IntPtr.Zero, out filterFlags);
                if( hr == (uint)IFilterReturnCodes.S_OK )
                    return iFilter;
            }

            Marshal.ReleaseComObject( iFilter );
            return null;
        }

        private static IFilter LoadIFilter( string dllName, string filterPersistClass )
        {
            IClassFactory classFactory = ComHelper.GetClassFactory( dllName, filterPersistClass );
            if (classFactory == null)
                return null;

            // This is the IFilter interface ID that CreateInstance is asked for.
            Guid IID_IFilter = new Guid("89BCB740-6119-101A-BCB7-00DD010655AF");

            object o;

            classFactory.CreateInstance(null, ref IID_IFilter, out o);
            
            return o as IFilter;
        }
    }

    /// <summary>
    /// Reads the text of a document through the IFilter registered for its extension.
    /// </summary>
    public class FilterReader : System.IO.TextReader
    {
        IFilter filter;
        bool final_chunk = false;
        STAT_CHUNK chunk_info;
        bool b_chunk_text = false;
        char[] remainder;

        /// <summary>
        /// Close and the finalizer both release the COM filter.
        /// </summary>
        public override void Close()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        ~FilterReader()
        {
            Dispose( false );
        }

        protected override void Dispose( bool disposing )
        {
            if( filter != null )
                Marshal.ReleaseComObject( filter );
        }        

        #region reader_methods

        /// <summary>
        /// Reads text from the filter and buffers it.
        /// Subsequent calls return the data in parts of a size specified by the caller.
        /// Unreturned data is held until the next call.
        /// </summary>
        /// <param name="array">the array to put the characters into</param>
        /// <param name="offset">the offset to start reading into</param>
        /// <param name="count">maximum number of characters to read</param>
        /// <returns>number of chars returned in array</returns>
        public override int Read( char[] array, int offset, int count )
        {
            int chunkCounter = 0;
            int totalRead = 0;

            // Reading ends when count chars are filled or the final chunk is reached; returning 0
            // marks the end of the text.
            while( !final_chunk && ( totalRead < count ) )
            {

                // Text left over from the last call is handed out first.
                if( remainder != null ) // Get any data left from before.
                {
                    int numberToCopy = remainder.Length < ( count - totalRead ) ? remainder.Length : ( count - totalRead );

                    System.Array.Copy( remainder, 0, array, offset + totalRead, numberToCopy );
                    totalRead += numberToCopy;
                    
                    if( numberToCopy < remainder.Length )
                    {
                        // Take off beginning of remainder
                        char[] temp = new char[ remainder.Length - numberToCopy ];
                        System.Array.Copy( remainder, numberToCopy, temp, 0, temp.Length );
                        remainder = temp;
                    }
                    else
                        remainder = null;

                    continue;   // Loop round to fill buffer.
                }


                if( !b_chunk_text )
                {
                    IFilterReturnCodes fRes = filter.GetChunk( out chunk_info );

                    b_chunk_text = fRes == IFilterReturnCodes.S_OK && ( chunk_info.flags & CHUNKSTATE.CHUNK_TEXT ) != 0;

                    // The FILTER_E_END_OF_CHUNKS result will mean that GetText returns a chunk of data.
                    // FILTER_E_NO_MORE_CHUNKS indicates end of data, but we don't need to return this unless we decide to do specific chunked reading.

                    if( fRes == IFilterReturnCodes.FILTER_E_END_OF_CHUNKS )
                        chunkCounter++;     // Count how many chunks we've processed                                            
                        
                    // Reading stops after the second end-of-chunks result.
                    if( chunkCounter > 1 )     // If this is common, it would indicate that the filter we're using is generating a chunk for each value it
                                                    // is indexing, but not actually putting them back together into a single document.
                        this.final_chunk = true;    // Set flag for outer loop.
                }

                if( b_chunk_text )
                {
                    uint cwcBuffer = (uint)( count - totalRead );

                    // The buffer is always at least 8192 chars, so a small request can bring back
                    // more than it can hold; the extra is saved in remainder.
                    if( cwcBuffer < 8192 )
                        cwcBuffer = 8192;

                    char[] local_buffer = new char[cwcBuffer];

                    IFilterReturnCodes fRes = filter.GetText( ref cwcBuffer, local_buffer );
                    
                    if( fRes == IFilterReturnCodes.S_OK || fRes == IFilterReturnCodes.FILTER_S_LAST_TEXT )
                    {
                        int read_chars = (int)(cwcBuffer);       // uint -> int

                        //  If not enough room in array for the data copy, buffer it up for later.
                        if( read_chars + totalRead > count )
                        {
                            // For example, with count 100, totalRead 40 and 8192 chars read, 8132
                            // are kept and 60 are copied out.
                            int numberLeft = read_chars + totalRead - count;
                            remainder = new char[numberLeft];

                            System.Array.Copy( local_buffer, read_chars - numberLeft, remainder, 0, numberLeft );
                            read_chars -= numberLeft;                                                        
                        }
                        else
                            remainder = null;

                        System.Array.Copy( local_buffer, 0, array, offset + totalRead, read_chars );
                        totalRead += read_chars;
                    }

                    if( ( fRes == IFilterReturnCodes.FILTER_S_LAST_TEXT || fRes == IFilterReturnCodes.FILTER_E_NO_MORE_TEXT ) )
                         this.b_chunk_text = false;
                }
            }

            return totalRead;
        }

        #endregion

        public FilterReader( string fileName, string extension )
        {
            this.filter = FilterFactory.CreateIFilterByExtension( fileName, extension );

            // Extensions with no filter mapping fail here, so callers check IsReadDoc first.
            if( this.filter == null )
                throw new ArgumentException( "no filter defined for " + fileName );
        }

        public static bool IsRead( string extension )
        {
            // .txt is reported as readable, but it has no filter mapping.
            return IsReadDoc( extension ) || IsReadTxt( extension );
        }

        public static bool IsReadDoc(string extension)
        {
            string strExt = extension.ToLower();

            return strExt == ".doc"  || strExt == ".docx" || 
                   strExt == ".xls" || strExt == ".xlsx" ||
                   strExt == ".htm" || strExt == ".html";
        }

        public static bool IsReadTxt(string extension)
        {
            string strExt = extension.ToLower();

            return strExt == ".txt";
        }
    }
}
