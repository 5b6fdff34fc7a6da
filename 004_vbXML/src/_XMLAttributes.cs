/*
 * Declares the COM interface of an attribute collection, which supports lookup by name, a name
 * test, indexed access and enumeration of XMLAttribute objects.
 */
namespace vbXML
{
    using System;
    using System.Collections;
    using System.Reflection;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    /// <summary>
    /// DefaultMember together with DispId 0 on Item lets COM clients index the collection directly.
    /// </summary>
    [ComImport, Guid("D923A614-A5B9-4A30-BD81-DC1965CA1F74"), TypeLibType((short) 4304), DefaultMember("Item")]
    public interface _XMLAttributes : IEnumerable
    {
        [DispId(0x60030002), MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        XMLAttribute GetAttributeByName([In, MarshalAs(UnmanagedType.BStr)] string Name);
        /// <summary>
        /// Returns a bool, so a name can be tested without fetching an attribute.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60030003)]
        bool AttributeExists([In, MarshalAs(UnmanagedType.BStr)] string Name);
        [DispId(0), MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        XMLAttribute Item([In] int Index);
        /// <summary>
        /// Declared with new because it hides IEnumerable.GetEnumerator with the COM member at
        /// DispId -4. Its custom marshaler turns the component's enumerator into an IEnumerator.
        /// </summary>
        [DispId(-4), MethodImpl(MethodImplOptions.InternalCall), TypeLibFunc((short) 0x40)]
        [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        new IEnumerator GetEnumerator();
    }
}
