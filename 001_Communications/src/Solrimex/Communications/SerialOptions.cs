using System;
using System.ComponentModel;
using System.Globalization;
using System.ComponentModel.Design.Serialization;
using System.Reflection;
using System.Runtime.InteropServices;
using Solrimex.Communications;

namespace Solrimex.Communications
{
	/// <summary>
	/// The serial options that are used when opening a serial port.
	/// </summary>
	[ComVisible(false)]
	[Serializable]
	[TypeConverter(typeof(SerialOptionsConverter))]
	public partial struct SerialOptions
	{
		private string portName;
		private int baudRate;
		private Parity parity;
		private int dataBits;
		private CommStopBits stopBits;
		private bool flowControlXonXoff;
		private bool flowControlDsrDtr;
		private bool flowControlCtsRts;
		private bool flowControlRs485;
		private bool enableDtr;
		private bool enableRts;

		/// <summary>
		/// Constructs a new serial options object based on a copy.
		/// </summary>
		/// <param name="copy">the SerialOptions object to copy.</param>
		public SerialOptions(SerialOptions copy)
		{
			portName = copy.PortName;
			baudRate = copy.BaudRate;
			parity = copy.Parity;
			dataBits = copy.DataBits;
			stopBits = copy.StopBits;
			flowControlXonXoff = copy.FlowControlXonXoff;
			flowControlDsrDtr = copy.FlowControlDsrDtr;
			flowControlCtsRts = copy.FlowControlCtsRts;
			flowControlRs485 = copy.FlowControlRs485;
			enableDtr = copy.EnableDtr;
			enableRts = copy.EnableRts;
		}
		/// <summary>
		/// Constructs a new serial options object.
		/// </summary>
		public SerialOptions(string portName, int baudRate, Parity parity, int dataBits, CommStopBits stopBits,
			bool flowControlDsrDtr, bool flowControlXonXoff, bool flowControlCtsRts, bool flowControlRs485,
			bool enableDtr, bool enableRts)
		{
			this.portName = portName;
			this.baudRate = baudRate;
			this.parity = parity;
			this.dataBits = dataBits;
			this.stopBits = stopBits;
			this.flowControlXonXoff = flowControlXonXoff;
			this.flowControlDsrDtr = flowControlDsrDtr;
			this.flowControlCtsRts = flowControlCtsRts;
			this.flowControlRs485 = flowControlRs485;
			this.enableDtr = enableDtr;
			this.enableRts = enableRts;
		}

		/// <summary>
		/// The name of the communications port used to make the connection.
		/// </summary>
		[DefaultValue("COM1")]
		[Description("The name of the communications port used to make the connection.")]
		[Category("Behavior")]
		[Browsable(true)]
		public string PortName
		{
			get { return portName; }
			set { portName = value; }
		}

		/// <summary>
		/// The communications speed of the connection.
		/// </summary>
		[DefaultValue(115200)]
		[Description("The communications speed of the connection.")]
		[Category("Behavior")]
		[Browsable(true)]
		public int BaudRate
		{
			get { return baudRate; }
			set { baudRate = value; }
		}

		/// <summary>
		/// The type of parity checking that is performed.
		/// </summary>
		[DefaultValue(Parity.None)]
		[Description("The type of parity checking that is performed.")]
		[Category("Behavior")]
		[Browsable(true)]
		public Parity Parity
		{
			get { return parity; }
			set { parity = value; }
		}

		/// <summary>
		/// The number of bits in each byte that is transmitted or received (5,6,7, or 8)`.
		/// </summary>
		[DefaultValue(8)]
		[Description("The number of bits in each byte that is transmitted or received (5,6,7, or 8)`.")]
		[Category("Behavior")]
		[Browsable(true)]
		public int DataBits
		{
			get { return dataBits; }
			set
			{
				if (value < 5)
					throw new ArgumentOutOfRangeException(nameof(value), "Data bits must be 5 to 8");
				if (value > 8)
					throw new ArgumentOutOfRangeException(nameof(value), "Data bits must be 5 to 8");
				dataBits = value;
			}
		}
		
		/// <summary>
		/// The number of stopbits to use.
		/// </summary>
		[DefaultValue(CommStopBits.One)]
		[Description("The number of stopbits to use.")]
		[Category("Behavior")]
		[Browsable(true)]
		public CommStopBits StopBits
		{
			get { return stopBits; }
			set { stopBits = value; }
		}

		/// <summary>
		/// Whether Xon and Xoff characters should be used for handshaking.
		/// </summary>
		[DefaultValue(false)]
		[Description("Whether Xon and Xoff characters should be used for handshaking.")]
		[Category("Behavior")]
		[Browsable(true)]
		public bool FlowControlXonXoff
		{
			get { return flowControlXonXoff; }
			set { flowControlXonXoff = value; }
		}

		/// <summary>
		/// Whether DSR and DTR signals should be used for handshaking.
		/// </summary>
		[DefaultValue(false)]
		[Description("Whether DSR and DTR signals should be used for handshaking.")]
		[Category("Behavior")]
		[Browsable(true)]
		public bool FlowControlDsrDtr
		{
			get { return flowControlDsrDtr; }
			set { flowControlDsrDtr = value; }
		}

		/// <summary>
		/// Whether CTS and RTS signals should be used for handshaking.
		/// </summary>
		[DefaultValue(true)]
		[Description("Whether CTS and RTS signals should be used for handshaking.")]
		[Category("Behavior")]
		[Browsable(true)]
		public bool FlowControlCtsRts
		{
			get { return flowControlCtsRts; }
			set { flowControlCtsRts = value; }
		}

