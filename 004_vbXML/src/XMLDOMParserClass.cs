/*
 * A wrapper for a creatable COM XML parser; FCanCreate lets it be created with new. The parser
 * reads a document from a file, a string, or an XMLHTTPCall, and it exposes the parsed nodes
 * through Item and enumeration. Validate checks the whole document, while ValidateNode checks one
 * node. RootElement is a single COM property whose get_ and set_ accessors share one DispId.
 */
namespace vbXML
{
    using System;
    using System.Collections;
    using System.Reflection;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [ComImport, ClassInterface(ClassInterfaceType.None), Guid("D6C7922C-9D7B-4E96-AE14-54CCE9B62AEB"), DefaultMember("Item"), TypeLibType(TypeLibTypeFlags.FCanCreate)]
    public class XMLDOMParserClass : _XMLDOMParser, XMLDOMParser, IEnumerable
    {
        [return: MarshalAs(UnmanagedType.BStr)]
        [DispId(0x68030000), SpecialName]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern string get_RootElement();
        /// <summary>
        /// The value is passed ByRef, so C# callers must pass a string variable with ref, not a
        /// literal.
        /// </summary>
        [DispId(0x68030000), SpecialName]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void set_RootElement([MarshalAs(UnmanagedType.BStr), Out, In] ref string p0);
        [DispId(0x6003000B)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void Validate();
        [DispId(0x6003000C)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void ValidateNode([Out, In, MarshalAs(UnmanagedType.Interface)] ref XMLDOMNode Node);
        /// <summary>
        /// CheckWellFormed is passed by value here and defaults to true when it is left out.
        /// </summary>
        [DispId(0x6003000E)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void ParseFile([MarshalAs(UnmanagedType.BStr), In] string FileName, [In, Optional, DefaultParameterValue(true)] bool CheckWellFormed);
        /// <summary>
        /// Unlike ParseFile, CheckWellFormed is passed by ref here, so the argument must be a
        /// variable, and the COM side may write back to it.
        /// </summary>
        [DispId(0x6003000F)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void ParseString([MarshalAs(UnmanagedType.BStr), In] string Data, [Out, In, Optional, DefaultParameterValue(true)] ref bool CheckWellFormed);
        /// <summary>
        /// The parser reads from an XMLHTTPCall object, and the flag works as it does in
        /// ParseString.
        /// </summary>
        [DispId(0x60030010)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void ParseWeb([MarshalAs(UnmanagedType.Interface), In] XMLHTTPCall HTTPCall, [Out, In, Optional, DefaultParameterValue(true)] ref bool CheckWellFormed);
        [DispId(0), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern XMLDOMNode Item([In] int Index);
        /// <summary>
        /// Marked hidden (0x40), this is the DISPID_NEWENUM enumerator behind foreach over the
        /// parsed nodes.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(-4), TypeLibFunc(0x40)]
        [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        public virtual extern IEnumerator GetEnumerator();
    }
}
