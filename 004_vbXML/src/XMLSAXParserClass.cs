/*
 * Exposes the component's creatable parser class, which takes XML from a file name, a string or an
 * XMLHTTPCall. It raises its events through the __XMLSAXParser source interface named in
 * ComSourceInterfaces.
 */
namespace vbXML
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [ClassInterface((short) 0), TypeLibType(TypeLibTypeFlags.FCanCreate), ComSourceInterfaces("vbXML.__XMLSAXParser\0\0"), ComImport, Guid("D667A27C-05CB-4105-91F3-7D0F7E4B951F")]
    public class XMLSAXParserClass : _XMLSAXParser, XMLSAXParser, __XMLSAXParser_Event
    {
        /// <summary>
        /// CheckWellFormed defaults to true when the caller leaves it out.
        /// </summary>
        [DispId(0x6003000b), MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void ParseFile([In, MarshalAs(UnmanagedType.BStr)] string FileName, [In, Optional, DefaultParameterValue(true)] bool CheckWellFormed);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x6003000c)]
        public virtual extern void ParseString([In, MarshalAs(UnmanagedType.BStr)] string Data, [In, Optional, DefaultParameterValue(true)] bool CheckWellFormed);
        /// <summary>
        /// Unlike the other two methods, this one takes CheckWellFormed by reference, so a caller
        /// must supply a variable, which the component may write back. The HTTPCall is passed as an
        /// interface, so it carries whatever was set on it before this call.
        /// </summary>
        [DispId(0x6003000d), MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void ParseWeb([In, MarshalAs(UnmanagedType.Interface)] XMLHTTPCall HTTPCall, [In, Optional, DefaultParameterValue(true), Out] ref bool CheckWellFormed);
    }
}
