/*
 * Receives the component's callbacks by implementing __MaqZip, and hands each one to the handler
 * stored in the matching public delegate field. Code outside the class fills those fields. The
 * methods only read them, so a callback whose field is still null does nothing. Each ref argument
 * goes to the handler by reference, so the handler's changes become the values returned to the
 * caller.
 */
using System.Runtime.InteropServices;
namespace ValdaNex
{
	[ClassInterface(ClassInterfaceType.None)]
	[TypeLibType(TypeLibTypeFlags.FHidden)]
	public sealed class __MaqZip_SinkHelper : __MaqZip
	{
		/// <summary>
		/// The constructor sets this to 0, and no other code in the class reads or writes it.
		/// </summary>
		public int m_dwCookie;

		public __MaqZip_ProgressEventHandler m_ProgressDelegate;

		public __MaqZip_FinishedEventHandler m_FinishedDelegate;

		public __MaqZip_CreatingDirEventHandler m_CreatingDirDelegate;

		public __MaqZip_ErrorcodeEventHandler m_ErrorcodeDelegate;

		public __MaqZip_SystemErrorCodeEventHandler m_SystemErrorCodeDelegate;

		public __MaqZip_SplitZipFileProgressEventHandler m_SplitZipFileProgressDelegate;

		public __MaqZip_ZipFileInformationEventHandler m_ZipFileInformationDelegate;

		/// <summary>
		/// The position is passed by ref, so a handler that changes it hands the new value back to the
		/// native caller. The same applies to every ref parameter below.
		/// </summary>
		public void Progress(ref int position)
		{
			// With no handler attached the call is a no-op, and position goes back exactly as it
			// came in.
			if (m_ProgressDelegate != null)
			{
				m_ProgressDelegate(ref position);
			}
		}

		public void Finished()
		{
			if (m_FinishedDelegate != null)
			{
				m_FinishedDelegate();
			}
		}

		public void CreatingDir()
		{
			if (m_CreatingDirDelegate != null)
			{
				m_CreatingDirDelegate();
			}
		}

		public void Errorcode(ref int code, ref string message)
		{
			if (m_ErrorcodeDelegate != null)
			{
				m_ErrorcodeDelegate(ref code, ref message);
			}
		}

		public void SystemErrorCode(ref int code, ref string message)
		{
			if (m_SystemErrorCodeDelegate != null)
			{
				m_SystemErrorCodeDelegate(ref code, ref message);
			}
		}

		public void SplitZipFileProgress(ref int progressValue)
		{
			if (m_SplitZipFileProgressDelegate != null)
			{
				m_SplitZipFileProgressDelegate(ref progressValue);
			}
		}

		/// <summary>
		/// All fourteen arguments are passed through by ref in the same order, so a handler may
		/// rewrite any of them.
		/// </summary>
		public void ZipFileInformation(ref string fileName, ref int zipDay, ref int zipMonth, ref int zipYear, ref int zipHour, ref int zipMinute, ref int zipSecond, ref string zipCRC32, ref int zipSignature, ref int zipVersion, ref int zipCompressedSize, ref int zipUncompressedSize, ref int zipRatio, ref int zipCompressionType)
		{
			if (m_ZipFileInformationDelegate != null)
			{
				m_ZipFileInformationDelegate(ref fileName, ref zipDay, ref zipMonth, ref zipYear, ref zipHour, ref zipMinute, ref zipSecond, ref zipCRC32, ref zipSignature, ref zipVersion, ref zipCompressedSize, ref zipUncompressedSize, ref zipRatio, ref zipCompressionType);
			}
		}

		/// <summary>
		/// Only code in this assembly can construct a sink. Every field starts cleared, so no
		/// callback reaches a handler until a delegate is assigned.
		/// </summary>
		internal __MaqZip_SinkHelper()
		{
			m_dwCookie = 0;
			m_ProgressDelegate = null;
			m_FinishedDelegate = null;
			m_CreatingDirDelegate = null;
			m_ErrorcodeDelegate = null;
			m_SystemErrorCodeDelegate = null;
			m_SplitZipFileProgressDelegate = null;
			m_ZipFileInformationDelegate = null;
		}
	}
}
