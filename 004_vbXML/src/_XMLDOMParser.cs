/*
 * Declares the COM interface of the vbXML DOM parser. It parses from a file, a string or an HTTP
 * call, exposes a RootElement property and validation, and gives indexed and enumerable access to
 * nodes. Members keep the order of the COM vtable, because a ComImport interface binds each method
 * to a slot by its position, so inserting or reordering entries would make calls reach the wrong
 * slot.
 */
using System;
using System.Collections;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace vbXML
{
	[ComImport]
	[Guid("D8556EF3-182A-4E26-92B9-CA630D26C9D3")]
	[DefaultMember("Item")]
	[TypeLibType((short)4304)]
	public interface _XMLDOMParser : IEnumerable
	{
		/// <summary>
		/// The get_ and set_ pair share one DispId, the COM form of a single read-write property,
		/// and the setter takes the string by reference.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[SpecialName]
		[DispId(1745027072)]
		[return: MarshalAs(UnmanagedType.BStr)]
		string get_RootElement();

		[MethodImpl(MethodImplOptions.InternalCall)]
		[SpecialName]
		[DispId(1745027072)]
		void set_RootElement([In][Out][MarshalAs(UnmanagedType.BStr)] ref string p0);

		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809355)]
		void Validate();

		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809356)]
		void ValidateNode([In][Out][MarshalAs(UnmanagedType.Interface)] ref XMLDOMNode Node);

		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809358)]
		void ParseFile([In][MarshalAs(UnmanagedType.BStr)] string FileName, [In] bool CheckWellFormed = true);

		/// <summary>
		/// Unlike ParseFile, the flag here is an optional by-reference argument that defaults to
		/// true.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809359)]
		void ParseString([In][MarshalAs(UnmanagedType.BStr)] string Data, [Optional][DefaultParameterValue(true)][In][Out] ref bool CheckWellFormed);

		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809360)]
		void ParseWeb([In][MarshalAs(UnmanagedType.Interface)] XMLHTTPCall HTTPCall, [Out][Optional][In][DefaultParameterValue(true)] ref bool CheckWellFormed);

		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(0)]
		[return: MarshalAs(UnmanagedType.Interface)]
		XMLDOMNode Item([In] int Index);

		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(-4)]
		[TypeLibFunc((short)0x40)]
		[return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType = "System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
		new IEnumerator GetEnumerator();
	}
}
