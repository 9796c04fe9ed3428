namespace Interpreter.My
{
    /// <summary>The My.Computer that Language.Init uses, as a VB project has it.</summary>
    internal static class MyProject
    {
        internal static readonly Microsoft.VisualBasic.Devices.Computer Computer = new Microsoft.VisualBasic.Devices.Computer();
    }
}
