/*
 * A runtime-callable wrapper for a COM collection of XML attributes. None of the extern methods
 * has a managed body: the runtime forwards each call to the COM object behind this class's Guid,
 * and strings cross as BSTRs. A caller can reach an attribute by position through Item, by name
 * through GetAttributeByName, or by enumeration. AttributeExists lets a name be tested before it
 * is fetched.
 */
namespace vbXML
{
    using System;
    using System.Collections;
    using System.Reflection;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [ComImport, Guid("77DDDEDF-69F2-4FEA-9C4D-15561CDEF1B2"), ClassInterface(ClassInterfaceType.None), DefaultMember("Item")]
    public class XMLAttributesClass : _XMLAttributes, XMLAttributes, IEnumerable
    {
        [return: MarshalAs(UnmanagedType.Interface)]
        [DispId(0x60030002)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern XMLAttribute GetAttributeByName([MarshalAs(UnmanagedType.BStr), In] string Name);
        [DispId(0x60030003)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern bool AttributeExists([MarshalAs(UnmanagedType.BStr), In] string Name);
        [DispId(0)]
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern XMLAttribute Item([In] int Index);
        /// <summary>
        /// DispId -4 marks this as the COM enumerator, and the custom marshaler wraps the returned
        /// IEnumVARIANT as an IEnumerator so that foreach works.
        /// </summary>
        [TypeLibFunc(0x40), DispId(-4), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        public virtual extern IEnumerator GetEnumerator();
    }
}
