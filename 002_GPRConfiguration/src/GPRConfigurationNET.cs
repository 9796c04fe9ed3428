/*
 * Defines data holders for a configuration made of transmit/receive elements, antennas, arrays,
 * channels, DAD units, an encoder and GPS. Each is filled through setters and read through
 * getters. RadarConfiguration gathers them into id-keyed sorted dictionaries, and
 * RadarConfigurationEditor works on the configuration it is given through the same object
 * references, so changes through either are shared. RadarConfigurationReader parses an XML file
 * into a GPRConfigurationNET.GPR_System_Configuration, returns a GCHandle to it as an int, and
 * keeps the failure text in one static field for lastError. DOMWriter walks a Poco.XML node tree
 * recursively into an XmlWriter; open must run before writeNode, which closes the writer.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Runtime.InteropServices;
using System.Text;
using System.Xml;

namespace GPRConfiguration
{
    /// <summary>
    /// Holds an id, a frequency in MHz, a position and a dipole slope. The parameterless
    /// constructor gives id -1, and every other field starts at 0.
    /// </summary>
    public class RTX
    {
        internal uint freqMHz;
        internal int id;
        internal float x;
        internal float y;
        internal float z;
        internal float antennaDipoleSlope;

        public RTX(int id)
        {
            this.id = id;
        }

        public RTX() : this(-1)
        {
        }

        public void setFrequency(uint freqMHz)
        {
            this.freqMHz = freqMHz;
        }

        public void setPosition(float x, float y, float z)
        {
            this.x = x;
            this.y = y;
            this.z = z;
        }

        public void setAntennaDipoleSlope(float value)
        {
            antennaDipoleSlope = value;
        }

        public int getID()
        {
            return id;
        }

        public uint getFrequency()
        {
            return freqMHz;
        }

        public float getX()
        {
            return x;
        }

        public float getY()
        {
            return y;
        }

        public float getZ()
        {
            return z;
        }

        public float getAntennaDipoleSlope()
        {
            return antennaDipoleSlope;
        }
    }

    public partial class Antenna
    {
        internal uint id;
        internal string name;
        internal uint dadID;
        internal float angle;
        internal float x;
        internal float y;
        internal float z;
        internal int type;
        internal SortedDictionary<uint, string> primaryMap = new SortedDictionary<uint, string>();
        internal SortedDictionary<uint, string> secondaryMap = new SortedDictionary<uint, string>();
        internal float width;
        internal float height;

        /// <summary>
        /// The int is cast to uint without a check, so the parameterless constructor's -1 is stored
        /// as 4294967295 (uint.MaxValue), which then becomes this antenna's key in
        /// RadarConfiguration.antennas.
        /// </summary>
        public Antenna(int id)
        {
            this.id = (uint)id;
        }

        public Antenna() : this(-1)
        {
        }

        public void setName(string name)
        {
            this.name = name;
        }

        public void setDADID(uint dadID)
        {
            this.dadID = dadID;
        }

        public void setType(int type)
        {
            this.type = type;
        }

        public void setAngle(float angle)
        {
            this.angle = angle;
        }

        public void setPosition(float x, float y, float z)
        {
            this.x = x;
            this.y = y;
            this.z = z;
        }

        public void setSize(float w, float h)
        {
            width = w;
            height = h;
        }

        public uint getID()
        {
            return id;
        }

        public uint getDADID()
        {
            return dadID;
        }

        /// <summary>
        /// Casts the stored int to uint without a check, so a type set to -1 is read back as
        /// 4294967295.
        /// </summary>
        public uint getType()
        {
            return (uint)type;
        }

        public float getAngle()
        {
            return angle;
        }

        public float getX()
        {
            return x;
        }

        public float getY()
        {
            return y;
        }

        public float getZ()
        {
            return z;
        }

        public float getWidth()
        {
            return width;
        }

        public float getHeight()
        {
            return height;
        }
    }

    public partial class Array
    {
        internal int id;
        internal uint freqMHz;
        internal bool vertical;
        internal string name;
        internal List<Channel> channels = new List<Channel>();

        public Array(int id)
        {
            this.id = id;
        }

        public Array() : this(-1)
        {
        }

        public void setFrequency(uint freqMHz)
        {
            this.freqMHz = freqMHz;
        }

        public void setVertical(bool vertical)
        {
            this.vertical = vertical;
        }

        public void setName(string name)
        {
            this.name = name;
        }

        public int getID()
        {
            return id;
        }

        public uint getFrequency()
        {
            return freqMHz;
        }

        public bool isVertical()
        {
            return vertical;
        }
    }

    public class Channel
    {
        internal int id;
        internal int dadID;
        internal int arrayID;
        internal int value;
        internal int samples;
        internal int timeWindowNs;
        internal bool interleave;
        internal bool secondaryInterleave;
        internal bool on;
        internal bool bistatic;
        internal uint txAntennaID;
        internal uint txID;
        internal uint rxAntennaID;
        internal uint rxID;
        internal float x;
        internal float y;
        internal float z;

        /// <summary>
        /// A new channel starts switched on and outside any array (arrayID -1). Its counts, flags
        /// and tx/rx ids start at 0 or false, and x, y, z keep their default 0.
        /// </summary>
        public Channel(int id, int dadID)
        {
            this.id = id;
            this.dadID = dadID;
            arrayID = -1;
            value = 0;
            samples = 0;
            timeWindowNs = 0;
            interleave = false;
            secondaryInterleave = false;
            // on is the only flag that starts true; interleave, secondaryInterleave and bistatic
            // all start false.
            on = true;
            bistatic = false;
            txAntennaID = 0;
            txID = 0;
            rxAntennaID = 0;
            rxID = 0;
        }

        public Channel() : this(-1, -1)
        {
        }

        public int getID()
        {
            return id;
        }

        public int getDADID()
        {
            return dadID;
        }

        public int getArrayID()
        {
            return arrayID;
        }

        public int getValue()
        {
            return value;
        }

        public int getSamples()
        {
            return samples;
        }

        public int getTimeWindow()
        {
            return timeWindowNs;
        }

        public bool isInterleaved()
        {
            return interleave;
        }

        public bool isSecondaryInterleaved()
        {
            return secondaryInterleave;
        }

        public bool isOn()
        {
            return on;
        }

        public bool isBistatic()
        {
            return bistatic;
        }

        public float getX()
        {
            return x;
        }

        public float getY()
        {
            return y;
        }

        public float getZ()
        {
            return z;
        }

        public void setArrayID(int arrayID)
        {
            this.arrayID = arrayID;
        }

        public void setValue(int value)
        {
            this.value = value;
        }

        public void setSamples(int samples)
        {
            this.samples = samples;
        }

        public void setTimeWindow(int ns)
        {
            timeWindowNs = ns;
        }

        public void setInterleave(bool interleave)
        {
            this.interleave = interleave;
        }

        public void setSecondaryInterleave(bool interleave)
        {
            secondaryInterleave = interleave;
        }

        public void setOn(bool on)
        {
            this.on = on;
        }

        public void setBistatic(bool bistatic)
        {
            this.bistatic = bistatic;
        }

        public void setTx(uint antennaID, uint txID)
        {
            txAntennaID = antennaID;
            this.txID = txID;
        }

        public void setRx(uint antennaID, uint rxID)
        {
            rxAntennaID = antennaID;
            this.rxID = rxID;
        }

        public void setPosition(float x, float y, float z)
        {
            this.x = x;
            this.y = y;
            this.z = z;
        }
    }

    public partial class DAD
    {
        internal string ip;
        internal uint port;
        internal int id;
        internal int type;
        internal float firstFrequencyKHz;
        internal float secondFrequencyKHz;
        internal float firstAngleDeg;
        internal float secondAngleDeg;
        internal ushort delayNsec;
        internal ushort delayUsec;
        internal ushort delayMsec;
        internal bool firstOption;
        internal bool secondOption;
        internal bool thirdOption;
        internal ushort setting;

        public DAD(int id)
        {
            this.id = id;
            // type starts at -1 rather than 0, so a DAD with no type set gives 1 from getUnitCount
            // and false from isDefaultSetting.
            type = -1;
        }

        public DAD() : this(-1)
        {
        }

        public void setType(int type)
        {
            this.type = type;
        }

        public void setIP(string ip)
        {
            this.ip = ip;
        }

        public void setPort(uint port)
        {
            this.port = port;
        }

        public void setFirstFrequency(float valueKHz)
        {
            firstFrequencyKHz = valueKHz;
        }

        public void setSecondFrequency(float valueKHz)
        {
            secondFrequencyKHz = valueKHz;
        }

        public void setFirstAngle(float valueDeg)
        {
            firstAngleDeg = valueDeg;
        }

        public void setSecondAngle(float valueDeg)
        {
            secondAngleDeg = valueDeg;
        }

        public void setDelayNsec(ushort nsec)
        {
            delayNsec = nsec;
        }

        public void setDelayUsec(ushort usec)
        {
            delayUsec = usec;
        }

        public void setDelayMsec(ushort msec)
        {
            delayMsec = msec;
        }

        public void setFirstOption(bool value)
        {
            firstOption = value;
        }

        public void setSetting(ushort value)
        {
            setting = value;
        }

        public void setSecondOption(bool value)
        {
            secondOption = value;
        }

        public void setThirdOption(bool value)
        {
            thirdOption = value;
        }

        public int getID()
        {
            return id;
        }

        public int getType()
        {
            return type;
        }

        public uint getPort()
        {
            return port;
        }

        public float getFirstFrequency()
        {
            return firstFrequencyKHz;
        }

        public float getSecondFrequency()
        {
            return secondFrequencyKHz;
        }

        public float getFirstAngle()
        {
            return firstAngleDeg;
        }

        public float getSecondAngle()
        {
            return secondAngleDeg;
        }

        public ushort getDelayNsec()
        {
            return delayNsec;
        }

        public ushort getDelayUsec()
        {
            return delayUsec;
        }

        public ushort getDelayMsec()
        {
            return delayMsec;
        }

        public bool getFirstOption()
        {
            return firstOption;
        }

        public ushort getSetting()
        {
            return setting;
        }

        public bool getSecondOption()
        {
            return secondOption;
        }

        public bool getThirdOption()
        {
            return thirdOption;
        }

        public int getFrequencyRatio()
        {
            // Divides in double and truncates toward zero: 100 kHz over 30 kHz gives 3.33,
            // returned as 3. The second frequency must be nonzero, because with 0 the quotient is
            // infinite or NaN and its int cast is unspecified.
            return (int)((double)firstFrequencyKHz / (double)secondFrequencyKHz);
        }

        public ushort getUnitCount()
        {
            // Type 3 counts as two units; any other type, including the unset -1, counts as one.
            return (ushort)(type != 3 ? 1 : 2);
        }

        public bool isDefaultSetting()
        {
            // True only when both hold: type 3 and setting 0. Type 3 with setting 5 gives false.
            return setting == 0 && type == 3;
        }
    }

    public class Encoder
    {
        internal float step;
        internal bool clockwise;
        internal bool enabled;
        internal float intervalDistance;
        internal float intervalWheel;

        public void setStep(float s)
        {
            step = s;
        }

        public void setInterval(float x, float y)
        {
            intervalDistance = x;
            intervalWheel = y;
        }

        public void setClockwise(bool clockwise)
        {
            this.clockwise = clockwise;
        }

        public void setEnable(bool enable)
        {
            enabled = enable;
        }

        public bool isEnabled()
        {
            return enabled;
        }

        public bool isClockwise()
        {
            // A disabled encoder reports clockwise whatever was stored. After setClockwise(false)
            // with enabled false, this returns true; it returns false only once setEnable(true) is
            // also called.
            return enabled ? clockwise : true;
        }

        public float getStep()
        {
            return step;
        }

        public float getIntervalDistance()
        {
            return intervalDistance;
        }

        public float getIntervalWheel()
        {
            return intervalWheel;
        }
    }

    public class GPS
    {
        internal uint time;
        internal float x;
        internal float y;
        internal float z;
        internal bool on;
        internal bool valid;

        /// <summary>
        /// A new GPS starts off and not valid; time and position keep their default 0.
        /// </summary>
        public GPS()
        {
            on = false;
            valid = false;
        }

        public void setTime(uint t)
        {
            time = t;
        }

        public void setPosition(float x, float y, float z)
        {
            this.x = x;
            this.y = y;
            this.z = z;
        }

        public void setOn(bool on)
        {
            this.on = on;
        }

        public void setValid(bool valid)
        {
            this.valid = valid;
        }

        public uint getTime()
        {
            return time;
        }

        public bool isOn()
        {
            return on;
        }

        public bool isValid()
        {
            return valid;
        }

        public float getX()
        {
            return x;
        }

        public float getY()
        {
            return y;
        }

        public float getZ()
        {
            return z;
        }
    }

    public class RemoteControl
    {
    }

    public partial class RadarConfiguration
    {
        public enum ConfigurationType
        {
            None = 0,
            Standard = 1
        }

        internal string name;
        /// <summary>
        /// The four dictionaries are keyed by each item's id cast to uint and iterate in ascending
        /// key order.
        /// </summary>
        internal SortedDictionary<uint, DAD> dads = new SortedDictionary<uint, DAD>();
        internal SortedDictionary<uint, Antenna> antennas = new SortedDictionary<uint, Antenna>();
        internal SortedDictionary<uint, Channel> channels = new SortedDictionary<uint, Channel>();
        internal SortedDictionary<uint, Array> arrays = new SortedDictionary<uint, Array>();
        internal Encoder encoderData = new Encoder();
        internal GPS gpsData = new GPS();
        internal ConfigurationType type;
        internal RemoteControl remoteControl = new RemoteControl();
        internal bool bistatic;
        internal double width;
        internal double height;

        public ConfigurationType getType()
        {
            return type;
        }

        /// <summary>
        /// Returns the live dictionary, not a copy, so entries a caller adds or removes change this
        /// configuration.
        /// </summary>
        public SortedDictionary<uint, DAD> getDADs()
        {
            return dads;
        }

        public SortedDictionary<uint, Antenna> getAntennas()
        {
            return antennas;
        }

        public SortedDictionary<uint, Array> getArrays()
        {
            return arrays;
        }

        public SortedDictionary<uint, Channel> getChannels()
        {
            return channels;
        }

        public Encoder getEncoder()
        {
            return encoderData;
        }

        public GPS getGPS()
        {
            return gpsData;
        }

        public RemoteControl getRemoteControl()
        {
            return remoteControl;
        }

        public bool isBistatic()
        {
            return bistatic;
        }

        public virtual bool isCustom()
        {
            return false;
        }

        /// <summary>
        /// Returns 30 for any value of samples.
        /// </summary>
        public int getSampleFactor(int samples)
        {
            return 30;
        }

        /// <summary>
        /// Narrows the stored double width and height to float for the caller.
        /// </summary>
        public void getSize(out float w, out float h)
        {
            w = (float)width;
            h = (float)height;
        }

        /// <summary>
        /// Clears the collections and sizes and sets type to Standard, not None. name, the encoder
        /// and the remote control object are left as they were.
        /// </summary>
        public void reset()
        {
            height = 0d;
            width = 0d;
            type = ConfigurationType.Standard;
            dads.Clear();
            antennas.Clear();
            channels.Clear();
            arrays.Clear();
            // Only the GPS valid flag is reset; its time, position and on flag keep their values.
            gpsData.valid = false;
            bistatic = false;
        }

        public bool isValid()
        {
            // Needs at least one DAD, one channel and one antenna; arrays may stay empty. The
            // non-short-circuit & evaluates all three counts but gives the same result as &&.
            return dads.Count != 0 & channels.Count != 0 & antennas.Count != 0;
        }

        public void addDAD(DAD dad)
        {
            // The indexer set replaces an existing entry with the same id without error. A DAD
            // built with the parameterless constructor lands under key 4294967295, the uint form
            // of -1.
            dads[(uint)dad.id] = dad;
        }

        public void addAntenna(Antenna antenna)
        {
            // The id is already a uint, so a default-built antenna also lands under 4294967295,
            // and a second antenna with the same id replaces the first.
            antennas[antenna.id] = antenna;
        }

        public void addChannel(Channel channel)
        {
            // Keyed by the channel id cast to uint; duplicates replace the earlier channel, and -1
            // maps to 4294967295.
            channels[(uint)channel.id] = channel;
        }

        /// <summary>
        /// Replaces the object itself, so an Encoder obtained earlier from getEncoder is no longer
        /// the one this configuration holds.
        /// </summary>
        public void setEncoder(Encoder encoder)
        {
            encoderData = encoder;
        }

        public void setGPS(GPS gps)
        {
            gpsData = gps;
        }
    }

    /// <summary>
    /// Reports itself as custom and records which encoder values were set directly on it.
    /// </summary>
    public class CustomRadarConfiguration : RadarConfiguration
    {
        internal object sharedData;
        internal bool customSamples;
        internal bool customStep;
        internal bool customBlocking;
        internal bool customDistance;
        internal bool customReset;

        public bool hasCustomSamples()
        {
            return customSamples;
        }

        public bool hasCustomBlocking()
        {
            return customBlocking;
        }

        public bool hasCustomDistance()
        {
            return customDistance;
        }

        public bool hasCustomStep()
        {
            return customStep;
        }

        public bool hasCustomReset()
        {
            return customReset;
        }

        public override bool isCustom()
        {
            return true;
        }

        /// <summary>
        /// Writes into whatever Encoder is current at the time. If setEncoder later swaps the
        /// encoder, the step stays with the old object while customStep stays true.
        /// </summary>
        public void setStep(float step)
        {
            encoderData.step = step;
            customStep = true;
        }
    }

    /// <summary>
    /// Edits the configuration passed to the constructor in place; every getter hands out that
    /// configuration's own collections and objects.
    /// </summary>
    public class RadarConfigurationEditor
    {
        private RadarConfiguration m_config;

        public RadarConfigurationEditor(RadarConfiguration cfg)
        {
            m_config = cfg;
        }

        public SortedDictionary<uint, DAD> getDADs()
        {
            return m_config.dads;
        }

        public SortedDictionary<uint, Antenna> getAntennas()
        {
            return m_config.antennas;
        }

        public SortedDictionary<uint, Array> getArrays()
        {
            return m_config.arrays;
        }

        public SortedDictionary<uint, Channel> getChannels()
        {
            return m_config.channels;
        }

        public Encoder getEncoder()
        {
            return m_config.encoderData;
        }

        public GPS getGPS()
        {
            return m_config.gpsData;
        }

        public RemoteControl getRemoteControl()
        {
            return m_config.remoteControl;
        }

        /// <summary>
        /// Sets the name field of the edited configuration directly.
        /// </summary>
        public void setName(string name)
        {
            m_config.name = name;
        }

        public void addDAD(DAD dad)
        {
            m_config.addDAD(dad);
        }

        public void addAntenna(Antenna antenna)
        {
            m_config.addAntenna(antenna);
        }

        public void addChannel(Channel channel)
        {
            m_config.addChannel(channel);
        }

        public void addEncoder(Encoder encoder)
        {
            m_config.setEncoder(encoder);
        }

        public void addGPS(GPS gps)
        {
            m_config.setGPS(gps);
        }

        public void deleteDADbyID(uint dadID)
        {
        }

        public void deleteChannelbyID(uint channelID)
        {
        }

        public void deleteAntennabyID(uint antennaID)
        {
        }

        public void clearDADs()
        {
        }

        public void clearChannels()
        {
        }
    }

    public class RadarConfigurationReader
    {
        public RadarConfigurationReader()
        {
        }

        private RadarConfigurationReader(RadarConfigurationReader other)
        {
        }

        /// <summary>
        /// One field for the whole process, so each readConfiguration call overwrites the message
        /// left by the previous call, whichever reader made it.
        /// </summary>
        private static string m_lastError = "";

        /// <summary>
        /// Reads the system configuration XML at path into a GPR_System_Configuration and returns
        /// a GCHandle to it as an int. A file that cannot be read gives an empty configuration
        /// (no DADs) and lastError tells why; the handle is never 0.
        /// </summary>
        public static int readConfiguration(string path)
        {
            // Created before the try so that every path, including a failing one, leaves config
            // set for the handle at the end.
            GPRConfigurationNET.GPR_System_Configuration config = new GPRConfigurationNET.GPR_System_Configuration();
            // Cleared first so that a successful read leaves lastError empty.
            m_lastError = "";
            try
            {
                XmlDocument doc = new XmlDocument();
                // A missing file or malformed XML throws here and is turned into lastError by the
                // catch below.
                doc.Load(path);
                XmlElement root = doc.DocumentElement;
                // Any other root element stops the read, because every later lookup is relative to
                // this element.
                if (root.Name != "GPR_System_Configuration")
                    throw new XmlException(path + ": the root element is " + root.Name + ", not GPR_System_Configuration");
                config.Name = root.GetAttribute("Name");
                // SelectNodes with a bare name matches direct children of the root only. Every
                // listed attribute must parse, or the whole read fails. The (int) casts truncate,
                // so HWStacking="2.9" becomes 2.
                foreach (XmlElement e in root.SelectNodes("DAD"))
                    config.AddDAD(number(e, "Delay_ns"), e.GetAttribute("IPAddress"), number(e, "TxPhase"), number(e, "RxPhase"),
                                  (int)number(e, "HWStacking"), (int)number(e, "PRF"), (int)number(e, "ADF"), number(e, "SosHigh"));
                foreach (XmlElement e in root.SelectNodes("Antenna"))
                {
                    config.AddAntenna(e.GetAttribute("Type"), (int)number(e, "IdDAD"), (byte)number(e, "mux_type"), number(e, "Orientation"),
                                      number(e, "X"), number(e, "Y"), number(e, "Z"));
                    // Fetches the antenna just added as the last item of Antennas so that its TX
                    // and RX lists can be filled from the child elements.
                    GPRConfigurationNET.GPR_SYSTEM_Antenna antenna = (GPRConfigurationNET.GPR_SYSTEM_Antenna)config.Antennas[config.Antennas.Count - 1];
                    // The union selects TX and RX children together in document order; the element
                    // name picks the list each one joins.
                    foreach (XmlElement r in e.SelectNodes("TX|RX"))
                    {
                        GPRConfigurationNET.GPR_SYSTEM_RTX rtx = new GPRConfigurationNET.GPR_SYSTEM_RTX();
                        rtx.Type = r.Name;
                        rtx.Id = (int)number(r, "Id");
                        rtx.Freq_MHz = (int)number(r, "Freq_MHz");
                        rtx.Xa = number(r, "Xa");
                        rtx.Ya = number(r, "Ya");
                        rtx.Za = number(r, "Za");
                        rtx.Alpha = number(r, "Alpha");
                        (r.Name == "TX" ? antenna.MyTx : antenna.MyRx).Add(rtx);
                    }
                }
                // Each Channel element needs all nine attributes; the five ids and the two counts
                // are truncated to int.
                foreach (XmlElement e in root.SelectNodes("Channel"))
                    config.AddChannel((int)number(e, "IdDAD"), (int)number(e, "IdAntennaTx"), (int)number(e, "IdTX"), (int)number(e, "IdAntennaRx"),
                                      (int)number(e, "IdRX"), (int)number(e, "EncoderStack"), number(e, "XCell"), number(e, "Range_ns"), (int)number(e, "NSamples"));
                // The indexer returns the first child element named Encoder, or null. The element
                // is optional, but once it is present all six attributes are required.
                XmlElement encoder = root["Encoder"];
                if (encoder != null)
                {
                    // Any nonzero number counts as true, so "0.5" sets the flag just as "1" does.
                    config.Encoder.Bidirectional = number(encoder, "Bidirectional") != 0;
                    config.Encoder.Clockwise = number(encoder, "Clockwise") != 0;
                    config.Encoder.XStep = number(encoder, "XStep");
                    config.Encoder.WheelStep = number(encoder, "WheelStep");
                    config.Encoder.Xs = number(encoder, "Xs");
                    config.Encoder.Ys = number(encoder, "Ys");
                }
                // Optional like Encoder; a present GPS element needs Type, Xs, Ys and Zs.
                XmlElement gps = root["GPS"];
                if (gps != null)
                {
                    config.GPS.Type = (int)number(gps, "Type");
                    config.GPS.Xs = number(gps, "Xs");
                    config.GPS.Ys = number(gps, "Ys");
                    config.GPS.Zs = number(gps, "Zs");
                }
                // Called last, once every DAD, antenna and channel has been added to config.
                config.SetGeometry();
            }
            catch (Exception ex)
            {
                // Whatever was added before the failure is dropped, and the caller gets a fresh,
                // empty configuration with no DADs.
                config = new GPRConfigurationNET.GPR_System_Configuration();
                m_lastError = ex.Message;
            }
            // Alloc makes a normal handle, which keeps config from being collected until the
            // handle is freed. This line is outside the try, so anything thrown here reaches the
            // caller.
            return GCHandle.ToIntPtr(GCHandle.Alloc(config)).ToInt32();
        }

        /// <summary>
        /// The reason the last readConfiguration failed (empty after a good read), at most 511
        /// characters.
        /// </summary>
        public static void lastError(StringBuilder buffer)
        {
            // Setting Length to 0 empties the buffer, so older text never survives in front of the
            // new message.
            buffer.Length = 0;
            // A 600-character message is cut to its first 511 characters; shorter messages are
            // copied whole.
            buffer.Append(m_lastError.Length > 511 ? m_lastError.Substring(0, 511) : m_lastError);
        }

        /// <summary>
        /// Parses with the invariant culture and NumberStyles.Float, so "1.5" and "1e3" (1000)
        /// parse, while "1,5" fails. A missing attribute fails the same way as a non-number and
        /// throws, which aborts the whole read.
        /// </summary>
        private static float number(XmlElement e, string name)
        {
            float value;
            if (!float.TryParse(e.GetAttribute(name), NumberStyles.Float, CultureInfo.InvariantCulture, out value))
                throw new FormatException(e.Name + ": attribute " + name + " is missing or not a number");
            return value;
        }
    }

    public class RadarConfigurationWriter
    {
        public RadarConfigurationWriter()
        {
        }

        private RadarConfigurationWriter(RadarConfigurationWriter other)
        {
        }
    }

    public partial class DOMWriter
    {
        /// <summary>
        /// Set by open and closed by writeNode. Calling writeNode before open uses a null writer.
        /// </summary>
        private XmlWriter m_writer;

        public void open(string path)
        {
            // XmlWriter.Create creates the file at path or overwrites an existing one. Indent puts
            // each element on its own indented line.
            m_writer = XmlWriter.Create(path, new XmlWriterSettings { Indent = true });
        }

        /// <summary>
        /// Writes the node and everything under it, then closes the file opened by open.
        /// </summary>
        public void writeNode(Poco.XML.Node node)
        {
            writeTree(node);
            m_writer.Close();
        }

        /// <summary>
        /// An element is written with its attributes and children, a document as its children;
        /// the other kinds go to their own write method.
        /// </summary>
        private void writeTree(Poco.XML.Node node)
        {
            switch (node.nodeType())
            {
                // Attributes go out right after the start tag and before any child, because
                // XmlWriter accepts attributes only until content is written.
                case Poco.XML.Node.ELEMENT_NODE:
                    m_writer.WriteStartElement(node.nodeName());
                    Poco.XML.NamedNodeMap attributes = node.attributes();
                    for (int i = 0; i < attributes.length(); i++)
                        m_writer.WriteAttributeString(attributes.item(i).nodeName(), attributes.item(i).getNodeValue());
                    // Recursion goes as deep as the tree, visiting siblings through nextSibling in
                    // order.
                    for (Poco.XML.Node child = node.firstChild(); child != null; child = child.nextSibling())
                        writeTree(child);
                    m_writer.WriteEndElement();
                    break;
                // A document node writes no tag of its own, only its children in order.
                case Poco.XML.Node.DOCUMENT_NODE:
                    for (Poco.XML.Node child = node.firstChild(); child != null; child = child.nextSibling())
                        writeTree(child);
                    break;
                case Poco.XML.Node.TEXT_NODE:
                    writeText((Poco.XML.Text)node);
                    break;
                case Poco.XML.Node.ENTITY_NODE:
                    writeEntity((Poco.XML.Entity)node);
                    break;
                case Poco.XML.Node.CDATA_SECTION_NODE:
                    writeCDATA((Poco.XML.CDATASection)node);
                    break;
                case Poco.XML.Node.PROCESSING_INSTRUCTION_NODE:
                    writeProcessingInstruction((Poco.XML.ProcessingInstruction)node);
                    break;
                case Poco.XML.Node.COMMENT_NODE:
                    writeComment((Poco.XML.Comment)node);
                    // Node types not listed here, such as attributes reached directly, fall
                    // through the switch and write nothing.
                    break;
            }
        }

        public void writeText(Poco.XML.Text node)
        {
            m_writer.WriteString(node.getNodeValue());
        }

        public void writeEntity(Poco.XML.Entity node)
        {
        }

        public void writeCDATA(Poco.XML.CDATASection node)
        {
            m_writer.WriteCData(node.getNodeValue());
        }

        public void writeProcessingInstruction(Poco.XML.ProcessingInstruction node)
        {
            // nodeName supplies the instruction's target and getNodeValue its data.
            m_writer.WriteProcessingInstruction(node.nodeName(), node.getNodeValue());
        }

        public void writeComment(Poco.XML.Comment node)
        {
            m_writer.WriteComment(node.getNodeValue());
        }

        /// <summary>
        /// Each call opens a new writer on path and closes it when the tree has been written.
        /// </summary>
        public void write(string path, Poco.XML.Node node)
        {
            open(path);
            writeNode(node);
        }
    }
}
