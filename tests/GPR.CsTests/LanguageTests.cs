/*
 * Round-trips Interpreter.Language. Output writes the template, one default line is changed, and a
 * fresh Init reads the change for that key while other keys keep their defaults. A folder with no
 * file leaves the built-in texts.
 */
using System.IO;
using Xunit;

namespace GPR.CsTests
{
    public class LanguageTests
    {
        [Fact]
        public void TemplateWrittenChangedAndReadBackOverridesTheDefault()
        {
            string dir = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());
            Directory.CreateDirectory(dir);
            var writer = new Interpreter.Language();
            writer.Init(dir, "Language.txt");
            string original = writer.Keys[322];
            writer.Output(dir);
            string file = Path.Combine(dir, "Language.txt");
            Assert.True(File.Exists(file));
            string[] lines = File.ReadAllLines(file);
            // IndexOf finds the first line equal to text 322's default, and that line is replaced.
            lines[System.Array.IndexOf(lines, original)] = "Uscita";
            File.WriteAllLines(file, lines);

            var reader = new Interpreter.Language();
            reader.Init(dir, "Language.txt");
            Assert.Equal("Uscita", reader.Keys[322]);
            // Text 275 was not edited, so it reads back unchanged.
            Assert.Equal(writer.Keys[275], reader.Keys[275]);
        }

        [Fact]
        public void MissingFileKeepsTheDefaults()
        {
            var language = new Interpreter.Language();
            // The random folder name is never created, so Init finds no Language.txt.
            language.Init(Path.GetTempPath() + Path.GetRandomFileName(), "Language.txt");
            Assert.Equal("Output", language.Keys[322]);
        }
    }
}
