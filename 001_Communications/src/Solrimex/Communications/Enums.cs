namespace Solrimex.Communications
{
	/// <summary>
	/// The type of parity checking of a serial connection.
	/// </summary>
	public enum Parity
	{
		None,
		Odd,
		Even,
		Mark,
		Space
	}

	/// <summary>
	/// The number of stop bits of a serial connection.
	/// </summary>
	public enum CommStopBits
	{
		One,
		OnePointFive,
		Two
	}

	/// <summary>
	/// How a connection waits for incoming data: Epsilon looks again after the shortest pause,
	/// Event sleeps until the port signals data.
	/// </summary>
	public enum WaitMethod
	{
		Epsilon,
		Event
	}
}
