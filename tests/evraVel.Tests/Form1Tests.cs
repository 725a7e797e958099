using System;
using System.IO;
using System.Linq;
using System.Security.Cryptography;
using System.Text;
using System.Threading;
using System.Windows.Forms;
using CrtImplementationDetails;
using evraVel;
using Xunit;

// Drives evraVel's window as a user does. run.sh test puts the driver stand-in libftd2xx.so beside
// the program; its device is the file that FTD2XX_DEVICE names.
public class Form1Tests : IDisposable
{
	private readonly Form1 form = new Form1();
	private readonly string device = Path.GetTempFileName();
	private readonly System.Windows.Forms.Timer guard = new System.Windows.Forms.Timer { Interval = 5000 };

	public Form1Tests()
	{
		Environment.SetEnvironmentVariable("FTD2XX_DEVICE", device);
		form.Show();
		// A dialog that a test does not expect is closed, so the test fails rather than hangs.
		guard.Tick += delegate { Application.OpenForms.Cast<Form>().Where(f => f != form).ToList().ForEach(f => f.Close()); };
		guard.Start();
	}

	public void Dispose()
	{
		guard.Dispose();
		form.Close();
	}

	private T Part<T>(string name) where T : Control
	{
		return (T)form.Controls[name];
	}

	// Chooses the file in Mono's file dialog (its second combo box is the file name), from a timer.
	private void ChooseFile(string path)
	{
		var timer = new System.Windows.Forms.Timer { Interval = 200 };
		timer.Tick += delegate
		{
			Form dialog = Application.OpenForms[Application.OpenForms.Count - 1];
			if (dialog == form)
				return;
			timer.Stop();
			dialog.Controls.OfType<ComboBox>().ElementAt(1).Text = path;
			dialog.Controls.OfType<Button>().First(b => b.Text == "Open").PerformClick();
		};
		timer.Start();
		Part<Button>("OpenFileButton").PerformClick();
	}

	// Chooses a firmware file of count Intel HEX records, encrypted with the public half of key,
	// 100 bytes a block, and clicks Reflash; records holds the bytes that the records stand for.
	private void Reflash(int count, string key, out byte[] records)
	{
		var text = new StringBuilder();
		var rsa = new RSACryptoServiceProvider();
		rsa.FromXmlString(key);
		records = Enumerable.Range(0, count).SelectMany(r =>
		{
			byte[] record = { 4, (byte)(r >> 4), (byte)(r << 4), 0, (byte)r, 0xAB, 0xCD, 0x0F, 0 };
			record[8] = (byte)-record.Sum(b => b);
			text.Append(":" + BitConverter.ToString(record).Replace("-", "") + "\r\n");
			return record;
		}).ToArray();
		byte[] plain = Encoding.ASCII.GetBytes(text.ToString());
		string path = Path.GetTempPath() + "firmware " + Guid.NewGuid() + ".hex";
		File.WriteAllBytes(path, Enumerable.Range(0, (plain.Length + 99) / 100)
			.SelectMany(block => rsa.Encrypt(plain.Skip(block * 100).Take(100).ToArray(), false)).ToArray());
		ChooseFile(path);
		Part<Button>("btnReflash").PerformClick();
	}

	// Lets the window work (the reflash thread reaches it through Invoke) until done holds.
	private static bool PumpUntil(Func<bool> done)
	{
		for (int wait = 0; wait < 200 && !done(); wait++)
		{
			Application.DoEvents();
			Thread.Sleep(50);
		}
		return done();
	}

	private static readonly string ProgramKey = File.ReadAllText(Path.Combine(Application.StartupPath, "PrivateKey.xml"));

	// A device is opened by one at a time: it opens here only when the program has closed it.
	private static void AssertDeviceIsClosed()
	{
		uint handle = 0;
		Assert.Equal(0, Module1.FT_Open(0, ref handle));
		Module1.FT_Close(handle);
	}

	[Fact]
	public void StartShowsTheWindowWithItsControls()
	{
		Assert.True(form.Visible);
		Assert.Equal(new[] { "Close", "Reflash", "Open File", "Read Info" },
			new[] { "btnClose", "btnReflash", "OpenFileButton", "readinfo" }.Select(name => form.Controls[name].Text));
	}

