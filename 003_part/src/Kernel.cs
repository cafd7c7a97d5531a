/*
 * Drives a command-line run that patches or restores the level byte of H.264 streams across one or
 * more files. Main calls Execute, which checks switches in a fixed order (help, log file, unknown
 * switches, action, input path) and returns an ExitCode at the first failed check. It then hands
 * the matched file list to ChangeFiles or RestoreFiles. Both read further switches from the shared
 * Arguments reader, drive one LevelPatcher through Prepare and the later calls for each file, and
 * count failures for a summary. All output goes through the shared Log, which Main closes after
 * Execute returns.
 */
using System;
using GalroVia.H264LevelEditor;

internal sealed partial class EditRunner
{
    /// <summary>
    /// Shared by every method here, so Execute and both file handlers query the same parsed command
    /// line instead of receiving arguments.
    /// </summary>
    internal static ArgumentReader Arguments = new ArgumentReader(true);
    /// <summary>
    /// Shared logger: Execute may open a log file on it, each LevelPatcher receives it, and Main
    /// closes it once at the end.
    /// </summary>
    internal static FileAndConsoleLogger Log = new FileAndConsoleLogger();
    /// <summary>
    /// Execute parses the action switch against these member names case-sensitively, so only these
    /// exact lowercase spellings are accepted as names.
    /// </summary>
    public enum ActionEnum
    {
        /// <summary>
        /// 更改文件 H.264 码流中的 level_idc 值
        /// </summary>
        change,
        /// <summary>
        /// 将文件 H.264 码流中的 level_idc 值恢复为正确值。
        /// </summary>
        restore
    }

    /// <summary>
    /// 程序的主入口点。
    /// </summary>
    [STAThread]
    public static int Main()
    {
        // Execute runs to completion, including any early return, before the log is closed, so
        // messages from failed checks still reach an opened log file.
        int exitCode = (int)Execute();
        Log.Close();
        return exitCode;
    }

