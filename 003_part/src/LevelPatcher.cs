/*
 * Finds and rewrites the level byte that follows an H.264 profile code in the first part of a
 * file, and can undo the change from a backup file. A caller runs Prepare to set the path, read
 * limit and match limit, then either Scan followed by WriteLevel, or RestoreFromBackup when
 * HasBackup is true. Scan fills blocks with three-byte copies keyed by file offset and records the
 * profile and level. WriteLevel first saves those original copies to the backup, then sets the
 * level byte in each copy and writes them back; RestoreFromBackup writes the saved pairs into the
 * file and deletes the backup.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.IO;
using System.Windows.Forms;
using System.Threading;
using GalroVia.H264LevelEditor;

/// <summary>
/// H.264 视频数据流处理器
/// </summary>
internal sealed class LevelPatcher
{
    /// <summary>
    /// 文件名
    /// </summary>
    private string fileName;
    /// <summary>
    /// 备份文件名
    /// </summary>
    private string backupFileName;
    /// <summary>
    /// 当前打开的文件头部分读取大小（字节）
    /// </summary>
    private long readLimit;
    /// <summary>
    /// 当前打开的文件可容许修改的最多位置数
    /// </summary>
    private int maxMatches;
    /// <summary>
    /// AVC 版本
    /// </summary>
    private AVCProfilesEnum profile;
    /// <summary>
    /// AVC 等级
    /// </summary>
    private AVCLevelsEnum level;
    /// <summary>
    /// 数据块起始位置和长度的哈希表（实际修改位置/数据偏移量, 数据块副本）
    /// </summary>
    private Dictionary<long, byte[]> blocks;
    /// <summary>
    /// 消息接口对象
    /// </summary>
    private ILogger logger;

    /// <summary>
    /// Names start empty and profile and level Unknown, so Scan and WriteLevel fail until Prepare
    /// has accepted a file.
    /// </summary>
    public LevelPatcher(ILogger logger)
    {
        // 初始化成员变量
        this.fileName = string.Empty;
        this.backupFileName = string.Empty;
        this.profile = AVCProfilesEnum.Unknown;
        this.level = AVCLevelsEnum.Unknown;
        this.blocks = new Dictionary<long, byte[]>();
        this.logger = logger;
    }

    /// <summary>
    /// 初始化视频流文件数据
    /// </summary>
    public bool Prepare(string path, long headSize, int matchLimit)
    {
        try
        {
            // Clearing earlier results and names first means a failed Prepare leaves no earlier
            // file selected, so later Scan and WriteLevel calls fail instead of acting on the
            // previous file.
            this.Reset();
            this.readLimit = headSize;
            this.maxMatches = matchLimit;
            this.fileName = string.Empty;
            this.backupFileName = string.Empty;
            if (string.IsNullOrEmpty(path))
            {
                this.logger.LogError(ResourceStrings.GetString(-117614251),new object[0]);
                return false;
            }
            // Only existence is checked here; the file is not opened until Scan or a write.
            if (!File.Exists(path))
            {
                this.logger.LogError(ResourceStrings.GetString(-117614213), new object[] { path });
                return false;
            }
            this.fileName = path;
            // The backup path is the stream path plus a fixed resource suffix, so each stream has
            // one backup name and HasBackup depends only on that name.
            this.backupFileName = path + ResourceStrings.GetString(-117614316);
            return true;
        }
        catch (Exception ex)
        {
            this.logger.LogException(ex);
            return false;
        }
    }

    /// <summary>
    /// 查找实际需要修改的数据位置
    /// </summary>
    public bool Scan()
    {
        // Reset first so FoundLevel, FoundProfile and MatchCount describe only this scan, even
        // when it fails.
        this.Reset();
        // 检查状态
        if (string.IsNullOrEmpty(this.fileName))
        {
            return false;
        }
        this.logger.WriteLine(ResourceStrings.GetString(-117614331), new object[] { this.readLimit,this.maxMatches });
        FileStream fs = null;
        bool multipleLevels = false;
        try
        {
            // 打开文件进行读取访问
            fs = new FileStream(this.fileName, FileMode.Open, FileAccess.Read, FileShare.Read);
            // 确定需要读取的数据长度
            int getbytes = (int)Math.Min(this.readLimit, fs.Length);
            // getbytes is the smaller of the read limit and the file length; callers in this
            // program pass at most 104857600, so the cast to int holds.
            byte[] buf = new byte[getbytes];
            // 读取文件的头部分
            fs.Seek(0L, SeekOrigin.Begin);
            // Read may return fewer bytes than requested, so getbytes becomes the count actually
            // read and the scan is limited to that.
            getbytes = fs.Read(buf, 0, getbytes);
            // Each candidate needs a marker byte plus three more bytes, so the last start index is
            // getbytes - 4; with 10 bytes read, i runs 0 to 6 and i + 3 reaches index 9 at most,
            // and fewer than 4 bytes means the loop does not run.
            int endpos = getbytes - 1 - 3;
            for (int i=0;i<=endpos;++i)
            {
                // 判断标识符
                if (Array.IndexOf(AvcTables.ProfileMarkers, buf[i]) >= 0)
                {
                    // At a marker byte, every profile except Unknown is tried, and each of its
                    // two-byte codes is compared with the next two bytes.
                    foreach (AVCProfilesEnum prof in Enum.GetValues(typeof(AVCProfilesEnum)))
                    {
                        if (prof != AVCProfilesEnum.Unknown)
                        {
                            // 检查 AVC 版本代码
                            foreach (byte[] code in AvcTables.ProfileCodes(prof))
                            {
                                if (buf[i + 1] == code[0] && buf[i + 2] == code[1])
                                {
                                    // profile keeps the last matching profile, even when the level
                                    // byte after it is then rejected.
                                    this.profile = prof;
                                    // 找到 AVC 等级 ，检查等级是否有修改必要
                                    if ((buf[i + 3] != 0) && Enum.IsDefined(typeof(AVCLevelsEnum), buf[i + 3]))
                                    {
                                        // Only a nonzero level byte that is a defined
                                        // AVCLevelsEnum value counts; the first one becomes the
                                        // reference, and a later different value sets
                                        // multipleLevels, which fails the whole scan after
                                        // reading.
                                        if (this.level == AVCLevelsEnum.Unknown)
                                        {
                                            this.level = (AVCLevelsEnum)buf[i + 3];
                                        }
                                        else
                                        {
                                            if (this.level != (AVCLevelsEnum)buf[i + 3])
                                            {
                                                multipleLevels = true;
                                            }
                                        }
                                        // The logged offset is i + 3, the level byte; the block
                                        // stored next is keyed by i + 1 and copies bytes i + 1 to
                                        // i + 3, the two profile code bytes and the level, so the
                                        // level sits at index 2 of each copy.
                                        this.logger.WriteLine(ResourceStrings.GetString(-117614096),new object[]{i+3,AvcTables.LevelName((AVCLevelsEnum)buf[i+3]), prof.ToString()});
                                        // 添加偏移量到哈希表
                                        this.blocks.Add(i + 1, this.Slice(buf, i + 1, 3));
                                        // 是否已达到限定数量
                                        if (this.blocks.Count >= this.maxMatches)
                                        {
                                            // This break leaves only the code loop; the check
                                            // after the profile loop ends the scan.
                                            break;
                                        }
                                    }
                                }
                            }
                        }
                    }
                }
                // 是否已达到限定数量（或是请求终止线程）
                if ((this.blocks.Count >= this.maxMatches) || (Thread.CurrentThread.ThreadState == ThreadState.AbortRequested))
                {
                    // Scanning stops once maxMatches blocks are held, so with a limit of 1 only
                    // the first match is kept, or when an abort has been requested on this thread.
                    break;
                }
            }
            // The stream is closed and set to null before the result checks so the catch blocks do
            // not close it again.
            fs.Close();
            fs = null;
            // 输出检查结果
            this.logger.WriteLine(ResourceStrings.GetString(-117614198), new object[0]);
            if (multipleLevels)
            {
                this.logger.LogError(ResourceStrings.GetString(-117614173), new object[0]);// 不允许有多个等级
                // Mixed levels discard every match, leaving WriteLevel nothing from this scan to
                // patch.
                this.Reset();
                return false;
            }
        }
        catch (ThreadAbortException)
        {
            // An abort closes the file and returns false without logging.
            if (fs != null)
            {
                fs.Close();
            }
            return false;
        }
        catch (Exception ex)
        {
            // 捕获所有异常 释放资源，返回 False
            if (fs != null)
            {
                fs.Close();
            }
            this.logger.LogException(ex);
            return false;
        }
        // 没发现需要设置的码流
        if (this.blocks.Count == 0)
        {
            // Finding nothing is only reported; Scan still returns true with zero blocks.
            this.logger.LogError(ResourceStrings.GetString(-117614568),new object[0]);
            this.logger.LogError(ResourceStrings.GetString(-117614534),new object[0]);
        }
        return true;
    }
    /// <summary>
    /// 初始化所有与数据流有关的参数
    /// </summary>
    private void Reset()
    {
        // Names and limits survive; only scan results are cleared.
        this.profile = AVCProfilesEnum.Unknown;
        this.level = AVCLevelsEnum.Unknown;
        this.blocks.Clear();
    }
    /// <summary>
    /// 获取 AVC 等级
    /// </summary>
    public AVCLevelsEnum FoundLevel()
    {
        return this.level;
    }
    /// <summary>
    /// 获取 AVC 版本
    /// </summary>
    public AVCProfilesEnum FoundProfile()
    {
        return this.profile;
    }
    /// <summary>
    /// 获取候选数据块数目
    /// </summary>
    public int MatchCount()
    {
        return this.blocks.Count;
    }
    /// <summary>
    /// 备份文件路径
    /// </summary>
    public string BackupPath()
    {
        return this.backupFileName;
    }
    /// <summary>
    /// 是否已经存在备份文件
    /// </summary>
    public bool HasBackup()
    {
        // Only the backup file's existence is checked, not its content.
        return File.Exists(this.backupFileName);
    }
    /// <summary>
    /// 保存（生成） 偏移数据文件
    /// </summary>
    private bool SaveBackup()
    {
        // The backup is overwritten rather than appended, so it holds only the current blocks, one
        // line each with the offset and the bytes in hex.
        var writer = new StreamWriter(this.backupFileName, false);
        try
        {
            foreach (KeyValuePair<long, byte[]> kvp in this.blocks)
            {
                writer.WriteLine(ResourceStrings.GetString(-117614391), kvp.Key.ToString(ResourceStrings.GetString(-117614341)), this.BytesToHex(kvp.Value));
            }
        }
        finally
        {
            if (writer != null)
            {
                writer.Dispose();
            }
        }
        this.logger.WriteLine(ResourceStrings.GetString(-117614366), new object[] { this.backupFileName });
        return true;
    }
    /// <summary>
    /// 设置 H.264 视频流文件中的等级值；如果 keepTime 为 True 则保持原文件修改时间。
    /// </summary>
    public bool WriteLevel(AVCLevelsEnum newLevel, bool keepTime)
    {
        try
        {
            // Requires a file set by Prepare; only the blocks found by the last Scan are written.
            if (string.IsNullOrEmpty(this.fileName))
            {
                this.logger.LogError(ResourceStrings.GetString(-117614461),new object[0]);
                return false;
            }
            if (!File.Exists(this.fileName))
            {
                this.logger.LogError(ResourceStrings.GetString(-117614213), new object[] { this.fileName });
                return false;
            }
            // 检查等级值是否有效
            if (newLevel == AVCLevelsEnum.Unknown)
            {
                this.logger.LogError(ResourceStrings.GetString(-117614429),new object[0]);
                return false;
            }
            else
            {
                // 检查等级值是否修改
                if (this.level == newLevel)
                {
                    // Asking for the level already found is treated as nothing to do and returns
                    // false.
                    this.logger.LogInfo(ResourceStrings.GetString(-117613759),new object[0]);
                    return false;
                }
            }
            // 文件是否为只读属性
            if (!this.EnsureWritable())
            {
                // A read-only file the user declines to unlock stops here, before any backup is
                // written.
                return false;
            }
            // 首先生成偏移数据备份文件
            if (!this.SaveBackup())
            {
                // SaveBackup runs before the block copies are changed below, so the backup holds
                // the original bytes; it returns true or throws, and a throw is caught at the end.
                this.logger.WriteLine(ResourceStrings.GetString(-117613797),new object[0]);
                return false;
            }
            // 修改数据
            foreach (var block in this.blocks.Values)
            {
                // Only the level changes; each block keeps the profile and constraint bytes it
                // was found with.
                block[2] = (byte)newLevel;
            }
            //修改文件（保存原文件时间）
            DateTime lastmodified = File.GetLastWriteTime(this.fileName);
            // The time is read before the stream opens because writing changes it; FileShare.None
            // keeps other openers out while bytes are written at each stored offset.
            FileStream fs = new FileStream(this.fileName, FileMode.Open, FileAccess.Write, FileShare.None);
            try
            {
                foreach (var location in this.blocks)
                {
                    fs.Position = location.Key;
                    fs.Write(location.Value, 0, location.Value.Length);
                }
                // Closing inside try flushes the writes, the finally covers an exception while
                // writing, and level is updated only after every write has been done.
                fs.Close();
                // 标记等级
                this.level = newLevel;
            }
            finally
            {
                if (fs != null)
                {
                    fs.Dispose();
                }
            }
            // 保持原文件修改时间
            if (keepTime)
            {
                // Puts back the time read before writing, so the file's date does not change.
                File.SetLastWriteTime(this.fileName, lastmodified);
            }
            this.logger.WriteLine(ResourceStrings.GetString(-117613787),new object[]{AvcTables.LevelName(newLevel)});
            return true;
        }
        catch (Exception ex)
        {
            // Exceptions are logged and reported as false; a backup saved before the failure stays
            // in place.
            this.logger.LogException(ex);
            return false;
        }
    }
    /// <summary>
    /// 使用备份文件恢复视频流文件原始值；如果 keepTime 为 True 则保持原文件修改时间。
    /// </summary>
    public bool RestoreFromBackup(bool keepTime)
    {
        try
        {
            // Without a backup there is nothing to restore.
            if (!this.HasBackup())
            {
                this.logger.LogError(ResourceStrings.GetString(-117613619),new object[0]);
                return false;
            }
            if (!this.EnsureWritable())
            {
                this.logger.LogError(ResourceStrings.GetString(-117613671),new object[0]);
                return false;
            }
            // 加载偏移数据
            Dictionary<long, byte[]> buf = new Dictionary<long, byte[]>();
            // Every line is parsed and checked before the stream file is opened, so one malformed
            // line aborts with the file untouched.
            StreamReader sr = new StreamReader(this.backupFileName);
            try
            {
                while (!sr.EndOfStream)
                {
                    // 读取一行
                    string sline = sr.ReadLine();
                    // Each line must split into exactly two '|' fields, both starting with the
                    // same resource prefix, which is then removed.
                    string[] fields = sline.Split('|');
                    // 检查数据格式
                    if (fields.Length != 2 || !fields[0].StartsWith(ResourceStrings.GetString(-117613633)) || !fields[1].StartsWith(ResourceStrings.GetString(-117613633)))
                    {
                        // 无效的数据文件格式
                        this.ReportBadData(sline);
                        return false;
                    }
                    // 去掉标识符
                    fields[0] = fields[0].ToLower().Replace(ResourceStrings.GetString(-117613633),string.Empty);
                    fields[1] = fields[1].ToLower().Replace(ResourceStrings.GetString(-117613633),string.Empty);
                    // 转换为数组
                    byte[] bu = this.HexToBytes(fields[1]);
                    // 获取偏移值
                    long li;
                    // The offset is parsed as hexadecimal, so 1a0 gives 416; an odd-length byte
                    // field makes HexToBytes return null and the line is rejected, while non-hex
                    // characters throw and reach the outer catch.
                    if (!long.TryParse(fields[0], System.Globalization.NumberStyles.HexNumber, null, out li) || (bu == null))
                    {
                        this.ReportBadData(sline);
                        return false;
                    }
                    // 加入 Hash 表
                    buf.Add(li, bu);
                }
            }
            finally
            {
                if (sr != null)
                {
                    sr.Dispose();
                }
            }
            //修改文件（保存原文件时间）
            DateTime lastmodified = File.GetLastWriteTime(this.fileName);
            // Offsets and bytes come only from the backup; the file is not rescanned.
            FileStream fs = new FileStream(this.fileName, FileMode.Open, FileAccess.Write, FileShare.None);
            try
            {
                foreach (var location in buf)
                {
                    fs.Position = location.Key;
                    fs.Write(location.Value, 0, location.Value.Length);
                }
                fs.Close();
            }
            finally
            {
                if (fs != null)
                {
                    fs.Dispose();
                }
            }
            // 保持原文件修改时间
            if (keepTime)
            {
                File.SetLastWriteTime(this.fileName, lastmodified);
            }
            // The backup is deleted only after the writes succeed, so a failed restore can be
            // repeated with the same backup.
            this.logger.WriteLine(ResourceStrings.GetString(-117613658), new object[0]);
            // 删除偏移数据
            File.Delete(this.backupFileName);
            this.logger.WriteLine(ResourceStrings.GetString(-117614008), new object[0]);
            return true;
        }
        catch (Exception ex)
        {
            this.logger.LogException(ex);
            return false;
        }
    }
    /// <summary>
    /// 检查视频流文件是否为只读，如是则提示用户是否移除只读属性；若用户拒绝则返回 False。
    /// </summary>
    public bool EnsureWritable()
    {
        // Keeps asking while the read-only flag remains: Yes clears only that flag and rereads the
        // attributes, No returns false. The question is a message box, so the run waits for the
        // user.
        FileAttributes fa = File.GetAttributes(this.fileName);
        while ((fa & FileAttributes.ReadOnly) == FileAttributes.ReadOnly)
        {
            DialogResult dr = MessageBox.Show(AppText.RemoveReadOnlyQuestion(), ResourceStrings.GetString(-117613982), MessageBoxButtons.YesNo, MessageBoxIcon.Question);
            if (dr == DialogResult.Yes)
            {
                File.SetAttributes(this.fileName, fa & ~FileAttributes.ReadOnly);// 移除只读属性
                fa = File.GetAttributes(this.fileName);
            }
            else
            {
                return false;
            }
        }
        return true;
    }
    /// <summary>
    /// 显示数据项读取错误的消息
    /// </summary>
    private void ReportBadData(string line)
    {
        this.logger.LogError(ResourceStrings.GetString(-117614054), new object[] { Environment.NewLine, line });
    }
    /// <summary>
    /// 从数组的指定位置复制指定长度的数据
    /// </summary>
    private byte[] Slice(byte[] source, int offset, int length)
    {
        // Refuses to copy past the buffer end; Scan's endpos bound keeps its calls in range.
        if (offset + length > source.Length)
        {
            throw new ArgumentException(ResourceStrings.GetString(-117613851));
        }
        byte[] result = new byte[length];
        Array.Copy(source, offset, result, 0, length);
        return result;
    }
    /// <summary>
    /// 将十六进制数字字符串转换为二进制数组。"0123456789ABCDEF0123" ==> { 0x01, 0x23, 0x45, 0x67, 0x89, 0xAB, 0xCD, 0xEF, 0x01, 0x23 }
    /// </summary>
    private byte[] HexToBytes(string hex)
    {
        int length = hex.Length;
        // 检查长度 如果参数无效则返回 null
        if ((length & 1) != 0)
        {
            // An odd length cannot form whole bytes and yields null; an empty string yields an
            // empty array.
            return null;
        }
        byte[] result = new byte[length / 2];
        for (int index = 0; index <= length - 1; index+=2)
        {
            // Each pair of characters is parsed in base 16, so 1F gives 0x1F; other characters
            // make Convert.ToByte throw.
            result[index / 2] = Convert.ToByte(hex.Substring(index, 2), 16);
        }
        return result;
    }
    /// <summary>
    /// 将二进制数组转换为十六进制数字字符串。 { 0x01, 0x23, 0x45, 0x67, 0x89, 0xAB, 0xCD, 0xEF } ==> "0123456789ABCDEF"
    /// </summary>
    public string BytesToHex(byte[] data)
    {
        // Capacity is two characters per byte, and each byte is formatted with the resource format
        // string.
        StringBuilder builder = new StringBuilder(data.Length * 2);
        for (int index = 0; index <= data.Length - 1; index++)
        {
            builder.Append(data[index].ToString(ResourceStrings.GetString(-117614341)));
        }
        return builder.ToString();
    }
}
