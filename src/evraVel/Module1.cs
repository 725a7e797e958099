using System;
using System.Runtime.InteropServices;
using System.Threading;

namespace evraVel
{
	/// <summary>
	/// The FTDI D2XX driver's calls, the open device and the reader's wake event.
	/// </summary>
	public class Module1
	{
		/// <summary>The open device's handle; 0 when none is open.</summary>
		public static uint ftHandle;

		/// <summary>The event that the reflash thread waits on between packets.</summary>
		public static EventWaitHandle readerEvent;

		[DllImport("ftd2xx.dll")]
		public static extern int FT_Open(int deviceNumber, ref uint handle);

		[DllImport("ftd2xx.dll")]
		public static extern int FT_Close(uint handle);

		[DllImport("ftd2xx.dll")]
		public static extern int FT_SetBitMode(uint handle, byte mask, byte mode);

		[DllImport("ftd2xx.dll")]
		public static extern int FT_Write(uint handle, byte[] buffer, uint bytesToWrite, ref uint bytesWritten);

		[DllImport("ftd2xx.dll")]
		public static extern int FT_GetDeviceInfo(uint handle, ref uint type, ref uint id, byte[] serialNumber, byte[] description, IntPtr dummy);

		public static bool SetEvent(EventWaitHandle handle)
		{
			return handle.Set();
		}
	}
}
