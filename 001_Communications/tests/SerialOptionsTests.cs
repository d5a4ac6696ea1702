/*
 * Checks that SerialOptions survive a trip through text, which values CheckValid refuses, and that
 * its TypeConverter reads and writes both text and an InstanceDescriptor.
 */
using System;
using System.ComponentModel;
using System.ComponentModel.Design.Serialization;
using NUnit.Framework;
using Solrimex.Communications;

public class SerialOptionsTests
{
	[Test]
	public void TextRoundTripKeepsEveryOption()
	{
		// The expected text shows rts off and the other five flags on, in the order ToString
		// writes them, with 1.5 stop bits written as "1.5".
		SerialOptions options = new SerialOptions("/dev/ttyS0", 19200, Parity.Even, 7, CommStopBits.OnePointFive,
			true, true, true, true, true, false);
		string text = options.ToString();
		Assert.AreEqual("/dev/ttyS0@19200-even-7-1.5/dtr/cts-rts/dsr-dtr/485/xon-xoff", text);
		Assert.AreEqual(options, SerialOptions.FromString(text));
		Assert.AreEqual(CommStopBits.Two, SerialOptions.FromString("COM1@9600-none-8-2").StopBits);
		Assert.Throws<FormatException>(() => SerialOptions.FromString("COM1@9600-none-8-1/dtx"));
	}

	[Test]
	public void CheckValidRefusesWhatAPortCannotDo()
	{
		SerialOptions options = SerialOptions.FromString("COM1@9600-none-8-1");
		options.CheckValid();
		// The asserts show Odd parity refused with 8 data bits and accepted once DataBits is 7.
		options.Parity = Parity.Odd;
		Assert.Throws<ArgumentException>(options.CheckValid);
		options.DataBits = 7;
		options.CheckValid();
		options.BaudRate = 0;
		Assert.Throws<ArgumentOutOfRangeException>(options.CheckValid);
		// The DataBits setter itself throws for 9, before any CheckValid.
		Assert.Throws<ArgumentOutOfRangeException>(() => options.DataBits = 9);
	}

	[Test]
	public void ConverterReadsAndWritesText()
	{
		TypeConverter converter = TypeDescriptor.GetConverter(typeof(SerialOptions));
		SerialOptions options = (SerialOptions)converter.ConvertFrom("COM3@4800-mark-7-2/rts");
		Assert.AreEqual(Parity.Mark, options.Parity);
		Assert.IsTrue(options.EnableRts);
		Assert.AreEqual("COM3@4800-mark-7-2/rts", converter.ConvertTo(options, typeof(string)));
		// The InstanceDescriptor, when invoked, must build a value equal to the original.
		InstanceDescriptor descriptor = (InstanceDescriptor)converter.ConvertTo(options, typeof(InstanceDescriptor));
		Assert.AreEqual(options, descriptor.Invoke());
	}
}
