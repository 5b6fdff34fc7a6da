/*
 * A wrapper for a COM collection of DTD sub-elements, read only by index through the default
 * member Item or by enumeration. It has no lookup by name. Each call goes to the COM object
 * through its DispId.
 */
namespace vbXML
{
    using System;
    using System.Collections;
    using System.Reflection;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [ComImport, ClassInterface(ClassInterfaceType.None), Guid("E628F0FC-AA31-4325-8473-E0C457B03E0D"), DefaultMember("Item")]
    public class XMLDTDSubElementsClass : _XMLDTDSubElements, XMLDTDSubElements, IEnumerable
    {
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern XMLDTDSubElement Item([In] int Index);
        /// <summary>
        /// The custom marshaler wraps the COM enumerator as an IEnumerator, so foreach works in C#.
        /// </summary>
        [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        [DispId(-4), TypeLibFunc(0x40), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern IEnumerator GetEnumerator();
    }
}
