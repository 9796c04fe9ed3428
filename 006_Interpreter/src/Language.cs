/*
 * Keeps a numbered table of user-interface strings that can be translated, plus a few fixed unit
 * labels. Init loads the built-in English text through InitDefault and then, if a language file
 * exists under the application path, overwrites entries with the numbered lines read from it.
 * Output writes every non-empty entry to Language.txt in the same header-then-pairs layout that
 * Init reads, so a file can be exported, translated and loaded again. Keys is public state that
 * both methods and InitDefault read and write, and its entries stay null until Init has run.
 */
using System;
using Microsoft.VisualBasic;

namespace Interpreter
{
    public class Language
    {
        /// <summary>
        /// Highest usable key number. Keys is sized one larger, so indices 0 to 512 exist; the
        /// defaults and Output only use 1 to 512.
        /// </summary>
        private const int MaxKeys = 512;
        /// <summary>
        /// Text table addressed by key number. InitDefault fills 1 to 482, and entries 5 and 239
        /// hold empty strings. Entries 0 and 483 to 512 stay null unless a language file supplies
        /// them.
        /// </summary>
        public string[] Keys;
        /// <summary>
        /// Folder in which the language file is looked up or written. Init and Output both
        /// overwrite it with the path they are given.
        /// </summary>
        private string ApplicationPath;
        /// <summary>
        /// Unit labels made of a bracketed unit plus a trailing space. They are not part of Keys,
        /// so Init never loads them from the file and Output never writes them.
        /// </summary>
        public string KEY_MHz;
        public string KEY_ms;
        public string KEY_ns;
        public string KEY_V;
        public string KEY_dB;
        public string KEY_deg;

        /// <summary>
        /// Sets up the empty table and the unit labels only. The default texts are not filled until
        /// Init calls InitDefault, so reading Keys before Init returns null.
        /// </summary>
        public Language()
        {
            // MaxKeys + 1 = 513 slots, so index 512, the last one Output visits, is valid.
            Keys = new string[MaxKeys + 1];
            ApplicationPath = "";
            KEY_MHz = "[MHz] ";
            KEY_ms = "[ms] ";
            KEY_ns = "[ns] ";
            KEY_V = "[V] ";
            KEY_dB = "[dB] ";
            KEY_deg = "[deg] ";
        }

        /// <summary>
        /// Reloads the defaults and then applies overrides from the file named by FileLanguage,
        /// resolved against Application_Path. The file's first line is skipped. After it, each
        /// entry is a number read with Input followed by one whole text line read with LineInput.
        /// For example, a line "7" followed by a line "Alta freq." sets Keys[7] to "Alta freq.". If
        /// the file is missing, only the defaults are loaded and no error is raised.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining | System.Runtime.CompilerServices.MethodImplOptions.NoOptimization)]
        public void Init(string Application_Path, string FileLanguage)
        {
            // Receives the file's first line, which is read only to move past it. Its content is
            // never checked.
            string header;
            // Target of Input. It takes each entry's key number before the text line that follows.
            int keyIndex = 0;
            // FreeFile only reports a VB file number not currently in use. Nothing is reserved
            // until FileOpen, which happens only when the file exists.
            int fileNumber = Microsoft.VisualBasic.FileSystem.FreeFile();
            ApplicationPath = Application_Path;
            // Defaults are written first so the file overrides them. Any key the file leaves out
            // keeps its English text. Calling Init again also undoes earlier overrides for keys 1
            // to 482.
            InitDefault();
            // Path.Combine returns FileLanguage unchanged when it is already a rooted path, so an
            // absolute file name ignores Application_Path.
            FileLanguage = System.IO.Path.Combine(ApplicationPath, FileLanguage);
            // With no file present, the table keeps just the defaults and the file number is never
            // opened.
            if (My.MyProject.Computer.FileSystem.FileExists(FileLanguage))
            {
                // Opened for sequential reading. The number stays bound until the FileClose below.
                Microsoft.VisualBasic.FileSystem.FileOpen(fileNumber, FileLanguage, OpenMode.Input, OpenAccess.Default, OpenShare.Default, -1);
                // Output writes "<01.000.00>" on this line. Here it is discarded, so any first
                // line is accepted.
                header = Microsoft.VisualBasic.FileSystem.LineInput(fileNumber);
                // Each pass consumes two items, an index and a text line. The loop stops when the
                // reader reaches the end of the file.
                while (!Microsoft.VisualBasic.FileSystem.EOF(fileNumber))
                {
                    // Reads one numeric field into keyIndex. An index outside 0 to 512 makes the
                    // next line throw IndexOutOfRangeException. A repeated index keeps whichever
                    // text comes last.
                    Microsoft.VisualBasic.FileSystem.Input(fileNumber, ref keyIndex);
                    // LineInput takes the whole line as text, so commas and quote characters
                    // inside a translation are kept as they are rather than split into fields.
                    Keys[keyIndex] = Microsoft.VisualBasic.FileSystem.LineInput(fileNumber);
                }
                // Frees the file number so later FreeFile calls can return it again.
                Microsoft.VisualBasic.FileSystem.FileClose(new int[]
                {
                    fileNumber
                });
            }
        }