	[Fact]
	public void OpenFileShowsTheChosenFile()
	{
		ChooseFile(device);
		Assert.Equal(device, Part<Label>("filenameString").Text);
	}

	[Fact]
	public void ReflashSendsEveryRecordInOrderAndFillsTheProgressBar()
	{
		byte[] records;
		Reflash(12, ProgramKey, out records);
		ProgressBar progress = Part<ProgressBar>("progressBar");

		Assert.True(PumpUntil(() => progress.Value == progress.Maximum));
		Assert.Equal(records, File.ReadAllBytes(device));
	}

	[Fact]
	public void ReflashOfAFileNotEncryptedWithTheKeyShowsTheDecryptErrorAndSendsNothing()
	{
		// Mono's RSA gives garbage rather than an error for about a third of the blocks of another
		// key, so the file has many blocks.
		byte[] records;
		Reflash(100, new RSACryptoServiceProvider(1024).ToXmlString(true), out records);
		TextBox info = Part<TextBox>("rfInfo");
		Assert.True(PumpUntil(() => info.Text != ""));
		Thread.Sleep(300);
		Assert.NotEqual("No FTDI device found", info.Text);
		Assert.Empty(File.ReadAllBytes(device));
	}

	[Fact]
	public void ReadInfoAndReflashWithNoDeviceSaySo()
	{
		Environment.SetEnvironmentVariable("FTD2XX_DEVICE", null);
		TextBox info = Part<TextBox>("rfInfo");
		Part<Button>("readinfo").PerformClick();
		Assert.Equal("No FTDI device found", info.Text);

		info.Text = "";
		byte[] records;
		Reflash(3, ProgramKey, out records);
		Assert.True(PumpUntil(() => info.Text != ""));
		Assert.Equal("No FTDI device found", info.Text);
	}

	[Fact]
	public void ReadInfoShowsTheDeviceDescriptionAndSerialNumberAndClosesIt()
	{
		Environment.SetEnvironmentVariable("FTD2XX_DESCRIPTION", "USB Reflash Adapter");
		Environment.SetEnvironmentVariable("FTD2XX_SERIAL", "FT4A7Q2B");
		Part<Button>("readinfo").PerformClick();
		Assert.Equal("Description: USB Reflash Adapter" + Environment.NewLine + "Serial number: FT4A7Q2B",
			Part<TextBox>("rfInfo").Text);
		AssertDeviceIsClosed();
	}

	[Theory]
	[InlineData(true)]
	[InlineData(false)]
	public void CloseDuringAReflashStopsItAndClosesTheDeviceAndTheWindow(bool closeButton)
	{
		byte[] records;
		Reflash(300, ProgramKey, out records);
		Assert.True(PumpUntil(() => new FileInfo(device).Length > 0));
		if (closeButton)
			Part<Button>("btnClose").PerformClick();
		else
			form.Close();
		// The quit message that Application.Exit leaves, which would end the next dialog, is taken here.
		Application.DoEvents();

		Assert.True(form.IsDisposed);
		long sent = new FileInfo(device).Length;
		Thread.Sleep(300);
		Assert.Equal(sent, new FileInfo(device).Length);
		Assert.True(sent < records.Length);
		AssertDeviceIsClosed();
	}

	[Fact]
	public void ModuleUninitializerRunsTheHandlersLastAddedFirstWhenTheDomainUnloads()
	{
		string log = Path.GetTempFileName();
		AppDomain domain = AppDomain.CreateDomain("unloaded", null, AppDomain.CurrentDomain.SetupInformation);
		domain.SetData("log", log);
		domain.DoCallBack(AddTwoHandlers);
		Assert.Equal("", File.ReadAllText(log));
		AppDomain.Unload(domain);
		Assert.Equal("second first ", File.ReadAllText(log));
	}

	private static void AddTwoHandlers()
	{
		string log = (string)AppDomain.CurrentDomain.GetData("log");
		ModuleUninitializer._ModuleUninitializer.AddHandler((sender, e) => File.AppendAllText(log, "first "));
		ModuleUninitializer._ModuleUninitializer.AddHandler((sender, e) => File.AppendAllText(log, "second "));
	}
}
