/*
 * Declares the COM interface for a DTD attribute list, giving a name test, indexed access to
 * attribute objects and enumeration.
 */
using System.Collections;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace vbXML
{
	[Guid("8B22E3ED-B7B5-48F5-A4EE-B01C41DFA054")]
	[DefaultMember("Item")]
	[TypeLibType((short)4304)]
	[ComImport]
	public interface _XMLDTDAttlist : IEnumerable
	{
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809346)]
		bool AttributeExists([In][MarshalAs(UnmanagedType.BStr)] string Name);

		/// <summary>
		/// DispId 0 makes Item the COM default member, matching the DefaultMember attribute, so
		/// Visual Basic callers can index the object directly.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(0)]
		[return: MarshalAs(UnmanagedType.Interface)]
		XMLDTDAttribute Item([In] int Index);

		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(-4)]
		[TypeLibFunc((short)0x40)]
		[return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType = "System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
		new IEnumerator GetEnumerator();
	}
}