        /// <summary>
        /// Writes the current table to Language.txt in the folder Application_Path, creating or
        /// replacing that file. It also stores that folder in ApplicationPath. The file name is
        /// fixed, so Init reads the exported data back only when it is given "Language.txt" as its
        /// file name.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining | System.Runtime.CompilerServices.MethodImplOptions.NoOptimization)]
        public void Output(string Application_Path)
        {
            string filePath;
            // Same file-number handling as in Init. The number becomes bound to the file at
            // FileOpen.
            int fileNumber = Microsoft.VisualBasic.FileSystem.FreeFile();
            ApplicationPath = Application_Path;
            // The file name is joined with a literal backslash rather than Path.Combine, so the
            // folder string is used exactly as passed.
            filePath = ApplicationPath + "\\Language.txt";
            Microsoft.VisualBasic.FileSystem.FileOpen(fileNumber, filePath, OpenMode.Output, OpenAccess.Default, OpenShare.Default, -1);
            // Header line written without quotes. Init reads it with LineInput and ignores it, so
            // only its position as the first line matters on reload.
            Microsoft.VisualBasic.FileSystem.PrintLine(fileNumber, new object[]
            {
                "<01.000.00>"
            });
            // Numbering starts at 1, so Keys[0] is never exported even if a language file set it.
            int keyIndex = 1;
            do
            {
                // A binary comparison (false) against the empty string. VB string comparison
                // treats null as empty, so unset slots and empty texts such as Keys[5] are both
                // skipped. For example, 483 to 512 are skipped after a plain Init.
                if (Microsoft.VisualBasic.CompilerServices.Operators.CompareString(Keys[keyIndex], "", false) != 0)
                {
                    // WriteLine puts the number on its own line. This is the field that Input
                    // parses back into keyIndex in Init.
                    Microsoft.VisualBasic.FileSystem.WriteLine(fileNumber, new object[]
                    {
                        keyIndex
                    });
                    // PrintLine writes the text without adding quotes. Because LineInput reads it
                    // back unchanged, entries with commas or quote marks, such as Keys[21],
                    // survive a round trip.
                    Microsoft.VisualBasic.FileSystem.PrintLine(fileNumber, new object[]
                    {
                        Keys[keyIndex]
                    });
                }
                // Checked arithmetic cannot overflow here, since the counter never goes past 513.
                checked { keyIndex++; }
            }
            while (keyIndex <= MaxKeys);
            // Closing releases the file number and completes the write, so Init can read the new
            // file afterwards.
            Microsoft.VisualBasic.FileSystem.FileClose(new int[]
            {
                fileNumber
            });
        }

