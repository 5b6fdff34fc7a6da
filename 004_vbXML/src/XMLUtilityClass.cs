/*
 * Exposes helper calls of the component that turn error numbers and node kinds into text, escape
 * and unescape strings, and convert between DateTime and RFC 822 date strings. Each method is a
 * single extern call, and nothing is kept on the managed side between calls.
 */
namespace vbXML
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [TypeLibType(TypeLibTypeFlags.FCanCreate), ClassInterface((short) 0), Guid("3A340989-9C5A-4338-AFE8-9A572B95B9EE"), ComImport]
    public class XMLUtilityClass : _XMLUtility, XMLUtility
    {
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60030008)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string GetErrorCode([In] int ErrorNumber);
        /// <summary>
        /// Takes a short, unlike GetErrorCode's int, so a caller holding an int status code must
        /// cast it, and numbers above 32767 do not fit.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x6003000a)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string GetHTTPError([In] short ErrorNumber);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x6003000b)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string EncodeEscapeCodes([In, MarshalAs(UnmanagedType.BStr)] string Data);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x6003000c)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string DecodeEscapeCodes([In, MarshalAs(UnmanagedType.BStr)] string Data);
        /// <summary>
        /// Takes the XML_NodeType enum, whose named values are 1 to 3.
        /// </summary>
        [DispId(0x6003000d), MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string GetNodeType([In] XML_NodeType NodeType);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x6003000e)]
        public virtual extern DateTime DecodeRFC822Date([In, MarshalAs(UnmanagedType.BStr)] string Data);
        /// <summary>
        /// The DateTime crosses COM with no offset of its own, so the TimeZone string is the only
        /// zone information the component gets.
        /// </summary>
        [DispId(0x6003000f), MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string EncodeRFC822Date([In] DateTime DateToEncode, [In, MarshalAs(UnmanagedType.BStr)] string TimeZone);
    }
}
