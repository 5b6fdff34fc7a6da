/*
 * A wrapper for a COM collection of DTD element definitions. Elements are reached by index through
 * the default member Item, by name through GetElementByName, or by enumeration. The runtime
 * dispatches every extern call to the COM object.
 */
namespace vbXML
{
    using System;
    using System.Collections;
    using System.Reflection;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [ComImport, ClassInterface(ClassInterfaceType.None), Guid("B9AC4DCB-DCF2-4BE3-A9C5-C3C459D07085"), DefaultMember("Item")]
    public class XMLDTDElementsClass : _XMLDTDElements, XMLDTDElements, IEnumerable
    {
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0)]
        public virtual extern XMLDTDElement Item([In] int Index);
        /// <summary>
        /// DispId -4 and the custom marshaler let foreach walk the elements; flag 0x40 hides the
        /// member.
        /// </summary>
        [DispId(-4), TypeLibFunc(0x40), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        public virtual extern IEnumerator GetEnumerator();
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60030002)]
        public virtual extern XMLDTDElement GetElementByName([In, MarshalAs(UnmanagedType.BStr)] string Name);
    }
}
