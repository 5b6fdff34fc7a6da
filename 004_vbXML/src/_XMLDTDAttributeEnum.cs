/*
 * Declares the COM interface for a list of string values tied to a DTD attribute. Item returns
 * each value as a string, enumeration walks them, and IsInList returns a bool for a given value.
 */
using System.Collections;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace vbXML
{
	[ComImport]
	[DefaultMember("Item")]
	[TypeLibType((short)4304)]
	[Guid("C43D811B-E6CE-467D-ABAC-18D51A6F2742")]
	public interface _XMLDTDAttributeEnum : IEnumerable
	{
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(0)]
		[return: MarshalAs(UnmanagedType.BStr)]
		string Item([In] int Index);

		[MethodImpl(MethodImplOptions.InternalCall)]
		[TypeLibFunc((short)64)]
		[DispId(-4)]
		[return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType = "System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
		new IEnumerator GetEnumerator();

		/// <summary>
		/// Declared after GetEnumerator to keep its vtable slot, since moving it would shift the
		/// slot it binds to.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809347)]
		bool IsInList([In][MarshalAs(UnmanagedType.BStr)] string Value);
	}
}
