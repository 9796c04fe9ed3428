/*
 * Exercises GPRConfiguration from C#. The editor builds a RadarConfiguration, DOMWriter writes a
 * System.Xml document wrapped in Poco nodes to a file, and RadarConfigurationReader parses XML
 * into a GPR_System_Configuration returned through a GCHandle. Both reader tests go through the
 * Read helper, which unwraps the handle and collects the reader's last error text. The sample file
 * is looked up in a Data folder beside the test assembly.
 */
using System.Globalization;
using System.IO;
using System.Runtime.InteropServices;
using System.Text;
using System.Threading;
using System.Xml;
using GPRConfiguration;
using GPRConfigurationNET;
using Xunit;

namespace GPR.CsTests
{
    public class GPRConfigurationTests
    {
        [Fact]
        public void EditorBuildsAConfigurationThatReadsBackAndResets()
        {
            var config = new RadarConfiguration();
            var editor = new RadarConfigurationEditor(config);
            var antenna = new Antenna(1);
            antenna.setDADID(1);
            var channel = new Channel(1, 1);
            channel.setTx(1, 1);
            channel.setRx(1, 2);
            var encoder = new GPRConfiguration.Encoder();
            encoder.setStep(0.02f);
            editor.setName("EDITED");
            editor.addDAD(new DAD(1));
            editor.addChannel(channel);
            // A DAD and a channel alone do not make the configuration valid; it becomes valid only
            // after the antenna, encoder and GPS are added.
            Assert.False(config.isValid());
            editor.addAntenna(antenna);
            editor.addEncoder(encoder);
            editor.addGPS(new GPRConfiguration.GPS());

            Assert.True(config.isValid());
            Assert.Equal(1, config.getDADs()[1].getID());
            // The configuration keeps the very Antenna object that was passed in, looked up by ID
            // 1.
            Assert.Same(antenna, config.getAntennas()[1]);
            // The channel reports DAD 1 even though setDADID is never called on it.
            Assert.Equal(1, config.getChannels()[1].getDADID());
            Assert.Equal(0.02f, config.getEncoder().getStep());

            // reset empties the channels, drops validity and sets the type back to Standard, but
            // the encoder step of 0.02 survives it.
            config.reset();
            Assert.False(config.isValid());
            Assert.Empty(config.getChannels());
            Assert.Equal(RadarConfiguration.ConfigurationType.Standard, config.getType());
            Assert.Equal(0.02f, config.getEncoder().getStep());
        }

        [Fact]
        public void DOMWriterWritesTheDocumentToAFile()
        {
            var doc = new XmlDocument();
            // Covers every node kind Node.of distinguishes, giving the root six children in order:
            // DAD, Channel, the comment, Text, Data (CDATA) and the processing instruction.
            doc.LoadXml("<GPR_System_Configuration Name=\"A\"><DAD IPAddress=\"127.0.0.1\" PRF=\"400\"/><Channel/>" +
                        "<!--note--><Text>a &amp; b</Text><Data><![CDATA[<x>]]></Data><?step one?></GPR_System_Configuration>");
            // GetTempFileName creates an empty file, which write then replaces.
            string path = Path.GetTempFileName();

            new DOMWriter().write(path, Poco.XML.Node.of(doc));

            var back = new XmlDocument();
            back.Load(path);
            Assert.Equal("A", back.DocumentElement.GetAttribute("Name"));
            Assert.Equal("127.0.0.1", ((XmlElement)back.DocumentElement.FirstChild).GetAttribute("IPAddress"));
            Assert.Equal(6, back.DocumentElement.ChildNodes.Count);
            Assert.Equal("note", back.DocumentElement.ChildNodes[2].Value);
            // The text reads back as "a & b", so the writer must have escaped the ampersand.
            Assert.Equal("a & b", back.DocumentElement["Text"].InnerText);
            Assert.Equal("<x>", back.DocumentElement["Data"].FirstChild.Value);
            // The processing instruction keeps target "step" and value "one".
            Assert.Equal("one", back.DocumentElement.ChildNodes[5].Value);
        }

        private static GPR_System_Configuration Read(string path, out string error)
        {
            int handle = RadarConfigurationReader.readConfiguration(path);
            // Even the broken-file test expects a non-zero handle, because the reader returns a
            // system on failure too.
            Assert.NotEqual(0, handle);
            var text = new StringBuilder(512);
            RadarConfigurationReader.lastError(text);
            error = text.ToString();
            return (GPR_System_Configuration)GCHandle.FromIntPtr((System.IntPtr)handle).Target;
        }

        [Fact]
        public void ReadConfigurationBuildsTheSampleSystemWhateverTheCulture()
        {
            string sample = Path.Combine(Path.GetDirectoryName(typeof(GPRConfigurationTests).Assembly.Location), "Data", "SampleConfiguration.xml");
            // Italian formatting uses a comma as the decimal separator, so values such as -0.03
            // parse correctly only if the reader ignores the thread culture. The finally block
            // restores the previous culture for other tests.
            CultureInfo culture = Thread.CurrentThread.CurrentCulture;
            Thread.CurrentThread.CurrentCulture = new CultureInfo("it-IT");
            string error;
            GPR_System_Configuration config;
            try { config = Read(sample, out error); }
            finally { Thread.CurrentThread.CurrentCulture = culture; }

            Assert.Equal("", error);
            Assert.Equal("TEST SYSTEM", config.Name);
            Assert.Single(config.DADs);
            Assert.Equal(2, config.GetAntenna(1).MyRx.Count);
            Assert.Equal(2, config.Channels.Count);
            // The float is compared to 5 decimal places.
            Assert.Equal(-0.03f, config.GetChannel(1).Ys, 5);
            Assert.Equal(0.03f, config.GetChannel(2).Ys, 5);
            Assert.Equal(0.04f, config.GetChannel(1).XCell);
            // Channel 1 holds the same receiver object that GetRX(2, 1) returns, not a copy.
            Assert.Same(config.GetRX(2, 1), config.GetChannel(1).MyRx);
            Assert.Single(config.ChannelsArray);
            Assert.Equal(1.5f, config.GPS.Zs);
        }

        [Fact]
        public void ReadConfigurationOfABrokenFileGivesAnEmptySystemAndTheReason()
        {
            string path = Path.GetTempFileName();
            // Delay_ns="x" is not a number, so reading this DAD fails.
            File.WriteAllText(path, "<GPR_System_Configuration Name=\"B\"><DAD IPAddress=\"1.1.1.1\" Delay_ns=\"x\"/></GPR_System_Configuration>");

            string error;
            GPR_System_Configuration config = Read(path, out error);

            Assert.Empty(config.DADs);
            // After a failed read the name is left empty rather than "B".
            Assert.Equal("", config.Name);
            Assert.Contains("Delay_ns", error);
        }
    }
}
