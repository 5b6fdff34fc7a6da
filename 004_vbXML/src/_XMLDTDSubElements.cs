/*
 * Declares the COM interface for a collection of DTD sub-element objects with only indexed access
 * and enumeration. Item at DispId 0 is the default member, and GetEnumerator at DispId -4 is
 * marshaled to an IEnumerator.
 */
using System.Collections;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace vbXML
{
	[ComImport]
	[Guid("C8A5AB1D-D083-473A-87AA-D2E7A6F96AF4")]
	[TypeLibType((short)0x10D0)]
	[DefaultMember("Item")]
	public interface _XMLDTDSubElements : IEnumerable
	{
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(0)]
		[return: MarshalAs(UnmanagedType.Interface)]
		XMLDTDSubElement Item([In] int Index);

		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(-4)]
		[TypeLibFunc((short)64)]
		[return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType = "System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
		new IEnumerator GetEnumerator();
	}
}
