namespace GalroVia.H264LevelEditor
{
    /// <summary>
    /// The process's exit codes, returned by EditRunner.Main.
    /// </summary>
    public enum ExitCode
    {
        Success = 0,
        InvalidArgument,
        MissingArgument,
        FileNotFound,
        ChangeFailed,
        RestoreFailed
    }
}
