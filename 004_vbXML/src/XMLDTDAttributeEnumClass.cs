/*
 * A wrapper for a COM list of string values held for an enumerated DTD attribute type. Item
 * returns a value as a string by index, the enumerator walks the list, and IsInList tests whether
 * a given string appears in it. The runtime forwards each call by DispId.
 */
namespace vbXML
{
    using System;
    using System.Collections;
    using System.Reflection;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [ComImport, ClassInterface(ClassInterfaceType.None), DefaultMember("Item"), Guid("26EAFB62-EDEF-45F1-A3E9-D9A9FBBFA24B")]
    public class XMLDTDAttributeEnumClass : _XMLDTDAttributeEnum, XMLDTDAttributeEnum, IEnumerable
    {
        /// <summary>
        /// Unlike the other collections, this default member returns a BSTR string instead of an
        /// interface.
        /// </summary>
        [DispId(0)]
        [return: MarshalAs(UnmanagedType.BStr)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern string Item([In] int Index);
        [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        [DispId(-4), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), TypeLibFunc(0x40)]
        public virtual extern IEnumerator GetEnumerator();
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60030003)]
        public virtual extern bool IsInList([In, MarshalAs(UnmanagedType.BStr)] string Value);
    }
}
