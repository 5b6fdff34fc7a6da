/*
 * Declares the COM interface of the vbXML SAX parser, which offers only parse entry points for a
 * file, a string or an HTTP call, each with a CheckWellFormed flag that defaults to true.
 */
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace vbXML
{
	[ComImport]
	[Guid("5FEBF571-4769-4712-9CEE-D09692D20FC2")]
	[TypeLibType((short)4304)]
	public interface _XMLSAXParser
	{
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809355)]
		void ParseFile([In][MarshalAs(UnmanagedType.BStr)] string FileName, [In] bool CheckWellFormed = true);

		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809356)]
		void ParseString([In][MarshalAs(UnmanagedType.BStr)] string Data, [In] bool CheckWellFormed = true);

		/// <summary>
		/// Only the web variant takes its flag by reference, as an optional argument.
		/// </summary>
		[DispId(1610809357)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		void ParseWeb([In][MarshalAs(UnmanagedType.Interface)] XMLHTTPCall HTTPCall, [Optional][Out][DefaultParameterValue(true)][In] ref bool CheckWellFormed);
	}
}
