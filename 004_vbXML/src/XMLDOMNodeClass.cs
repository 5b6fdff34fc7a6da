/*
 * A wrapper for a COM XML node that also acts as a collection of its child nodes. Calls go to the
 * COM object through the listed DispIds. A child can be read by index through Item, by tag name
 * through GetTagByName, or through the enumerator; TagExists tests a name first.
 */
namespace vbXML
{
    using System;
    using System.Collections;
    using System.Reflection;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [ComImport, ClassInterface(ClassInterfaceType.None), DefaultMember("Item"), Guid("AA40F25D-1941-4984-BA2E-36BBF8173DEE")]
    public class XMLDOMNodeClass : _XMLDOMNode, XMLDOMNode, IEnumerable
    {
        [return: MarshalAs(UnmanagedType.Interface)]
        [DispId(0x6003000A)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern XMLDOMNode GetTagByName([MarshalAs(UnmanagedType.BStr), In] string Name);
        [DispId(0x6003000B)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern bool TagExists([MarshalAs(UnmanagedType.BStr), In] string Name);
        /// <summary>
        /// DispId 0 together with DefaultMember("Item") makes this the default member, so COM and
        /// VB callers can index the node directly; C# has to call Item(i).
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.Interface)]
        [DispId(0)]
        public virtual extern XMLDOMNode Item([In] int Index);
        /// <summary>
        /// Flag 0x40 hides this member in type-library browsers; the marshaler turns the COM
        /// enumerator into an IEnumerator.
        /// </summary>
        [DispId(-4), TypeLibFunc(0x40), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        public virtual extern IEnumerator GetEnumerator();
    }
}
