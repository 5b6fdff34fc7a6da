/*
 * Declares the COM interface for a collection of DTD element objects, reachable by index, by
 * enumeration or by name through GetElementByName.
 */
using System.Collections;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace vbXML
{
	[Guid("DFDA59EE-CAE5-43CC-9E67-CB8D54CD1319")]
	[DefaultMember("Item")]
	[TypeLibType((short)0x10D0)]
	[ComImport]
	public interface _XMLDTDElements : IEnumerable
	{
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(0)]
		[return: MarshalAs(UnmanagedType.Interface)]
		XMLDTDElement Item([In] int Index);

		/// <summary>
		/// TypeLibFunc 64 marks this member hidden so object browsers skip it, while its DispId -4
		/// still lets foreach and For Each enumerate the collection.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[TypeLibFunc((short)64)]
		[DispId(-4)]
		[return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType = "System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
		new IEnumerator GetEnumerator();

		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809346)]
		[return: MarshalAs(UnmanagedType.Interface)]
		XMLDTDElement GetElementByName([In][MarshalAs(UnmanagedType.BStr)] string Name);
	}
}
