using System;
using System.ComponentModel;
using System.Text;
using System.Text.RegularExpressions;


namespace Solrimex.Communications
{
	public abstract class Connection : System.ComponentModel.Component
	{
		/// <summary>
		/// Handle for the serial port
		/// </summary>
		public abstract IntPtr Handle {get;}

		/// <summary>
		/// Reads a number of bytes from stream and writes them to a byte 
		/// array
		/// </summary>
		public abstract int Read(byte[] buffer, int offset, int count);

		/// <summary>
		/// Writes a number of bytes from a byte array to the stream
		/// </summary>
		public abstract int Write(byte[] buffer, int offset, int count);

		/// <summary>
		/// Peeks at the next available character on the stream
		/// </summary>
		public abstract int Peek();

		/// <summary>
		/// Retruns the number of available bytes to be 
		/// read on the stream
		/// </summary>
		public abstract int Available {get;}

		/// <summary>
		/// Read timeout
		/// </summary>
		public abstract int ReadTimeOut {get; set;}

		/// <summary>
		/// Write timeout
		/// </summary>
		public abstract int WriteTimeOut {get; set;}

		/// <summary>
		/// Opens the current stream
		/// </summary>
		public abstract void Open();

		/// <summary>
		/// Returns true if the connection is open, 
		/// otherwise false.
		/// </summary>
		public abstract bool IsOpen {get;}

		/// <summary>
		/// Closes the current stream
		/// </summary>
		public abstract void Close();

		/// <summary>
		/// Flush the connection
		/// </summary>
		public abstract void Flush(bool discard);

		/// <summary>
		/// Encoding method used for strings
		/// </summary>
		private Encoding encoding;

		[BrowsableAttribute(false)]
		public System.Text.Encoding Encoding 
		{
			get
			{return encoding;}

			set
			{encoding = value;}
		}

		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;

		protected Connection()
		{
			InitializeComponent();
		}

		private void InitializeComponent()
		{
			encoding = new ASCIIEncoding();
			waitMethod = WaitMethod.Epsilon;
		}

		#region Reading and writing strings

		public string Read( int count)
		{
			byte[] buffer = new byte[count];

			int bytes = this.Read(buffer, 0, count);

			// Decodes only the bytes actually read, which may be fewer than count.
			return encoding.GetString(buffer, 0, bytes);
		}

		private WaitMethod waitMethod;

		[CategoryAttribute("Behavior")]
		[BrowsableAttribute(true)]
		public WaitMethod WaitMethod
		{
			get {return waitMethod;}
			set {waitMethod = value;}
		}

		/// <summary>
		/// Reads the next character from the stream
		/// </summary>
		public virtual int Read()
		{
			byte[] oneByteBuffer = new byte[1];
			// A zero-byte read is reported as -1, the end-of-stream value ReadLine and ReadUntil
			// stop on.
			if(this.Read(oneByteBuffer, 0, 1) == 0)
				return -1;
			else
				return oneByteBuffer[0];
		}

		public string ReadLine()
		{
			StringBuilder sb = new StringBuilder();
			bool done = false;
			while(!done)
			{
				int n = Read();
				switch(n)
				{
					// End of stream returns whatever was gathered so far, so an empty string can
					// mean either a blank line or no data.
					case -1:
						done = true;
						break;
					case '\n':
						done = true;
						break;
					case '\r':
						// Treats "\r\n" as one terminator by consuming the '\n'; a lone '\r' also
						// ends the line.
						if(Peek()=='\n')
							Read();
						done = true;
						break;
					default:
						// Each byte becomes one char, so only single-byte text reads correctly
						// here, unlike Read(int) which uses Encoding.
						sb.Append((char)n);
						break;
				}
			}
			return sb.ToString();
		}

		public string ReadUntil(int maxCount, string match, ref bool found)
		{
			found = false;
			Regex r = new Regex(Regex.Escape(match),RegexOptions.IgnoreCase);

			// The capacity cap is maxCount, so maxCount must be at least 1 (and not negative) or
			// construction throws. With maxCount 100 the initial capacity is 10.
			StringBuilder sb = new StringBuilder(maxCount/10, maxCount);
			bool done = false;
			while(!done)
			{
				if(sb.Length >= maxCount)
				{
					done = true;
					continue;
				}

				int n = Read();
				if(n == -1)
				{
					done = true;
					continue;
				}

				sb.Append((char)n);

				// The regex built above is never consulted; the match is a literal, case-sensitive
				// suffix test. The test runs after every character, so a short reply ending in the
				// match stops reading at once.
				if(sb.ToString().EndsWith(match))
				{
					done = true;
					found = true;
				}
			}
			return sb.ToString();
		}

		public string ReadUntil(int maxCount, string[] matches, ref int matchIndex)
		{
			matchIndex = -1;

			StringBuilder sb = new StringBuilder(maxCount/10, maxCount);

			bool done = false;
			while(!done)
			{
				if(sb.Length >= maxCount)
				{
					done = true;
					continue;
				}

				int n = Read();
				if(n == -1)
				{
					done = true;
					continue;
				}

				sb.Append((char)n);

				// Matches are tried in array order and the first suffix hit wins, so put a longer
				// match before any shorter one that it ends with.
				for(int i=0;!done && i<matches.Length; i++)
				{
					if(sb.ToString().EndsWith(matches[i]))
					{
						done = true;
						matchIndex = i;
					}
				}
			}
			return sb.ToString();
		}

		#endregion
		public void Write(string text)
		{
			byte[] buffer = encoding.GetBytes(text);

			this.Write(buffer, 0, buffer.Length);
		}

		/// <summary>
		/// Writes a byte to the stream.
		/// </summary>
		public virtual void Write(byte b)
		{
			byte[] oneByteBuffer = new byte[1] {b};

			this.Write(oneByteBuffer, 0, 1);
		}

		public void Flush()
		{
			// Keeps pending data rather than discarding it.
			Flush(false);
		}

		private void CreateContainer()
		{
			components = new System.ComponentModel.Container();
		}
	}
}
