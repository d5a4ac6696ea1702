using System;
using Solrimex.Communications;

/// <summary>
/// Opens the port described by an options string (first argument, by default
/// "COM1@9600-none-8-1"), writes a line, then reads the answer: one line with ReadLine and the
/// rest up to "OK" with ReadUntil.
/// </summary>
class Program
{
	static int Main(string[] args)
	{
		using (SerialConnection port = new SerialConnection())
		{
			port.Options = SerialOptions.FromString(args.Length > 0 ? args[0] : "COM1@9600-none-8-1");
			port.ReadTimeOut = 10000;
			port.Open();
			Console.WriteLine("Opened " + port.Options);
			port.Write("AT\r\n");
			Console.WriteLine("ReadLine: " + port.ReadLine());
			bool found = false;
			string rest = port.ReadUntil(100, "OK", ref found);
			Console.WriteLine("ReadUntil: " + rest.Trim() + (found ? " (found OK)" : " (no OK)"));
			port.Close();
			return found ? 0 : 1;
		}
	}
}
