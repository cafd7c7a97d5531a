/*
 * Tests the level patcher and the command-line program against a small synthetic clip, written to
 * a fresh temp folder for each test. Each patcher test writes the clip with WriteClip and prepares
 * a LevelPatcher through Prepared. It then calls Scan before reading results or writing a level.
 * The program test instead runs the built executable under mono. xUnit builds a new instance for
 * each test and calls Dispose, so every test gets its own folder and clip.
 */
using System;
using System.Diagnostics;
using System.IO;
using GalroVia.H264LevelEditor;
using Xunit;

public sealed class EditorTests : IDisposable
{
    // An SPS (High profile, level 4.1) at offset 0 and an avcC record with the same level at 32.
    private static readonly byte[] sps = { 0x00, 0x00, 0x00, 0x01, 0x67, 0x64, 0x00, 0x29, 0xAC, 0x2B };
    /// <summary>
    /// The record starts with configurationVersion 1, which is one of the profile markers, so its
    /// profile, flags and level sit at offsets 33, 34 and 35 of the clip; the SPS's level byte sits
    /// at offset 7.
    /// </summary>
    private static readonly byte[] avcC = { 0x01, 0x64, 0x00, 0x29, 0xFF, 0xE1 };
    /// <summary>
    /// The random name keeps runs apart, and Dispose removes the folder with everything in it.
    /// </summary>
    private readonly string folder = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());
    private readonly string clip;

    public EditorTests()
    {
        Directory.CreateDirectory(folder);
        clip = Path.Combine(folder, "clip.264");
    }

    public void Dispose()
    {
        Directory.Delete(folder, true);
    }

    /// <summary>
    /// Returns the bytes written so a test can compare the file after an operation; the fixed write
    /// time lets the WriteLevel test check that the timestamp survives.
    /// </summary>
    private byte[] WriteClip(byte avcCLevel, byte avcCProfile = 0x64, byte avcCFlags = 0x00)
    {
        byte[] data = new byte[64];
        sps.CopyTo(data, 0);
        avcC.CopyTo(data, 32);
        data[33] = avcCProfile;
        data[34] = avcCFlags;
        data[35] = avcCLevel;
        File.WriteAllBytes(clip, data);
        File.SetLastWriteTime(clip, new DateTime(2020, 1, 2, 3, 4, 6));
        return data;
    }

    /// <summary>
    /// Fails the test at once if Prepare rejects the file, so later asserts only exercise Scan and
    /// writing.
    /// </summary>
    private static LevelPatcher Prepared(string path, long headSize = 1024 * 1024, int matchLimit = 10)
    {
        LevelPatcher patcher = new LevelPatcher(new FileAndConsoleLogger());
        Assert.True(patcher.Prepare(path, headSize, matchLimit));
        return patcher;
    }

    [Theory]
    [InlineData("", ExitCode.Success)]
    [InlineData("-117613094", ExitCode.Success)]
    [InlineData("-x", ExitCode.InvalidArgument)]
    [InlineData("-117613074 change", ExitCode.MissingArgument)]
    [InlineData("-117613074 bogus -117613153 clip.264", ExitCode.InvalidArgument)]
    [InlineData("-117613074 change -117613153 missing/clip.264", ExitCode.InvalidArgument)]
    [InlineData("-117613074 change -117613153 other.264", ExitCode.FileNotFound)]
    [InlineData("-117613074 change -117613153 clip.264 -117613171 4.1", ExitCode.InvalidArgument)]
    public void ProgramExitsWithTheCodeOfItsFirstFailedCheck(string args, ExitCode expected)
    {
        byte[] data = WriteClip(0x29);
        // The executable is found next to the test assembly and run from the clip's folder, so
        // clip.264 resolves to the test clip while other.264 does not exist.
        ProcessStartInfo psi = new ProcessStartInfo("mono", "\"" + Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "H264LevelEditor.exe") + "\" " + args);
        psi.WorkingDirectory = folder;
        psi.UseShellExecute = false;
        psi.RedirectStandardOutput = true;
        psi.RedirectStandardError = true;
        using (Process p = Process.Start(psi))
        {
            // Both streams are read to the end before WaitForExit, so a full pipe buffer cannot
            // stall the child process.
            string output = p.StandardOutput.ReadToEnd();
            p.StandardError.ReadToEnd();
            p.WaitForExit();
            Assert.Equal(expected, (ExitCode)p.ExitCode);
            if (expected == ExitCode.Success)
            {
                Assert.Contains("1.0|1.1|1.2|1.3|2.0|2.1|2.2|3.0|3.1|3.2|4.0|4.1|4.2|5.0|5.1|5.2", output);
            }
        }
        // Whether it succeeds or fails, no argument set may change the clip.
        Assert.Equal(data, File.ReadAllBytes(clip));
    }

    // The avcC record's profile and constraint bytes stay as they are, also where they differ
    // from the SPS's.
    [Theory]
    [InlineData(0x64, 0x00, AVCProfilesEnum.High)]
    [InlineData(0x4D, 0x40, AVCProfilesEnum.Main)]
    public void WriteLevelRewritesEveryFoundLevelAndKeepsTheTime(byte avcCProfile, byte avcCFlags, AVCProfilesEnum lastProfile)
    {
        byte[] data = WriteClip(0x29, avcCProfile, avcCFlags);
        LevelPatcher patcher = Prepared(clip);
        Assert.True(patcher.Scan());
        Assert.Equal(2, patcher.MatchCount());
        Assert.Equal(AVCLevelsEnum.Level41, patcher.FoundLevel());
        // The expected profile is that of the avcC record at 32, not the SPS's, so Main is
        // expected in the second case.
        Assert.Equal(lastProfile, patcher.FoundProfile());

        Assert.True(patcher.WriteLevel(AVCLevelsEnum.Level51, true));
        // Level 5.1 is level_idc 51, 0x33, and it lands in both the SPS at 7 and the avcC record
        // at 35.
        data[7] = data[35] = 0x33;
        Assert.Equal(data, File.ReadAllBytes(clip));
        Assert.Equal(new DateTime(2020, 1, 2, 3, 4, 6), File.GetLastWriteTime(clip));
        Assert.True(patcher.HasBackup());
    }

    [Theory]
    [InlineData(1024 * 1024, 1, 1)]
    [InlineData(16, 10, 1)]
    public void ScanStopsAtTheMatchLimitAndTheHeadSize(long headSize, int matchLimit, int expected)
    {
        WriteClip(0x29);
        // With headSize 16, only the SPS at offset 0 lies inside the head and the avcC record at
        // 32 does not, so one match is found; a match limit of 1 gives the same count.
        LevelPatcher patcher = Prepared(clip, headSize, matchLimit);
        Assert.True(patcher.Scan());
        Assert.Equal(expected, patcher.MatchCount());
    }

    [Fact]
    public void ScanFailsOnMixedLevelsAndPassesWithNoSps()
    {
        // The avcC level 0x33 differs from the SPS's 0x29, so Scan fails and keeps no matches.
        WriteClip(0x33);
        LevelPatcher patcher = Prepared(clip);
        Assert.False(patcher.Scan());
        Assert.Equal(0, patcher.MatchCount());

        // An all-zero file holds no profile marker, and finding nothing is not an error.
        File.WriteAllBytes(clip, new byte[64]);
        Assert.True(patcher.Prepare(clip, 1024, 10));
        Assert.True(patcher.Scan());
        Assert.Equal(0, patcher.MatchCount());
    }

    [Theory]
    [InlineData(AVCLevelsEnum.Level41)]
    [InlineData(AVCLevelsEnum.Unknown)]
    public void WriteLevelRefusesTheSameOrAnUnknownLevel(AVCLevelsEnum level)
    {
        byte[] data = WriteClip(0x29);
        LevelPatcher patcher = Prepared(clip);
        Assert.True(patcher.Scan());
        // Level41 equals the found level and Unknown is no target; in either case no byte changes
        // and no backup is made.
        Assert.False(patcher.WriteLevel(level, true));
        Assert.Equal(data, File.ReadAllBytes(clip));
        Assert.False(patcher.HasBackup());
    }

    [Fact]
    public void RestoreWithoutBackupFails()
    {
        WriteClip(0x29);
        Assert.False(Prepared(clip).RestoreFromBackup(true));
    }

    [Fact]
    public void PrepareFailsForAMissingFile()
    {
        LevelPatcher patcher = new LevelPatcher(new FileAndConsoleLogger());
        Assert.False(patcher.Prepare(Path.Combine(folder, "missing.264"), 1024, 10));
        // Scan after a failed Prepare fails too.
        Assert.False(patcher.Scan());
    }
}
