using System.Collections.Generic;

namespace evraVel
{
	/// <summary>
	/// The packets of a reflash, one byte array each, in the order they are sent.
	/// </summary>
	public class RfList : List<byte[]>
	{
	}
}
