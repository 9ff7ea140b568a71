/*
 * Declares the native IFilter and IClassFactory COM interfaces, with the flags, return codes and
 * structs they pass. It also loads a COM class factory straight from a DLL through its
 * DllGetClassObject export rather than through the registry. The interfaces list their methods in
 * vtable order after IUnknown, and the structs keep native field order, so calls marshal with no
 * further mapping.
 */
using System;
using System.Runtime.InteropServices;

// Declarations of Windows' IFilter COM interface (filter.h, filterr.h) and of the class-factory
// call FilterFactory makes to load a filter DLL from the Filters folder. Without kernel32 or the
// filter DLL no filter is made, and FilterReader refuses the file.
namespace GALRIRIX.GARTARO.Search
{
    [Flags]
    internal enum IFILTER_INIT : uint
    {
        CANON_PARAGRAPHS = 1,
        HARD_LINE_BREAKS = 2,
        CANON_HYPHENS = 4,
        CANON_SPACES = 8,
        APPLY_INDEX_ATTRIBUTES = 16,
        FILTER_OWNED_VALUE_OK = 512
    }

    [Flags]
    internal enum IFILTER_FLAGS : uint
    {
        OLE_PROPERTIES = 1
    }

    [Flags]
    internal enum CHUNKSTATE : uint
    {
        CHUNK_TEXT = 1,
        CHUNK_VALUE = 2,
        CHUNK_FILTER_OWNED_VALUE = 4
    }

    /// <summary>
    /// The type is uint so the failure codes, whose top bit is set, fit as written; under
    /// PreserveSig any other HRESULT still arrives, as an unnamed value of this enum.
    /// </summary>
    internal enum IFilterReturnCodes : uint
    {
        S_OK = 0,
        FILTER_E_END_OF_CHUNKS = 0x80041700,
        FILTER_E_NO_MORE_TEXT = 0x80041701,
        FILTER_S_LAST_TEXT = 0x00041709
    }

    [StructLayout(LayoutKind.Sequential)]
    internal struct PROPSPEC
    {
        public uint ulKind;
        public IntPtr propidOrName;
    }

    [StructLayout(LayoutKind.Sequential)]
    internal struct FULLPROPSPEC
    {
        public Guid guidPropSet;
        public PROPSPEC psProperty;
    }

    [StructLayout(LayoutKind.Sequential)]
    internal struct STAT_CHUNK
    {
        public uint idChunk;
        public uint breakType;
        public CHUNKSTATE flags;
        public uint locale;
        public FULLPROPSPEC attribute;
        public uint idChunkSource;
        public uint cwcStartSource;
        public uint cwcLenSource;
    }

    /// <summary>The first three methods of IFilter, in the order of its table.</summary>
    [ComImport, Guid("89BCB740-6119-101A-BCB7-00DD010655AF"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    internal interface IFilter
    {
        /// <summary>
        /// PreserveSig hands the HRESULT back as the return value instead of throwing, so the
        /// end-of-chunks and no-more-text codes can end a read loop as plain values.
        /// </summary>
        [PreserveSig]
        IFilterReturnCodes Init(IFILTER_INIT grfFlags, uint cAttributes, IntPtr aAttributes, out IFILTER_FLAGS pdwFlags);

        [PreserveSig]
        IFilterReturnCodes GetChunk(out STAT_CHUNK pStat);

        /// <summary>
        /// pcwcBuffer goes in as the buffer's length in characters and comes back as the count
        /// written; U2 marshals each char as one 16-bit unit.
        /// </summary>
        [PreserveSig]
        IFilterReturnCodes GetText(ref uint pcwcBuffer, [Out, MarshalAs(UnmanagedType.LPArray, ArraySubType = UnmanagedType.U2)] char[] awcBuffer);
    }

    [ComImport, Guid("00000001-0000-0000-C000-000000000046"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    internal interface IClassFactory
    {
        void CreateInstance([MarshalAs(UnmanagedType.Interface)] object pUnkOuter, ref Guid refiid, [MarshalAs(UnmanagedType.Interface)] out object ppunk);

        void LockServer(bool fLock);
    }

    internal static class ComHelper
    {
        [DllImport("kernel32.dll", CharSet = CharSet.Unicode)]
        private static extern IntPtr LoadLibrary(string lpFileName);

        /// <summary>
        /// GetProcAddress takes the export name as an ANSI string, since Windows exports only that
        /// form of it.
        /// </summary>
        [DllImport("kernel32.dll", CharSet = CharSet.Ansi)]
        private static extern IntPtr GetProcAddress(IntPtr hModule, string lpProcName);

        private delegate int DllGetClassObject(ref Guid clsid, ref Guid iid, [MarshalAs(UnmanagedType.Interface)] out IClassFactory factory);

        /// <summary>The class factory of the COM class in the DLL, or null when the DLL or the class is missing.</summary>
        internal static IClassFactory GetClassFactory(string dllName, string classId)
        {
            // The library is left loaded, because the factory returned points into its code.
            IntPtr dll = LoadLibrary(dllName);
            if (dll == IntPtr.Zero) return null;
            IntPtr entry = GetProcAddress(dll, "DllGetClassObject");
            if (entry == IntPtr.Zero) return null;

            DllGetClassObject getClassObject = (DllGetClassObject)Marshal.GetDelegateForFunctionPointer(entry, typeof(DllGetClassObject));
            Guid clsid = new Guid(classId);
            Guid iidClassFactory = typeof(IClassFactory).GUID;
            IClassFactory factory;
            // A non-zero HRESULT gives null, the same answer as a missing DLL or export, so the
            // caller needs one check.
            return getClassObject(ref clsid, ref iidClassFactory, out factory) == 0 ? factory : null;
        }
    }
}
