// STAND-IN: the program's hidden strings. The real texts are kept from the reader in a string table
// looked up by number, and by the project's rule none is decoded or written out here. GetString
// returns its key as text, so an option's name is its key (e.g. "-117613074"); each AppText member
// returns its own name and one placeholder for each argument that its caller passes.
namespace GalroVia.H264LevelEditor
{
    internal static class AppText
    {
        internal static string VersionText()
        {
            return "VersionText {0} {1} {2}";
        }

        internal static string LevelsText()
        {
            return "LevelsText {0} {1} {2}";
        }

        internal static string RemoveReadOnlyQuestion()
        {
            return "RemoveReadOnlyQuestion";
        }
    }
}

internal static partial class ResourceStrings
{
    internal static string GetString(int key)
    {
        return key.ToString();
    }
}
