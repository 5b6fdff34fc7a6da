/*
 * Declares the COM interface for a list of HTTP header strings, with Add, Clear, removal by index,
 * indexed access and enumeration.
 */
using System.Collections;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace vbXML
{
	[ComImport]
	[TypeLibType((short)4304)]
	[DefaultMember("Item")]
	[Guid("03A1AE6F-441A-4CE3-A57B-5C43AB9AD04F")]
	public interface _XMLHTTPHeaders : IEnumerable
	{
		/// <summary>
		/// Add and Remove each return a string from the COM object, and what that string holds is
		/// defined there, not here.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809346)]
		[return: MarshalAs(UnmanagedType.BStr)]
		string Add([In][MarshalAs(UnmanagedType.BStr)] string Header);

		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809347)]
		void Clear();

		[DispId(1610809348)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		[return: MarshalAs(UnmanagedType.BStr)]
		string Remove([In] int Index);

		/// <summary>
		/// Item takes an int index, and whether counting starts at 0 or 1 is decided by the COM
		/// object.
		/// </summary>
		[DispId(0)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		[return: MarshalAs(UnmanagedType.BStr)]
		string Item([In] int Index);

		[DispId(-4)]
		[TypeLibFunc((short)64)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		[return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType = "System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
		new IEnumerator GetEnumerator();
	}
}
