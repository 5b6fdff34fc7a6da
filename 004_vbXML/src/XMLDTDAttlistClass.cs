/*
 * A wrapper for a COM collection of DTD attribute definitions. The runtime forwards every extern
 * call to the COM object by DispId. Definitions are read by index through the default member Item
 * or by enumeration. A name can be tested with AttributeExists, but this class has no fetch by
 * name.
 */
namespace vbXML
{
    using System;
    using System.Collections;
    using System.Reflection;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [ComImport, DefaultMember("Item"), ClassInterface(ClassInterfaceType.None), Guid("21B95DB4-39AD-4B36-87FF-6B4E67F7E1D8")]
    public class XMLDTDAttlistClass : _XMLDTDAttlist, XMLDTDAttlist, IEnumerable
    {
        [DispId(0x60030002)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern bool AttributeExists([In, MarshalAs(UnmanagedType.BStr)] string Name);
        [DispId(0)]
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern XMLDTDAttribute Item([In] int Index);
        /// <summary>
        /// The custom marshaler adapts the COM enumerator to IEnumerator, and flag 0x40 hides this
        /// member.
        /// </summary>
        [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        [TypeLibFunc(0x40), DispId(-4), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern IEnumerator GetEnumerator();
    }
}
