/*
 * Declares a COM dispatch interface, identified by its Guid, whose seven members are reached
 * through IDispatch by DispId; the delegate types that follow copy five of these signatures.
 */
using System;
using System.Runtime.InteropServices;
using System.Runtime.CompilerServices;

namespace ValdaNex {
	/// <summary>
	/// ComImport means the runtime supplies no managed body; FNonExtensible forbids adding dispatch
	/// members at run time.
	/// </summary>
	[ComImport]
	[Guid("C825A7D1-4B09-4D8C-93BC-BD9417F3B855")]
	[TypeLibType(TypeLibTypeFlags.FDispatchable | TypeLibTypeFlags.FHidden | TypeLibTypeFlags.FNonExtensible)]
	[InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
	public interface __MaqZip {
		/// <summary>
		/// PreserveSig stops the call result being turned into an exception; [In][Out] copies
		/// Position back, so a handler's change reaches the caller.
		/// </summary>
		[DispId(1)]
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		void Progress([In][Out] ref int Position);

		[DispId(2)]
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		void Finished();

		[DispId(3)]
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		void CreatingDir();

		/// <summary>
		/// Description is marshaled as a BSTR in both directions.
		/// </summary>
		[DispId(4)]
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		void Errorcode([In][Out] ref int Errorcode, [In][Out][MarshalAs(UnmanagedType.BStr)] ref string Errordescription);

		[DispId(5)]
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		void SystemErrorCode([In][Out] ref int Errorcode, [In][Out][MarshalAs(UnmanagedType.BStr)] ref string Description);

		[DispId(6)]
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		void SplitZipFileProgress([In][Out] ref int ProgressValue);

		/// <summary>
		/// All fourteen arguments are by reference, so handlers may overwrite any of them.
		/// </summary>
		[DispId(7)]
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		void ZipFileInformation([In][Out][MarshalAs(UnmanagedType.BStr)] ref string FileName, [In][Out] ref int ZipDay, [In][Out] ref int ZipMonth, [In][Out] ref int ZipYear, [In][Out] ref int ZipHour, [In][Out] ref int ZipMinute, [In][Out] ref int ZipSecond, [In][Out][MarshalAs(UnmanagedType.BStr)] ref string ZipCRC32, [In][Out] ref int ZipSignature, [In][Out] ref int ZipVersion, [In][Out] ref int ZipCompressedSize, [In][Out] ref int ZipUncompressedSize, [In][Out] ref int ZipRatio, [In][Out] ref int ZipCompressionType);
	}
}