    public static ExitCode Execute()
    {
        // Reused for each string switch read in turn: log path, action, then input path.
        string value;
        // 输出帮助信息
        if (Arguments.Count() == 0 || Arguments.IsAnySwitchPresent(new string[] { ResourceStrings.GetString(-117613094), ResourceStrings.GetString(-117613115), ResourceStrings.GetString(-117613072), ResourceStrings.GetString(-117613061) }))
        {
            // With no arguments or any of the four help switches, only the version banner and
            // level list are printed and the run succeeds without touching a file; the log switch
            // has not been read yet, so no log file is opened for this output.
            LogVersion();
            LogLevels();
            return ExitCode.Success;
        }
        // 打开日志文件
        value = Arguments.GetSwitchValue<string>(ResourceStrings.GetString(-117613086), string.Empty, true);
        // An empty or absent log switch leaves the logger as it is; the log is opened before
        // LogVersion, so the banner is written after it is open.
        if (!string.IsNullOrEmpty(value))
        {
            Log.OpenLog(value);
        }
        LogVersion();
        // 检查无效参数
        string[] unknownArguments = Arguments.GetUnknownSwitches(new string[] {
            ResourceStrings.GetString(-117613094), ResourceStrings.GetString(-117613115), ResourceStrings.GetString(-117613072),
            ResourceStrings.GetString(-117613061), ResourceStrings.GetString(-117613074), ResourceStrings.GetString(-117613153),
            ResourceStrings.GetString(-117613171), ResourceStrings.GetString(-117613086), ResourceStrings.GetString(-117613121),
            ResourceStrings.GetString(-117613482), ResourceStrings.GetString(-117613456), ResourceStrings.GetString(-117616373) });
        // Any switch outside the twelve known names stops the run before the action is read; all
        // unknown names are joined into one message and the level list is shown.
        if (unknownArguments.Length > 0)
        {
            LogError(ResourceStrings.GetString(-117613548) + string.Join(ResourceStrings.GetString(-117613507), unknownArguments), new object[0]);
            LogLevels();
            return ExitCode.InvalidArgument;
        }
        // 获取操作类型
        value = Arguments.GetSwitchValue<string>(ResourceStrings.GetString(-117613074), string.Empty, true);
        ActionEnum action;
        // A missing action gives MissingArgument, while an unparsable one gives InvalidArgument
        // below.
        if (string.IsNullOrEmpty(value))
        {
            LogError(ResourceStrings.GetString(-117613532), new object[0]);
            return ExitCode.MissingArgument;
        }
        else
        {
            try
            {
                // Enum.Parse without ignoreCase matches member names case-sensitively. It also
                // accepts numeric strings, so a number that names no action is refused here.
                action = (ActionEnum)Enum.Parse(typeof(ActionEnum), value);
                if (!Enum.IsDefined(typeof(ActionEnum), action))
                {
                    throw new ArgumentException(value);
                }
            }
            catch (Exception)
            {
                // Both a name Enum.Parse rejects and the undefined number thrown above end here,
                // with the offending text passed as the message argument.
                LogError(ResourceStrings.GetString(-117613321), new object[] { value });
                LogLevels();
                return ExitCode.InvalidArgument;
            }
        }
        // 获取输入流文件名
        value = Arguments.GetSwitchValue<string>(ResourceStrings.GetString(-117613153), string.Empty, true);
        // The input path switch is required; it may name one file or a wildcard pattern.
        if (string.IsNullOrEmpty(value))
        {
            LogError(ResourceStrings.GetString(-117613429), new object[0]);
            return ExitCode.MissingArgument;
        }
        // 处理文件名(文件名列表)
        string directory = System.IO.Path.GetDirectoryName(value);
        string pattern = System.IO.Path.GetFileName(value);
        if (string.IsNullOrEmpty(directory))
        {
            directory = Environment.CurrentDirectory;
        }
        else
        {
            // Wildcards in the directory part are refused because Directory.GetFiles applies the
            // pattern only to file names.
            if (directory.IndexOfAny(new char[]{'*','?'})>=0)
            {
                LogError(ResourceStrings.GetString(-117612709),new object[]{directory});
                return ExitCode.InvalidArgument;
            }
        }
        if (!System.IO.Directory.Exists(directory))
        {
            LogError(ResourceStrings.GetString(-117612699),new object[]{directory});
            return ExitCode.InvalidArgument;
        }
        // GetFiles searches only the top directory here, so matches in subdirectories are not
        // processed; an exact file name yields at most one entry.
        string[] files = System.IO.Directory.GetFiles(directory, pattern);
        if (files.Length == 0)
        {
            LogError(ResourceStrings.GetString(-117612800),new object[]{value});
            return ExitCode.FileNotFound;
        }
        // ActionEnum has only two members, so the default branch is restore.
        switch (action)
        {
            case (ActionEnum.change):// 改等级
                return ChangeFiles(files);
            default:
                return RestoreFiles(files);
        }
    }
    /// <summary>
    /// 修改操作
    /// </summary>
    private static ExitCode ChangeFiles(string[] files)
    {
        // 获取等级代码
        string levelCode = Arguments.GetSwitchValue<string>(ResourceStrings.GetString(-117613171), string.Empty, true);
        AVCLevelsEnum level;
        if (string.IsNullOrEmpty(levelCode))
        {
            LogError(ResourceStrings.GetString(-117612587),new object[0]);
            return ExitCode.MissingArgument;
        }
        else
        {
            try
            {
                // The enum name is built by putting a resource prefix before the user's code after
                // a resource substring is removed from it, and must then match an AVCLevelsEnum
                // member name exactly.
                level = (AVCLevelsEnum)Enum.Parse(typeof(AVCLevelsEnum), ResourceStrings.GetString(-117612567) + levelCode.Replace(ResourceStrings.GetString(-117613897), string.Empty));
            }
            catch (Exception)
            {
                LogError(ResourceStrings.GetString(-117612655),new object[]{levelCode}
                );
                LogLevels();
                return ExitCode.InvalidArgument;
            }
        }
        // 获取最多修改位置数
        string value = Arguments.GetSwitchValue<string>(ResourceStrings.GetString(-117613121), ResourceStrings.GetString(-117612634), true);
        int maxMatches;
        // The maximum number of patched locations defaults to a resource value and must be an
        // integer from 1 to 10; it bounds how many matches LevelPatcher.Scan collects.
        if (!int.TryParse(value, out maxMatches) || maxMatches < 1 || maxMatches > 10)
        {
            LogError(ResourceStrings.GetString(-117612626),new object[]{value});
            return ExitCode.InvalidArgument;
        }
        // 获取读取数据大小上限（MB）
        value = Arguments.GetSwitchValue<string>(ResourceStrings.GetString(-117613482), ResourceStrings.GetString(-117612948), true);
        int readLimit;
        // The read limit is given in megabytes and must be an integer from 1 to 100.
        if (!int.TryParse(value, out readLimit) || readLimit <1|| readLimit >100)
        {
            LogError(ResourceStrings.GetString(-117613036),new object[]{value});
            return ExitCode.InvalidArgument;
        }
        // 转换为 byte
        readLimit *= 1024 * 1024;
        // After scaling, the limit is at most 100 * 1048576 = 104857600 bytes, which fits in int;
        // 8 becomes 8388608. Here keeping the time depends on a single switch, whereas
        // RestoreFiles accepts either of two.
        bool keepTime = Arguments.IsSwitchPresent(ResourceStrings.GetString(-117613456));
        // One patcher serves every file; Prepare resets its state at the start of each iteration.
        LevelPatcher patcher = new LevelPatcher(Log);
        Log.WriteLine(ResourceStrings.GetString(-117612843),new object[]{files.Length});
        int failed = 0;
        foreach (string file in files)
        {
            Log.WriteLine(ResourceStrings.GetString(-117612851),new object[0]);
            Log.WriteLine(ResourceStrings.GetString(-117612809),new object[]{file});
            // A failed Prepare (empty or missing path) counts as a failure and skips the remaining
            // steps for that file.
            if (!patcher.Prepare(file, readLimit, maxMatches))
            {
                failed++;
            }
            else
            {
                // When a backup already exists the file is first restored, which deletes that
                // backup, so the Scan below sees the original bytes and WriteLevel's new backup
                // records them rather than an earlier patched value.
                if (patcher.HasBackup())// 已经修改过该视频流文件
                {
                    Log.LogInfo(ResourceStrings.GetString(-117612912),new object[0]);
                    // 恢复为原始值
                    if (!patcher.RestoreFromBackup(keepTime))
                    {
                        failed++;
                        continue;
                    }
                }
                // Scan fails on mixed levels, I/O errors or an abort; a scan that finds nothing
                // still returns true and goes on to WriteLevel.
                if (!patcher.Scan())
                {
                    failed++;
                }
                else
                {
                    // WriteLevel also returns false when the found level already equals the
                    // requested one, so such a file is counted as failed.
                    if (!patcher.WriteLevel(level, keepTime))
                    {
                        failed++;
                        continue;
                    }
                }
            }
        }
        // The summary reports total, succeeded (total minus failed) and failed counts; 5 files
        // with 2 failures log 5, 3 and 2.
        Log.WriteLine(ResourceStrings.GetString(-117612851),new object[0]);
        Log.WriteLine(ResourceStrings.GetString(-117616298),new object[0]);
        Log.WriteLine(ResourceStrings.GetString(-117616316),new object[]{files.Length}
        );
        Log.WriteLine(ResourceStrings.GetString(-117616259),new object[]{files.Length - failed}
        );
        Log.WriteLine(ResourceStrings.GetString(-117616366),new object[]{failed}
        );
        // A single failed file makes the whole run return ChangeFailed.
        return failed > 0 ? ExitCode.ChangeFailed : ExitCode.Success;
    }
    /// <summary>
    /// 恢复操作
    /// </summary>
    private static ExitCode RestoreFiles(string[] files)
    {
        // 获取等级代码
        string levelCode = Arguments.GetSwitchValue<string>(ResourceStrings.GetString(-117613171), string.Empty, true);
        // The level switch is required here too and must parse exactly as in ChangeFiles,
        // otherwise the run stops before any file is touched.
        if (string.IsNullOrEmpty(levelCode))
        {
            LogError(ResourceStrings.GetString(-117612587),new object[0]);
            return ExitCode.MissingArgument;
        }
        else
        {
            try
            {
                Enum.Parse(typeof(AVCLevelsEnum), ResourceStrings.GetString(-117612567) + levelCode.Replace(ResourceStrings.GetString(-117613897), string.Empty));
            }
            catch (Exception)
            {
                LogError(ResourceStrings.GetString(-117612655),new object[]{levelCode}
                );
                LogLevels();
                return ExitCode.InvalidArgument;
            }
        }
        // 获取最多修改位置数
        string value = Arguments.GetSwitchValue<string>(ResourceStrings.GetString(-117613121), ResourceStrings.GetString(-117612634), true);
        int maxMatches;
        // Same ranges as ChangeFiles: 1 to 10 matches and 1 to 100 MB.
        if (!int.TryParse(value, out maxMatches) || maxMatches < 1 || maxMatches > 10)
        {
            LogError(ResourceStrings.GetString(-117612626),new object[]{value});
            return ExitCode.InvalidArgument;
        }
        // 获取读取数据大小上限（MB）
        value = Arguments.GetSwitchValue<string>(ResourceStrings.GetString(-117613482), ResourceStrings.GetString(-117612948), true);
        int readLimit;
        if (!int.TryParse(value, out readLimit) || readLimit< 1 || readLimit >100)
        {
            LogError(ResourceStrings.GetString(-117613036),new object[]{value});
            return ExitCode.InvalidArgument;
        }
        // 转换为 byte
        readLimit *= 1024 * 1024;
        // Either of two switches turns on keeping the modification time.
        bool keepTime = Arguments.IsAnySwitchPresent(new string[] { ResourceStrings.GetString(-117616373), ResourceStrings.GetString(-117613456) });
        // 循环处理每个视频流文件
        LevelPatcher patcher = new LevelPatcher(Log);
        Log.WriteLine(ResourceStrings.GetString(-117612843),new object[]{files.Length});
        int failed = 0;
        foreach (string file in files)
        {
            Log.WriteLine(ResourceStrings.GetString(-117612851),new object[0]);
            Log.WriteLine(ResourceStrings.GetString(-117616330),new object[]{file});
            // Restoring needs only Prepare and the backup; no Scan runs, so every byte written
            // comes from the backup file.
            if (!patcher.Prepare(file, readLimit, maxMatches))
            {
                failed++;
                continue;
            }
            else if (patcher.HasBackup())
            {
                if (!patcher.RestoreFromBackup(keepTime))
                {
                    failed++;
                    continue;
                }
            }
            else
            {
                // A file without a backup cannot be restored and is counted as failed.
                Log.LogError(ResourceStrings.GetString(-117616176),new object[0]);
                failed++;
                continue;
            }
        }
        Log.WriteLine(ResourceStrings.GetString(-117612851),new object[0]);
        Log.WriteLine(ResourceStrings.GetString(-117616298),new object[0]);
        Log.WriteLine(ResourceStrings.GetString(-117616316),new object[]{files.Length}
        );
        Log.WriteLine(ResourceStrings.GetString(-117616132),new object[]{files.Length - failed}
        );
        Log.WriteLine(ResourceStrings.GetString(-117616366),new object[]{failed}
        );
        // Any failed file makes the run return RestoreFailed.
        return failed > 0 ? ExitCode.RestoreFailed : ExitCode.Success;
    }
    public static void LogVersion()
    {
        LogInfo(AppText.VersionText(),new object[]{GetCallingAssemblyName().Version.ToString(3), ResourceStrings.GetString(-117616235), ResourceStrings.GetString(-117616216)}
        );
        LogInfo(string.Empty,new object[0]);
    }
    public static void LogLevels()
    {
        System.Text.StringBuilder builder = new System.Text.StringBuilder();
        // Collects every level name except Unknown, each followed by a separator.
        foreach (AVCLevelsEnum level in Enum.GetValues(typeof(AVCLevelsEnum)))
        {
            if (level != AVCLevelsEnum.Unknown)
            {
                builder.Append(AvcTables.LevelName(level)).Append('|');
            }
        }
        // Drops the trailing '|', so levels A and B give A|B.
        builder.Length -= 1;
        LogInfo(AppText.LevelsText(), new object[]{ResourceStrings.GetString(-117616235), ResourceStrings.GetString(-117616216), builder}
        );
    }
    public static void LogInfo(string format, object[] args)
    {
        Log.WriteLine(format, args);
    }
    /// <summary>
    /// 高亮警告输出  
    /// </summary>
    public static void LogError(string format, object[] args)
    {
        Log.LogError(format, args);
    }
    /// <summary>
    /// Returns the name of the assembly containing the method that called this one, which is
    /// LogVersion here.
    /// </summary>
    public static System.Reflection.AssemblyName GetCallingAssemblyName()
    {
        return System.Reflection.Assembly.GetCallingAssembly().GetName();
    }
}

/// <summary>
/// Returns the shared default MySettings instance.
/// </summary>
[global::System.Diagnostics.DebuggerNonUserCode]
internal sealed class SettingsProvider
{
    internal static global::GalroVia.H264LevelEditor.My.MySettings GetSettings()
    {
        return global::GalroVia.H264LevelEditor.My.MySettings.Default;
    }
}
