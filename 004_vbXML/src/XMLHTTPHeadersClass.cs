/*
 * Wraps the component's header collection as a COM class whose methods are all extern calls into
 * the component. A caller can add, remove, read by index and enumerate header strings.
 */
namespace vbXML
{
    using System;
    using System.Collections;
    using System.Reflection;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [DefaultMember("Item"), ComImport, ClassInterface((short) 0), Guid("6160F0A0-8C68-40B1-8CF4-18C5221CABFC")]
    public class XMLHTTPHeadersClass : _XMLHTTPHeaders, XMLHTTPHeaders, IEnumerable
    {
        /// <summary>
        /// Add takes one header as a string and returns a string produced by the component.
        /// </summary>
        [DispId(0x60030002), MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string Add([In, MarshalAs(UnmanagedType.BStr)] string Header);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60030003)]
        public virtual extern void Clear();
        [return: MarshalAs(UnmanagedType.BStr)]
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60030004)]
        public virtual extern string Remove([In] int Index);
        /// <summary>
        /// DispId 0 makes Item the default member, matching DefaultMember, so COM clients can index
        /// the object directly.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string Item([In] int Index);
        /// <summary>
        /// DispId -4 marks the COM new-enumerator member. The custom marshaler turns the
        /// component's enumerator into an IEnumerator so foreach can walk the headers.
        /// </summary>
        [DispId(-4), MethodImpl(MethodImplOptions.InternalCall), TypeLibFunc((short) 0x40)]
        [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        public virtual extern IEnumerator GetEnumerator();
    }
}
