/*
 * Declares the COM interface of the vbXML HTTP request object, which the DOM, DTD and SAX parsers
 * accept in ParseWeb. Callers set credentials, request type, HTTP version, post data, URL, three
 * time-outs and proxy settings through property accessors, and there is a SubmitRequest method
 * with no arguments or result. Each property is a get_/set_ pair sharing one DispId. The pairs
 * follow the vtable order rather than a logical one, so the declaration order must be kept.
 */
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace vbXML
{
	[ComImport]
	[TypeLibType((short)0x10D0)]
	[Guid("C9C10987-DC96-4A21-9D63-6537DC696F85")]
	public interface _XMLHTTPCall
	{
		/// <summary>
		/// Setters take their value by reference, so the value must sit in a variable, since C# ref
		/// arguments cannot be literals.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[SpecialName]
		[DispId(1745027113)]
		void set_Username([In][Out][MarshalAs(UnmanagedType.BStr)] ref string p0);

		[MethodImpl(MethodImplOptions.InternalCall)]
		[SpecialName]
		[DispId(1745027113)]
		[return: MarshalAs(UnmanagedType.BStr)]
		string get_Username();

		[MethodImpl(MethodImplOptions.InternalCall)]
		[SpecialName]
		[DispId(1745027112)]
		void set_Password([In][Out][MarshalAs(UnmanagedType.BStr)] ref string p0);

		[MethodImpl(MethodImplOptions.InternalCall)]
		[SpecialName]
		[DispId(1745027112)]
		[return: MarshalAs(UnmanagedType.BStr)]
		string get_Password();

		/// <summary>
		/// HTTP_Request_Types and HTTP_Versions are enums, passed and returned as their underlying
		/// integer values across the COM boundary.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[SpecialName]
		[DispId(1745027109)]
		void set_RequestType([In][Out] ref HTTP_Request_Types p0);

		[DispId(1745027109)]
		[SpecialName]
		[MethodImpl(MethodImplOptions.InternalCall)]
		HTTP_Request_Types get_RequestType();

		[MethodImpl(MethodImplOptions.InternalCall)]
		[SpecialName]
		[DispId(1745027108)]
		void set_HTTPVersion([In][Out] ref HTTP_Versions p0);

		[MethodImpl(MethodImplOptions.InternalCall)]
		[SpecialName]
		[DispId(1745027108)]
		HTTP_Versions get_HTTPVersion();

		[MethodImpl(MethodImplOptions.InternalCall)]
		[SpecialName]
		[DispId(1745027107)]
		void set_DataToPost([In][Out][MarshalAs(UnmanagedType.BStr)] ref string p0);

		[MethodImpl(MethodImplOptions.InternalCall)]
		[SpecialName]
		[DispId(1745027107)]
		[return: MarshalAs(UnmanagedType.BStr)]
		string get_DataToPost();

		[MethodImpl(MethodImplOptions.InternalCall)]
		[SpecialName]
		[DispId(1745027105)]
		void set_URL([In][Out][MarshalAs(UnmanagedType.BStr)] ref string p0);

		[MethodImpl(MethodImplOptions.InternalCall)]
		[SpecialName]
		[DispId(1745027105)]
		[return: MarshalAs(UnmanagedType.BStr)]
		string get_URL();

		/// <summary>
		/// The three time-out properties carry plain 32-bit integers, and their unit is set by the
		/// COM object, not by this declaration.
		/// </summary>
		[DispId(1745027104)]
		[SpecialName]
		[MethodImpl(MethodImplOptions.InternalCall)]
		void set_ConnectTimeOut([In][Out] ref int p0);

		[DispId(1745027104)]
		[SpecialName]
		[MethodImpl(MethodImplOptions.InternalCall)]
		int get_ConnectTimeOut();

		[DispId(1745027103)]
		[SpecialName]
		[MethodImpl(MethodImplOptions.InternalCall)]
		void set_ReceiveTimeOut([In][Out] ref int p0);

		[MethodImpl(MethodImplOptions.InternalCall)]
		[SpecialName]
		[DispId(1745027103)]
		int get_ReceiveTimeOut();

		[DispId(1745027102)]
		[SpecialName]
		[MethodImpl(MethodImplOptions.InternalCall)]
		void set_SendTimeOut([In][Out] ref int p0);

		[DispId(1745027102)]
		[SpecialName]
		[MethodImpl(MethodImplOptions.InternalCall)]
		int get_SendTimeOut();

		/// <summary>
		/// SubmitRequest takes and returns nothing, so a failure surfaces only as an exception,
		/// which the runtime raises from a failing HRESULT.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809405)]
		void SubmitRequest();

		[MethodImpl(MethodImplOptions.InternalCall)]
		[SpecialName]
		[DispId(1745027136)]
		void set_ProxyBypass([In][Out][MarshalAs(UnmanagedType.BStr)] ref string p0);

		[MethodImpl(MethodImplOptions.InternalCall)]
		[SpecialName]
		[DispId(1745027136)]
		[return: MarshalAs(UnmanagedType.BStr)]
		string get_ProxyBypass();

		[DispId(1745027135)]
		[SpecialName]
		[MethodImpl(MethodImplOptions.InternalCall)]
		void set_ProxyName([In][Out][MarshalAs(UnmanagedType.BStr)] ref string p0);

		[MethodImpl(MethodImplOptions.InternalCall)]
		[SpecialName]
		[DispId(1745027135)]
		[return: MarshalAs(UnmanagedType.BStr)]
		string get_ProxyName();
	}
}
