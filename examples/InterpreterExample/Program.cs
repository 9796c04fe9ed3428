// Writes the translation template Language.txt into a folder (the first argument, else a new
// temporary one) and loads the texts back from it: the file a translator edits and the program
// then reads from its application folder.
using System;
using System.IO;

namespace InterpreterExample
{
    internal static class Program
    {
        private static void Main(string[] args)
        {
            string folder = args.Length > 0 ? args[0] : Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());
            Directory.CreateDirectory(folder);
            var language = new Interpreter.Language();
            language.Init(folder, "Language.txt");
            language.Output(folder);
            Console.WriteLine("Template written: " + Path.Combine(folder, "Language.txt"));

            var loaded = new Interpreter.Language();
            loaded.Init(folder, "Language.txt");
            Console.WriteLine("Text 322 read back: " + loaded.Keys[322]);
        }
    }
}