		/// <summary>
		/// Whether this is a RS485 connection (else it is an RS232).
		/// </summary>
		[DefaultValue(false)]
		[Description("Whether this is a RS485 connection (else it is an RS232).")]
		[Category("Behavior")]
		[Browsable(true)]
		public bool FlowControlRs485
		{
			get { return flowControlRs485; }
			set { flowControlRs485 = value; }
		}

		/// <summary>
		/// Whether the DTR signal should be enabled.
		/// </summary>
		[DefaultValue(true)]
		[Description("Whether the DTR signal should be enabled.")]
		[Category("Behavior")]
		[Browsable(true)]
		public bool EnableDtr
		{
			get { return enableDtr; }
			set { enableDtr = value; }
		}

		/// <summary>
		/// Whether the RTS signal should be enabled.
		/// </summary>
		[DefaultValue(true)]
		[Description("Whether the RTS signal should be enabled.")]
		[Category("Behavior")]
		[Browsable(true)]
		public bool EnableRts
		{
			get { return enableRts; }
			set { enableRts = value; }
		}

		private static Parity ParseParity(string str)
		{
			switch(str.ToLower(CultureInfo.InvariantCulture))
			{
				case "even": return Parity.Even;
				case "mark": return Parity.Mark;
				case "none": return Parity.None;
				case "odd": return Parity.Odd;
				case "space": return Parity.Space;
				default: return Parity.None;
			}
		}

		private static string ToString(Parity parity)
		{
			switch(parity)
			{
				case Parity.Odd: return "odd";
				case Parity.Mark: return "mark";
				case Parity.Space: return "space";
				case Parity.Even: return "even";
				case Parity.None: return "none";
				default: return "Unknown";
			}
		}

		/// <summary>
		/// Checks to see if the options are valid for opening a port.
		/// </summary>
		public void CheckValid()
		{
			if (BaudRate < 1)
				throw new ArgumentOutOfRangeException("Baud Rate must be greater than 0 bits per second.");
			if (DataBits < 5)
				throw new ArgumentOutOfRangeException(nameof(DataBits), "Data Bits must be at least 5.");
			if (Parity != Parity.None && DataBits == 8)
				throw new ArgumentException("8 Data bits with parity is not supported.");
			if (DataBits > 8)
				throw new ArgumentOutOfRangeException(nameof(DataBits), "Data Bits must be no more than 8.");
		}

		/// <summary>
		/// Pretty printing.
		/// </summary>
		public override string ToString()
		{
			string retVal = PortName +  "@" 
				+ BaudRate.ToString(new NumberFormatInfo()) + "-" 
				+ ToString(this.Parity) + "-" 
				+ DataBits.ToString(new NumberFormatInfo()) + "-";
			double stopBits = 1;
			switch(StopBits)
			{
					case CommStopBits.Two: stopBits = 2; break;
					case CommStopBits.OnePointFive: stopBits = 1.5; break;
			}
			retVal += stopBits.ToString(new NumberFormatInfo());
			if (enableDtr)
				retVal +="/dtr";
			if (enableRts)
				retVal += "/rts";
			if (flowControlCtsRts)
				retVal += "/cts-rts";
			if (flowControlDsrDtr)
				retVal += "/dsr-dtr";
			if (flowControlRs485)
				retVal += "/485";
			if (flowControlXonXoff)
				retVal += "/xon-xoff";
			return retVal;
		}
	}
}

/// <summary>
/// This converter converts to and from serial options objects and strings. 
/// </summary>
class SerialOptionsConverter : ExpandableObjectConverter
{
	public override bool CanConvertFrom(ITypeDescriptorContext context, Type sourceType)
	{
		if (sourceType == typeof(string)) 
			return true;
		return base.CanConvertFrom(context, sourceType);
	}

	public override bool CanConvertTo(ITypeDescriptorContext context, Type destinationType)
	{
		if (destinationType == typeof(InstanceDescriptor)) 
			return true;
		return base.CanConvertTo(context, destinationType);
	}

	public override object ConvertFrom(ITypeDescriptorContext context, CultureInfo culture, object value)
	{
		if (value is string)
			return SerialOptions.FromString((string)value);
		return base.ConvertFrom(context, culture, value);

	}

	public override object ConvertTo(ITypeDescriptorContext context, CultureInfo culture, object value,
		Type destinationType)
	{
		if (destinationType == typeof(string)) 
		{
			return ((SerialOptions)value).ToString();
		}
		if (destinationType == typeof(InstanceDescriptor)) 
		{
			Type[] ctorParams = new Type[]  
			{ 
				typeof(string), 
				typeof(int), 
				typeof(Parity), 
				typeof(int), 
				typeof(CommStopBits),
				typeof(bool), 
				typeof(bool),  
				typeof(bool),  
				typeof(bool), 
				typeof(bool), 
				typeof(bool) 
			};

			ConstructorInfo ctor = typeof(SerialOptions).GetConstructor(ctorParams);

			SerialOptions o = (SerialOptions)value;

			object[] values = new object[]  
			{ 
				o.PortName,
				o.BaudRate,
				o.Parity,
				o.DataBits,
				o.StopBits,
				o.FlowControlDsrDtr,
				o.FlowControlXonXoff,
				o.FlowControlCtsRts,
				o.FlowControlRs485,
				o.EnableDtr,
				o.EnableRts
			};

			return new InstanceDescriptor(ctor, values);
		}

		return base.ConvertTo(context, culture, value, destinationType);
	}

}