        /// <summary>
        /// Assigns the built-in English text for keys 1 to 482. It leaves 0 and 483 to 512
        /// untouched, so values a previous Init loaded at those indices survive a later Init whose
        /// file lacks them. Several texts repeat under different numbers (3 and 135, 6 and 54, 224
        /// and 118). Each is a separate entry that a language file can translate differently.
        /// </summary>
        private void InitDefault()
        {
            // Many texts end with a space or a colon and space, as in key 24. These characters are
            // part of the stored value and are exported by Output as written.
            Keys[1] = "Cancel";
            Keys[2] = "Apply";
            Keys[3] = "Close";
            Keys[4] = "MB";
            // An empty default. Output skips it, and reloading leaves it empty unless a file
            // supplies index 5.
            Keys[5] = "";
            Keys[6] = "Low freq.";
            Keys[7] = "High freq.";
            Keys[8] = "Depth min";
            Keys[9] = "Depth Max";
            Keys[10] = "Invalid device";
            Keys[11] = "Project Selection";
            Keys[12] = "Folder selection";
            Keys[13] = "Free space";
            Keys[14] = "Project information";
            Keys[15] = "System";
            Keys[16] = "# data raw files";
            Keys[17] = "Raw data dimension MB";
            Keys[18] = "Data Conversion";
            Keys[19] = "Open Project";
            Keys[20] = "Zone already loaded!";
            // The text ends with an escaped double-quote character, which is stored as one literal
            // quote. It is written and read back as part of the line.
            Keys[21] = "Insufficient disk space for the standard processed data (six times the original size)! Do you want to continue?\"";
            Keys[22] = "Read only folder";
            Keys[23] = "Invalid device";
            Keys[24] = "Name: ";
            Keys[25] = "Path: ";
            Keys[26] = "Channel: ";
            Keys[27] = "Scan: ";
            Keys[28] = "Sweeps: ";
            Keys[29] = "Samples: ";
            Keys[30] = "X-cell ";
            Keys[31] = "Depth-cell ";
            Keys[32] = "Range ";
            Keys[33] = "Antenna-Tx: ";
            Keys[34] = "Antenna-Rx: ";
            Keys[35] = "Freq ";
            Keys[36] = "Channel Position: X Y Z ";
            Keys[37] = "Processing steps ";
            Keys[38] = "Sweep: ";
            Keys[39] = "Sample: ";
            Keys[40] = "X ";
            Keys[41] = "Value ";
            Keys[42] = "Delay ";
            Keys[43] = "Depth ";
            Keys[44] = "Coord. X ";
            Keys[45] = "Coord. Y ";
            Keys[46] = "Altitude ";
            Keys[47] = "Latitude: ";
            Keys[48] = "Longitude: ";
            Keys[49] = "Move start time";
            Keys[50] = "Automatic";
            Keys[51] = "Time domain bandpass filter";
            Keys[52] = "Notch filter";
            Keys[53] = "Space domain bandpass filter";
            Keys[54] = "Low freq.";
            Keys[55] = "High freq.";
            Keys[56] = "Back ground removal";
            Keys[57] = "Time";
            Keys[58] = "Index";
            Keys[59] = "Space";
            Keys[60] = "Window";
            Keys[61] = "Migration time domain";
            Keys[62] = "Prop. Vel ";
            Keys[63] = "Hyperbole width";
            Keys[64] = "Gain";
            Keys[65] = "Linear gain - window width";
            Keys[66] = "Smoothed gain - window width";
            Keys[67] = "User defined filter";
            Keys[68] = "Depth ";
            Keys[69] = "User defined gain ";
            Keys[70] = ": Invalid time ";
            Keys[71] = ": time cannot be negative ";
            Keys[72] = ": Invalid low freq. ";
            Keys[73] = ": Invalid high freq ";
            Keys[74] = ": High freq. must be greater than low freq. ";
            Keys[75] = "Invalid back ground removal depth min ";
            Keys[76] = "Invalid back ground removal depth max ";
            Keys[77] = "Invalid back ground removal: depth max must be greater than depth min ";
            Keys[78] = "Invalid back ground x interval ";
            Keys[79] = "Invalid back ground removal: window must be positive ";
            Keys[80] = "Invalid linear gain window width ";
            Keys[81] = "Invalid linear gain window width: value must be greater than zero ";
            Keys[82] = "Invalid smoothed gain window width ";
            Keys[83] = "Invalid smoothed gain window width: value must be greater than zero ";
            Keys[84] = ": invalid value ";
            Keys[85] = "Work in progress";
            Keys[86] = "Loading data configuration";
            Keys[87] = "Loading zones";
            Keys[88] = "Loading targes";
            Keys[89] = "Preparing data";
            Keys[90] = "Creating project tree";
            Keys[91] = "Data Export";
            Keys[92] = "Time to depth";
            Keys[93] = "Prop. Vel. ";
            Keys[94] = "Standard";
            Keys[95] = "User defined";
            Keys[96] = "Estimated points";
            Keys[97] = "GRED-HD messages";
            Keys[98] = "Process stopped";
            Keys[99] = "Project Explorer";
            Keys[100] = "Tree Diagram";
            Keys[101] = "Selected L scan";
            Keys[102] = "Selected T scan";
            Keys[103] = "View B-Scan";
            Keys[104] = "Direct selection";
            Keys[105] = "Antenna arrays";
            Keys[106] = "Channels";
            Keys[107] = "Data ext.";
            Keys[108] = "Select all";
            Keys[109] = "Direct selection";
            Keys[110] = "ZONE: ";
            Keys[111] = "SWATH: ";
            Keys[112] = "SCAN: ";
            Keys[113] = "ARRAY: ";
            Keys[114] = "GRED Files";
            Keys[115] = "Current selection is not consistent!";
            Keys[116] = "Select all scans";
            Keys[117] = "Trace average power";
            Keys[118] = "Trace";
            Keys[119] = "Amplitude ";
            Keys[120] = "X-Axis ";
            Keys[121] = "Trace average power ";
            Keys[122] = "Average trace spectrum";
            Keys[123] = "X-Axis ";
            Keys[124] = "Average trace spectrum ";
            Keys[125] = "X-Min";
            Keys[126] = "X-Max";
            Keys[127] = "AVERAGE";
            Keys[128] = "X-selected ";
            Keys[129] = "X axis - Depth";
            // Holds only a colon and a space. Because it is non-empty, Output still exports it.
            Keys[130] = ": ";
            Keys[131] = "Power ";
            Keys[132] = "X axis - Delay";
            Keys[133] = "File";
            Keys[134] = "Save image";
            Keys[135] = "Close";
            Keys[136] = "Edit";
            Keys[137] = "Graphic Parameters";
            Keys[138] = "Depth";
            Keys[139] = "Thickness";
            Keys[140] = "Layer";
            Keys[141] = "Remove";
            Keys[142] = "Core definition";
            Keys[143] = "Layer editing";
            Keys[144] = "Name";
            Keys[145] = "Substitute";
            Keys[146] = "already present! Select a different name.";
            Keys[147] = "Propagation velocity";
            Keys[148] = "add to list";
            Keys[149] = "apply to map";
            Keys[150] = "Graphic Settings";
            Keys[151] = "B-Scan";
            Keys[152] = "X step";
            Keys[153] = "Depth step";
            Keys[154] = "V Clip ";
            Keys[155] = "Layer legend";
            Keys[156] = "Visible objects";
            Keys[157] = "GPS markers";
            Keys[158] = "Positions markers";
            Keys[159] = "User markers";
            Keys[160] = "Generic objects";
            Keys[161] = "Layers";
            Keys[162] = "Cores";
            Keys[163] = "Max value ";
            Keys[164] = "Invalid";
            Keys[165] = "must be a positive number";
            Keys[166] = "Layer export setting";
            Keys[167] = "New Layer";
            Keys[168] = "Save data";
            Keys[169] = "File ext.";
            Keys[170] = "Save";
            Keys[171] = "Solid";
            Keys[172] = "Dash";
            Keys[173] = "Dot";
            Keys[174] = "DashDot";
            Keys[175] = "DashDotDot";
            Keys[176] = "None";
            Keys[177] = "Min";
            Keys[178] = "Max";
            Keys[179] = "Step";
            Keys[180] = "Grid style";
            Keys[181] = "must be greater than";
            Keys[182] = "Y-Min";
            Keys[183] = "Y-Max";
            Keys[184] = "Y-Step";
            Keys[185] = "Data viewing interval";
            Keys[186] = "Object definition";
            Keys[187] = "Visible text";
            Keys[188] = "Rectangle";
            Keys[189] = "Ellipse";
            Keys[190] = "Fill style";
            Keys[191] = "Border color";
            Keys[192] = "Fill color";
            Keys[193] = "Style-";
            Keys[194] = "Export to Excel";
            Keys[195] = "Process";
            Keys[196] = "Dewow (subtract mean)";
            Keys[197] = "Bandpass";
            Keys[198] = "Space domain filter";
            Keys[199] = "Hilbert transform (envelope)";
            Keys[200] = "Notch";
            Keys[201] = "User defined";
            Keys[202] = "Time domain filter";
            Keys[203] = "Background removal";
            Keys[204] = "Macro";
            Keys[205] = "Execute";
            Keys[206] = "Migration time domain";
            Keys[207] = "Move profile start time";
            Keys[208] = "Move start time";
            Keys[209] = "Settings";
            Keys[210] = "Gain";
            Keys[211] = "Linear gain";
            Keys[212] = "Smoothed gain";
            Keys[213] = "User defined gain";
            Keys[214] = "Undo";
            Keys[215] = "View";
            Keys[216] = "Average trace";
            Keys[217] = "CAM";
            Keys[218] = "Data information";
            Keys[219] = "Header";
            Keys[220] = "Layer legend";
            Keys[221] = "Trace average power";
            Keys[222] = "Selected trace";
            Keys[223] = "Average trace spectrum";
            Keys[224] = "Trace";
            Keys[225] = "Edit";
            Keys[226] = "Zoom %";
            Keys[227] = "Palette";
            Keys[228] = "Contrast -";
            Keys[229] = "Contrast +";
            Keys[230] = "Real / Module";
            Keys[231] = "Prop. Vel. Evaluation";
            Keys[232] = "New Layer";
            Keys[233] = "Insert Core";
            Keys[234] = "Insert object";
            Keys[235] = "Automatic";
            Keys[236] = "Manual";
            Keys[237] = "Error in exporting layer";
            Keys[238] = "Export completed in files:";
            // A second empty default. Like Keys[5], it is not exported unless a file has given it
            // text.
            Keys[239] = "";
            Keys[240] = "LAYER";
            Keys[241] = "CAM";
            Keys[242] = "Geographical Reference Module";
            Keys[243] = "Positioning system";
            Keys[244] = "GPS";
            Keys[245] = "Total Station";
            Keys[246] = "Line Zero";
            Keys[247] = "Trajectories calculation ";
            Keys[248] = "Trajectories ";
            Keys[249] = "Configuration files";
            Keys[250] = "Parameters setting";
            Keys[251] = "Make Gec";
            Keys[252] = "Use GPS/TS";
            Keys[253] = "GPS RTK";
            Keys[254] = "Start";
            Keys[255] = "Stop";
            Keys[256] = "Use GPS Markers";
            Keys[257] = "Use Swath By Swath Time Stamp";
            Keys[258] = "Use Time Stamp";
            Keys[259] = "Use Trajectories Interpolation";
            Keys[260] = "Use Trajectories Extrapolation";
            Keys[261] = "Linear interpolation";
            Keys[262] = "Spline Interpolation";
            Keys[263] = "Mixed Interpolation";
            Keys[264] = "Min.num. satellites";
            Keys[265] = "Max angular variation in trajectory ";
            Keys[266] = "Max speed in trajectory ";
            Keys[267] = "Time stamp delay ";
            Keys[268] = "Log info";
            Keys[269] = "Invalid Markers";
            Keys[270] = "Invalid Header";
            Keys[271] = "discarded ! Invalid trajectory";
            Keys[272] = "Standard Macro";
            Keys[273] = "Processing categories";
            Keys[274] = "Input data extension";
            Keys[275] = "Output data extension";
            Keys[276] = "Selected processing";
            Keys[277] = "Delete item";
            Keys[278] = "Reset list";
            Keys[279] = "Save macro";
            Keys[280] = "Load macro";
            Keys[281] = "Set Migration";
            Keys[282] = "Propagation Vel. Points";
            Keys[283] = "Migration type";
            Keys[284] = "Propagation vel. list";
            Keys[285] = "X.Step ";
            Keys[286] = "X.Width ";
            Keys[287] = "Delay Thr. ";
            Keys[288] = "Remove item";
            Keys[289] = "Reset";
            Keys[290] = "Load";
            Keys[291] = "N°";
            Keys[292] = "Delay ";
            Keys[293] = "Prop.Vel.";
            Keys[294] = "Standard";
            Keys[295] = "Using Selected Points";
            Keys[296] = "Using Automatic Detection Results";
            Keys[297] = "Macro";
            Keys[298] = "Inp. Ext.";
            Keys[299] = "Out. Ext.";
            Keys[300] = "Array";
            Keys[301] = "Processing";
            Keys[302] = "Process completed";
            Keys[303] = "Invalid read-only mission";
            Keys[304] = "Invalid device";
            Keys[305] = "Do you want to stop the processing?";
            Keys[306] = "Invalid data:";
            Keys[307] = "Bridges Processing";
            Keys[308] = "Data processing";
            Keys[309] = "Standard Process";
            Keys[310] = "Migration Process";
            Keys[311] = "Propagation Vel ";
            Keys[312] = "Rebars";
            Keys[313] = "Rebars detection";
            Keys[314] = "Deterioration evaluation";
            Keys[315] = "Concrete cover";
            Keys[316] = "Asphalt base detection";
            Keys[317] = "Thickness measurement";
            Keys[318] = "Use 'asphalt_layer' input";
            Keys[319] = "Data Loading";
            Keys[320] = "Migration 2D and Half";
            Keys[321] = "Input";
            Keys[322] = "Output";
            Keys[323] = "Prop. Vel *1.e6";
            Keys[324] = "Use extimated points";
            Keys[325] = "Merging swaths";
            Keys[326] = "No VV Files! The session will be stopped.";
            Keys[327] = "Loading";
            Keys[328] = "Tot. Scans";
            Keys[329] = "Migration 2D + 1/2";
            Keys[330] = "Scan";
            Keys[331] = "Processing";
            Keys[332] = "Migration T plane completed";
            Keys[333] = "Migration T plane completed";
            Keys[334] = "Fusion HF-LF";
            Keys[335] = "Fusion Parameters";
            Keys[336] = "above";
            Keys[337] = "below";
            Keys[338] = "Transition depth ";
            Keys[339] = "HF weights (%)";
            Keys[340] = "LF weights (%)";
            Keys[341] = "Input";
            Keys[342] = "Ouput only on HF channels";
            Keys[343] = "Time scale";
            Keys[344] = "Depth scale";
            Keys[345] = "Map orientation";
            Keys[346] = "Wiggled";
            Keys[347] = "Y/X aspect";
            Keys[348] = "must be in the range: ";
            Keys[349] = "Altitude ";
            Keys[350] = "Use base line";
            Keys[351] = "Use Ext. GPS";
            Keys[352] = "Antenna's height";
            Keys[353] = "Sweep interpolation";
            Keys[354] = "Image Processing";
            Keys[355] = "Sweep decimation";
            Keys[356] = "Min distance among GPS points";
            Keys[357] = "Dielectric constant";
            Keys[358] = "Previous Scan";
            Keys[359] = "Next Scan";
            Keys[360] = "Processing Report";
            Keys[361] = "Empty project";
            Keys[362] = "Elevation type";
            Keys[363] = "Apply DTM";
            Keys[364] = "Radar profile's spacing is excessive: can't proceed with generation of transversal synthetic profiles";
            Keys[365] = "discarded due to different spatial step";
            Keys[366] = "SRS Manager";
            Keys[367] = "Track characteristic";
            Keys[368] = "Assets";
            Keys[369] = "Add/Edit";
            Keys[370] = "Statistic";
            Keys[371] = "Automatic characteristic evaluation";
            Keys[372] = "Edit automatic parameters";
            Keys[373] = "Edit automatic results";
            Keys[374] = "Export automatic evaluation results";
            Keys[375] = "Ballast fouling";
            Keys[376] = "Ballast moisture";
            Keys[377] = "Moisture at the base of the ballast";
            Keys[378] = "Undulation of ballast";
            Keys[379] = "Abort";
            Keys[380] = "Define Prop. Vel.";
            Keys[381] = "Transversal synthetic profiles maker";
            Keys[382] = "SCAN to DT converter";
            Keys[383] = "Radar config.";
            Keys[384] = "Convert";
            Keys[385] = ": file XML not found";
            Keys[386] = "Ballast";
            Keys[387] = "Sub Ballast";
            Keys[388] = "Protecting layer";
            Keys[389] = "Subgrade";
            Keys[390] = "Automatic characteristics view";
            Keys[391] = "Undulation step";
            Keys[392] = "Threshold";
            Keys[393] = "Enabled SRS parameters view";
            Keys[394] = "EOB Intensity ";
            Keys[395] = "UBMD ";
            Keys[396] = "BCont ";
            Keys[397] = "Range";
            Keys[398] = "Thresholds";
            Keys[399] = "Undulation";
            Keys[400] = "Interpolation setting";
            Keys[401] = "Do you want to save the new data?";
            Keys[402] = "BR: bridge";
            Keys[403] = "LC: level crossing";
            Keys[404] = "SW: switch";
            Keys[405] = "TU: tunnel";
            Keys[406] = "Generic";
            Keys[407] = "Checking files size";
            Keys[408] = "Distance ";
            Keys[409] = "Distance from Mkrs ";
            Keys[410] = "SRS VIEWER";
            Keys[411] = "Overlapping";
            Keys[412] = "Automatic Save Image";
            Keys[413] = "cannot be negative";
            Keys[414] = "X Start";
            Keys[415] = "X End";
            Keys[416] = "Depth Start";
            Keys[417] = "Depth End";
            Keys[418] = "Do you want to save the whole map?";
            Keys[419] = "Process?";
            Keys[420] = "Reverse direction";
            Keys[421] = "Estimate 1° Mkr";
            Keys[422] = "Estimate parameters";
            Keys[423] = "Apply tilt data";
            Keys[424] = "Tilt data files";
            Keys[425] = " : moved into Invalida Data folder because too short";
            // The escaped backslash is stored as one backslash character. PrintLine and LineInput
            // carry it through unchanged.
            Keys[426] = " : moved into Invalida Data folder because too long. See ...Invalid Data\\";
            Keys[427] = "This layer contains too few points!";
            Keys[428] = "N.A.";
            Keys[429] = "Invalid directory:";
            Keys[430] = "Raw data";
            Keys[431] = "Processed data";
            Keys[432] = "Single file length";
            Keys[433] = "Destination folder";
            Keys[434] = "Warning on file";
            Keys[435] = "geoid height values not available. Elevation could not be correct";
            Keys[436] = "Data conversion successfully completed!";
            Keys[437] = "Position data";
            Keys[438] = "Data to be converted";
            Keys[439] = "Project folder";
            Keys[440] = "Select project radar config.";
            Keys[441] = "Invalid swaths: ";
            Keys[442] = "Markers: missing data! Do you want to use internal markers?";
            Keys[443] = "On track";
            Keys[444] = "On vehicle";
            Keys[445] = "Arm length";
            Keys[446] = "Raw scans";
            Keys[447] = "Writing data";
            Keys[448] = "Writing position";
            Keys[449] = "Propagation velocity definition";
            Keys[450] = "Hyperbole fitting extimation";
            Keys[451] = "Fix depth";
            Keys[452] = "Fix dielectric constant";
            Keys[453] = "Propagation velocity";
            Keys[454] = "Enter depth";
            Keys[455] = "Enter dielectric constant";
            Keys[456] = "Invalid depth";
            Keys[457] = "Invalid dielectric constant";
            Keys[458] = "A-Scan";
            Keys[459] = "Horizontal zoom %";
            Keys[460] = "Vertical Zoom %";
            Keys[461] = "Link";
            Keys[462] = "Un-Link";
            Keys[463] = "The value must be >= than ";
            Keys[464] = "The value must be <= than ";
            Keys[465] = "The value must be a positive number ";
            Keys[466] = "WARNING: click on the B-scan to set the evaluation point ";
            Keys[467] = "Invalid propagation velocity";
            Keys[468] = "Enter propagation velocity";
            Keys[469] = "SK: sink";
            Keys[470] = "BC: ballast capsule";
            Keys[471] = "WU: watery unusual";
            Keys[472] = "RS: rising soil";
            Keys[473] = "BT: ballast contamination";
            Keys[474] = "SL: subgrade loose";
            Keys[475] = "BU: bed uneven";
            Keys[476] = "LN: loosen";
            Keys[477] = "TT: thin bed thickness";
            Keys[478] = "SH: sink hole";
            Keys[479] = "KA: Karst";
            Keys[480] = "Edit item";
            Keys[481] = "Export completed!";
            // The last default index. Keys 483 to MaxKeys keep whatever they held before, which is
            // null on a new object.
            Keys[482] = "Cavity detection";
        }
    }
}
