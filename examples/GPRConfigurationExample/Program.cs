// Builds a radar configuration through RadarConfigurationEditor, writes an XML DOM of it with
// DOMWriter, and reads a system configuration XML (the first argument, else the file just
// written) with RadarConfigurationReader.readConfiguration, as the program does through
// GPRConfiguration.dll.
using System;
using System.IO;
using System.Runtime.InteropServices;
using System.Text;
using System.Xml;
using GPRConfiguration;

namespace GPRConfigurationExample
{
    internal static class Program
    {
        private static void Main(string[] args)
        {
            // The editor writes into config, so validity and channel count are then read from
            // config itself.
            var config = new RadarConfiguration();
            var editor = new RadarConfigurationEditor(config);
            editor.setName("EXAMPLE");
            editor.addDAD(new DAD(1));
            editor.addAntenna(new Antenna(1));
            var channel = new Channel(1, 1);
            channel.setTx(1, 1);
            channel.setRx(1, 1);
            editor.addChannel(channel);
            Console.WriteLine("Radar configuration valid: {0}, channels: {1}", config.isValid(), config.getChannels().Count);

            var doc = new XmlDocument();
            XmlElement root = doc.CreateElement("GPR_System_Configuration");
            root.SetAttribute("Name", "EXAMPLE");
            doc.AppendChild(root);
            XmlElement dad = doc.CreateElement("DAD");
            // Each string is split at '=': the first piece names the attribute and the second is
            // its value, so "PRF=400" sets PRF="400" on the DAD element.
            foreach (string a in new[] { "IPAddress=127.0.0.1", "Delay_ns=0", "TxPhase=0", "RxPhase=0", "HWStacking=0", "PRF=400", "ADF=400", "SosHigh=100" })
                dad.SetAttribute(a.Split('=')[0], a.Split('=')[1]);
            root.AppendChild(dad);
            string path = Path.Combine(Path.GetTempPath(), "ExampleConfiguration.xml");
            // Node.of wraps the whole XmlDocument as a plain Node, since the document kind has no
            // case of its own, and DOMWriter walks down from it.
            new DOMWriter().write(path, Poco.XML.Node.of(doc));
            Console.WriteLine("DOM written: " + path);

            // A path given as the first argument replaces the file just written.
            string xml = args.Length > 0 ? args[0] : path;
            int handle = RadarConfigurationReader.readConfiguration(xml);
            // The int returned is a GCHandle turned into an IntPtr, and its Target is the parsed
            // system object.
            var system = (GPRConfigurationNET.GPR_System_Configuration)GCHandle.FromIntPtr((IntPtr)handle).Target;
            var error = new StringBuilder(512);
            // lastError fills the 512-character buffer. The broken-file test shows that a failed
            // read still yields an empty system whose error names the bad attribute, so the counts
            // printed below can be zero.
            RadarConfigurationReader.lastError(error);
            Console.WriteLine("{0}: system '{1}', {2} DAD(s), {3} channel(s) {4}", xml, system.Name, system.DADs.Count, system.Channels.Count, error);
            foreach (GPRConfigurationNET.GPR_SYSTEM_Channel c in system.Channels)
                Console.WriteLine("  channel {0}: X {1} Y {2} m, {3} MHz {4}", c.Id, c.Xs, c.Ys, c.Freq_MHz, c.Polarization);
        }
    }
}
