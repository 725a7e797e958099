namespace evraVel
{
	/// <summary>
	/// Values of the FTDI D2XX driver.
	/// </summary>
	public class FTDI
	{
		public class FT_BIT_MODES
		{
			public const byte FT_BIT_MODE_RESET = 0;
		}
	}
}
