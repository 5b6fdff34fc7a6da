/*
 * A wrapper for a creatable COM DTD object. Its definitions can be loaded from a string, a file,
 * or an XMLHTTPCall, and one element's definition is then looked up by name with GetElement. There
 * is no Item or enumerator on this class, so reading happens only through that lookup.
 */
namespace vbXML
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [ComImport, ClassInterface(ClassInterfaceType.None), TypeLibType(TypeLibTypeFlags.FCanCreate), Guid("2D234FE1-06E2-4BFE-B170-68404C8CE5FB")]
    public class XMLDTDClass : _XMLDTD, XMLDTD
    {
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60030001)]
        public virtual extern void ParseString([MarshalAs(UnmanagedType.BStr), In] string Data);
        /// <summary>
        /// The HTTPCall is passed by value and in only, unlike the ref flags on the parser's
        /// ParseWeb.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60030002)]
        public virtual extern void ParseWeb([In, MarshalAs(UnmanagedType.Interface)] XMLHTTPCall HTTPCall);
        [DispId(0x60030003)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void ParseFile([In, MarshalAs(UnmanagedType.BStr)] string PathName);
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60030006)]
        public virtual extern XMLDTDElement GetElement([In, MarshalAs(UnmanagedType.BStr)] string ElementName);
    }
}
