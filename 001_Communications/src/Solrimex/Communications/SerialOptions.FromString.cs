/*
 * Parses the text form of serial options: the port name before the last '@', then baud rate,
 * parity, data bits and stop bits separated by '-', then flags separated by '/'.
 */
using System;
using System.Globalization;

namespace Solrimex.Communications
{
	public partial struct SerialOptions
	{
		/// <summary>
		/// Reads options back from the text that ToString writes, for example
		/// "COM1@9600-none-8-1/dtr/rts". Flags that are not named are off.
		/// </summary>
		public static SerialOptions FromString(string text)
		{
			// Only the last '@' splits name from settings, so a name with '@' stays whole; with no
			// '@', at is -1 and Substring(0, -1) below throws.
			int at = text.LastIndexOf('@');
			string[] parts = text.Substring(at + 1).Split('/');
			string[] settings = parts[0].Split('-');
			SerialOptions options = new SerialOptions();
			options.PortName = text.Substring(0, at);
			options.BaudRate = int.Parse(settings[0], CultureInfo.InvariantCulture);
			options.Parity = ParseParity(settings[1]);
			options.DataBits = int.Parse(settings[2], CultureInfo.InvariantCulture);
			// Only "1.5" and "2" are matched, so "1" and any other text give One.
			switch (settings[3])
			{
				case "1.5": options.StopBits = CommStopBits.OnePointFive; break;
				case "2": options.StopBits = CommStopBits.Two; break;
				default: options.StopBits = CommStopBits.One; break;
			}
			// Index 0 holds the settings, so flags start at 1: for "/dtr/cts-rts" EnableDtr and
			// FlowControlCtsRts are set, and "cts-rts" stays whole because the split is on '/'.
			for (int i = 1; i < parts.Length; i++)
			{
				switch (parts[i])
				{
					case "dtr": options.EnableDtr = true; break;
					case "rts": options.EnableRts = true; break;
					case "cts-rts": options.FlowControlCtsRts = true; break;
					case "dsr-dtr": options.FlowControlDsrDtr = true; break;
					case "485": options.FlowControlRs485 = true; break;
					case "xon-xoff": options.FlowControlXonXoff = true; break;
					default: throw new FormatException("Unknown serial option: " + parts[i]);
				}
			}
			return options;
		}
	}
}
