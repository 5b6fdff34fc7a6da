/*
 * Declares the COM interface through which managed code reaches a vbXML DOM node: a lookup by tag
 * name, an existence test, indexed access and enumeration, each call forwarded by the runtime
 * wrapper to the COM object.
 */
using System;
using System.Collections;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace vbXML
{
	[Guid("7D86878E-A3FE-486C-9883-ECE92E22FBAB")]
	[DefaultMember("Item")]
	[TypeLibType((short)0x10D0)]
	[ComImport]
	public interface _XMLDOMNode : IEnumerable
	{
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809354)]
		[return: MarshalAs(UnmanagedType.Interface)]
		XMLDOMNode GetTagByName([In][MarshalAs(UnmanagedType.BStr)] string Name);

		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809355)]
		bool TagExists([In][MarshalAs(UnmanagedType.BStr)] string Name);

		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(0)]
		[return: MarshalAs(UnmanagedType.Interface)]
		XMLDOMNode Item([In] int Index);

		/// <summary>
		/// DispId -4 marks this as the COM new-enum member. The custom marshaler wraps the returned
		/// IEnumVARIANT as an IEnumerator so foreach works, and new hides the inherited IEnumerable
		/// method.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(-4)]
		[TypeLibFunc((short)64)]
		[return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType = "System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
		new IEnumerator GetEnumerator();
	}
}
