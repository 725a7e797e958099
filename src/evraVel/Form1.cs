/*
 * A Windows Forms tool that reflashes a device through the FTDI functions wrapped by Module1, or
 * reads its description and serial number. After the user picks a file, btnReflash starts a worker
 * thread. The worker RSA-decrypts the file with a private key read from beside the executable,
 * turns each record into a byte packet and writes the packets, updating the progress bar through
 * Invoke. bContinue, the shared readerEvent and Module1.ftHandle are shared by the UI thread and
 * the worker. StopThread clears bContinue and signals the event so the write loop ends.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;
using System.Threading;
using System.IO;
using System.Text;
using System.Security.Cryptography;
 
namespace evraVel
{
	/// <summary>
	/// Summary description for Form1.
	/// </summary>

	public partial class Form1 : System.Windows.Forms.Form
	{
		public evraVel.RfList	PacketList;
		private System.Windows.Forms.Button btnClose;
		private System.Windows.Forms.Button btnReflash;
		private System.Threading.Thread thrdReader;
		private bool bContinue;
		private bool twoWireComm;
		private uint dwOpenFlags;
		private ManualResetEvent	ev;
		private Stream	rfStream;
		private System.Windows.Forms.OpenFileDialog openFileDialog1;
		private System.Windows.Forms.Button OpenFileButton;
		private System.Windows.Forms.Label filenameString;
		private System.Windows.Forms.ProgressBar progressBar;
		private System.Windows.Forms.Button readinfo;
		private System.Windows.Forms.TextBox rfInfo;
		private System.Windows.Forms.Label filenameConst;
		private System.Windows.Forms.Label readInfoConst;
		private System.Windows.Forms.Label progressConst;
		private System.ComponentModel.Container components = null;
		private const string NoDevice = "No FTDI device found";

		public Form1()
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
		}

		/// <summary>
		/// Turns the two ASCII hex digits at data into one byte and overwrites both digits in
		/// place. Digits of 'A' and above lose 7 more so that they follow '9'. For "3A", 0x33
		/// becomes 3, giving a high nibble of 0x30, and 0x41 becomes 0x3A and then 0x0A, so the
		/// result is 0x3A.
		/// </summary>
		unsafe private int AsciiToHex(sbyte * data)
		{
			if(*data >= 'A')
				*data = (sbyte)(*data-7);

			*data = (sbyte)(*data - 0x30);

			int highNibble = *data<<4;
			if(*(data+1) >= 'A')
				*(data+1) = (sbyte)(*(data+1) - 0x7);

			*(data+1) = (sbyte)(*(data+1) - 0x30);

			return *(data+1) | highNibble;
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			// The worker thread is stopped before the components it updates are disposed.
			StopThread();

			if( disposing )
			{
				if( components != null )
					components.Dispose();
			} 

			base.Dispose( disposing );
		}

		private void ButtonCancel_Click(object sender, EventArgs e)
        {
			if(Module1.ftHandle != 0)
				Module1.FT_Close(Module1.ftHandle);
			
			Application.Exit();
		}

		private void ClosePort()
        {
			if(Module1.ftHandle == 0)
				return;

			if(twoWireComm)
			{
				Module1.FT_SetBitMode(Module1.ftHandle, 240, FTDI.FT_BIT_MODES.FT_BIT_MODE_RESET);
			}
						
			Module1.FT_Close(Module1.ftHandle);

			// Clearing the handle makes a second call return early at the check above.
			Module1.ftHandle = 0;
		}

		private void StopThread()
		{
			bContinue = false;
			if(Module1.readerEvent != null)
				Module1.SetEvent(Module1.readerEvent);

			if ((thrdReader != null) && thrdReader.IsAlive)
			{
				// The worker gets one second to notice bContinue or the signalled event before it
				// is aborted.
				if (!thrdReader.Join(new TimeSpan(0,0,1)))
				{
					// Nope, it's still alive!
					thrdReader.Abort();
				}
			}
		}

		void StartThread()
		{
			thrdReader = new Thread(new ThreadStart(ReflashProc));
			bContinue = true;
			thrdReader.Start();

			// Yield the CPU
			while(!thrdReader.IsAlive){}
			// The UI thread waits until the worker is running, then waits a further second before
			// returning.
			Thread.Sleep(1000);
		}

		private void OpenFileButton_Click(object sender, System.EventArgs e)
		{
			openFileDialog1.ShowDialog();
			filenameString.Text = openFileDialog1.FileName;
		}

		private void btnReflash_Click(object sender, System.EventArgs e)
		{
			if(openFileDialog1.FileName == "")
				return;

			rfStream = openFileDialog1.OpenFile();
			ev = new ManualResetEvent(false);
			// Storing the event in Module1.readerEvent lets StopThread signal it.
			Module1.readerEvent = ev;
			StartThread();
		}

		/// <summary>
		/// The reflash thread: decrypts the file in rfStream, makes one packet of each Intel HEX
		/// record and writes the packets in order to the first device, moving progressBar along.
		/// </summary>
		unsafe private void ReflashProc()
		{
			byte[] encryptedData = new byte[rfStream.Length];
			rfStream.Read(encryptedData, 0, encryptedData.Length);
			rfStream.Close();
			string privateKeyText = File.ReadAllText(Path.Combine(Application.StartupPath, "PrivateKey.xml"));
			// Leaves room for one 128-byte output block per 128-byte input block, plus one spare
			// block. A 300-byte file is read as three blocks (128, 128 and 44 bytes) and gets
			// (2+1)*128 = 384 bytes.
			byte[] decryptedData = new byte[(encryptedData.Length / 128 + 1) * 128];
			int bufferLen = 0;

			// Decrypt reports a failure in rfInfo, so it runs on the UI thread.
			Invoke((MethodInvoker)delegate
			{
				int length;
				Decrypt(privateKeyText, encryptedData, decryptedData, &length);
				bufferLen = length;
			});
			// Decrypt leaves the length at 0 when it fails, so nothing is sent.
			if(bufferLen == 0)
				return;

			PacketList = new RfList();
			foreach(string line in Encoding.ASCII.GetString(decryptedData, 0, bufferLen).Split('\n'))
			{
				string record = line.Trim();
				if(!record.StartsWith(":"))
					continue;

				byte[] digits = Encoding.ASCII.GetBytes(record.Substring(1));
				// Each pair of digits after the colon becomes one byte, and an odd last digit is
				// dropped.
				byte[] packet = new byte[digits.Length / 2];
				fixed(byte * data = digits)
				{
					for(int i = 0; i < packet.Length; i++)
						packet[i] = (byte)AsciiToHex((sbyte *)data + 2 * i);
				}
				PacketList.Add(packet);
			}

			if(Module1.FT_Open(0, ref Module1.ftHandle) != 0)
			{
				Invoke((MethodInvoker)delegate { rfInfo.Text = NoDevice; });
				return;
			}

			try
			{
				for(int sent = 0; sent < PacketList.Count && bContinue; )
				{
					uint written = 0;
					Module1.FT_Write(Module1.ftHandle, PacketList[sent], (uint)PacketList[sent].Length, ref written);
					sent++;
					// Progress is scaled to the bar's range. With Maximum 100 and 12 packets, the
					// third write sets 3*100/12 = 25.
					Invoke((MethodInvoker)delegate { progressBar.Value = sent * progressBar.Maximum / PacketList.Count; });

					// StopThread sets the event, so the wait ends at once when the reflash is stopped.
					ev.WaitOne(10);
				}
			}
			finally
			{
				// The port is closed whether the loop finishes, is stopped or throws.
				ClosePort();
			}
		}

		private void readinfo_Click(object sender, System.EventArgs e)
		{
			if(Module1.FT_Open(0, ref Module1.ftHandle) != 0)
			{
				rfInfo.Text = NoDevice;
				return;
			}

			uint type = 0, id = 0;
			byte[] serialNumber = new byte[16];
			byte[] description = new byte[64];
			Module1.FT_GetDeviceInfo(Module1.ftHandle, ref type, ref id, serialNumber, description, IntPtr.Zero);
			// Device info is read into fixed 16- and 64-byte buffers, and each string is cut at
			// its first NUL.
			rfInfo.Text = "Description: " + Encoding.ASCII.GetString(description).Split('\0')[0] + Environment.NewLine
				+ "Serial number: " + Encoding.ASCII.GetString(serialNumber).Split('\0')[0];
			ClosePort();
		}

		private void filename_Click(object sender, System.EventArgs e)
		{
		
		}

		private void label1_Click(object sender, System.EventArgs e)
		{
		
		}

		unsafe private void Decrypt(string privateKeyText, byte[] encryptedData, byte[] decryptedData, int *bufferLen)
		{
			try
			{
				*bufferLen = 0;
				int lengthRead = 0;
				int lengthDataRead = 0;
				byte[] data;
				int actualLength;
				byte[] Message;

				// Define a new RSA key with the private key information.
				CspParameters cspParams = new CspParameters();
				cspParams.ProviderType = 1;  //PROV_RSA_FULL
				RSACryptoServiceProvider rsa = new RSACryptoServiceProvider(cspParams);

				rsa.FromXmlString(privateKeyText);

				do
				{
					Message = new byte [128];
					Array.Clear(Message, 0, 128);
					// Each input block is 128 bytes, except that the last may be shorter; that
					// block is zero-padded because Message starts cleared.
					actualLength = 128;

					if(lengthRead + 128 > encryptedData.Length)
						actualLength = encryptedData.Length - lengthRead; 

					Array.Copy(encryptedData, lengthRead, Message, 0, actualLength);

					// false selects PKCS#1 v1.5 padding rather than OAEP.
					data = rsa.Decrypt(Message, false);
					
					Array.Copy(data, 0, decryptedData, lengthDataRead, data.Length);
					lengthDataRead += data.Length;
					lengthRead += actualLength;

				}
				while(lengthRead < encryptedData.Length);

				*bufferLen = lengthDataRead;
			}
			catch( Exception ex )
			{
				// Any failure is shown in rfInfo, and the output length keeps the 0 set at the
				// start.
				rfInfo.Text = ex.Message;
			}
		}

		private void rfInfo_TextChanged(object sender, System.EventArgs e)
		{
		
		}

		private void progressBar_Click(object sender, System.EventArgs e)
		{
		
		}
	}
}
