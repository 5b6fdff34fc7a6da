/*
 * Declares the COM interface of the vbXML DTD object, which parses a DTD from a string, an HTTP
 * call or a file path and looks up an element object by name.
 */
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace vbXML
{
	[ComImport]
	[Guid("AF10060B-2FEA-428A-94BE-CEB104A91D97")]
	[TypeLibType((short)4304)]
	public interface _XMLDTD
	{
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809345)]
		void ParseString([In][MarshalAs(UnmanagedType.BStr)] string Data);

		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809346)]
		void ParseWeb([In][MarshalAs(UnmanagedType.Interface)] XMLHTTPCall HTTPCall);

		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809347)]
		void ParseFile([In][MarshalAs(UnmanagedType.BStr)] string PathName);

		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809350)]
		[return: MarshalAs(UnmanagedType.Interface)]
		XMLDTDElement GetElement([In][MarshalAs(UnmanagedType.BStr)] string ElementName);
	}
}
