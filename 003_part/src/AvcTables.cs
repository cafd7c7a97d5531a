using System;
using System.Collections.Generic;

namespace GalroVia.H264LevelEditor
{
    /// <summary>
    /// H.264 levels by level_idc.
    /// </summary>
    public enum AVCLevelsEnum : byte
    {
        Unknown = 0,
        Level10 = 10,
        Level11 = 11,
        Level12 = 12,
        Level13 = 13,
        Level20 = 20,
        Level21 = 21,
        Level22 = 22,
        Level30 = 30,
        Level31 = 31,
        Level32 = 32,
        Level40 = 40,
        Level41 = 41,
        Level42 = 42,
        Level50 = 50,
        Level51 = 51,
        Level52 = 52
    }

    /// <summary>
    /// H.264 profiles by profile_idc.
    /// </summary>
    public enum AVCProfilesEnum
    {
        Unknown = 0,
        Baseline = 66,
        Main = 77,
        Extended = 88,
        High = 100,
        High10 = 110,
        High422 = 122,
        High444 = 244
    }

    /// <summary>
    /// The byte patterns of the H.264 specification that locate a level_idc.
    /// </summary>
    internal static class AvcTables
    {
        /// <summary>
        /// The bytes that stand right before profile_idc: an SPS NAL header (nal_unit_type 7 with
        /// nal_ref_idc 1 to 3) and an avcC record's configurationVersion 1.
        /// </summary>
        internal static readonly byte[] ProfileMarkers = { 0x27, 0x47, 0x67, 0x01 };

        private static readonly Dictionary<AVCProfilesEnum, byte[][]> codes = new Dictionary<AVCProfilesEnum, byte[][]>();

        static AvcTables()
        {
            foreach (AVCProfilesEnum profile in Enum.GetValues(typeof(AVCProfilesEnum)))
            {
                codes.Add(profile, Codes(profile));
            }
        }

        /// <summary>
        /// The profile's {profile_idc, constraint_set flags} pairs, the one with no flags first.
        /// Scan asks for them at every candidate byte, so they are built once.
        /// </summary>
        internal static byte[][] ProfileCodes(AVCProfilesEnum profile)
        {
            return codes[profile];
        }

        /// <summary>
        /// The flags are constraint_set0 to constraint_set5 in the top six bits.
        /// </summary>
        private static byte[][] Codes(AVCProfilesEnum profile)
        {
            byte idc = (byte)profile;
            switch (profile)
            {
                case AVCProfilesEnum.Baseline: // constrained baseline sets constraint_set1
                    return new byte[][] { new byte[] { idc, 0x00 }, new byte[] { idc, 0x40 }, new byte[] { idc, 0x80 }, new byte[] { idc, 0xC0 }, new byte[] { idc, 0xE0 } };
                case AVCProfilesEnum.Main:
                    return new byte[][] { new byte[] { idc, 0x00 }, new byte[] { idc, 0x40 } };
                case AVCProfilesEnum.High: // progressive high sets constraint_set4, constrained high also constraint_set5
                    return new byte[][] { new byte[] { idc, 0x00 }, new byte[] { idc, 0x08 }, new byte[] { idc, 0x0C } };
                case AVCProfilesEnum.High10:
                case AVCProfilesEnum.High422:
                case AVCProfilesEnum.High444: // the intra profiles set constraint_set3
                    return new byte[][] { new byte[] { idc, 0x00 }, new byte[] { idc, 0x10 } };
                default:
                    return new byte[][] { new byte[] { idc, 0x00 } };
            }
        }

        /// <summary>
        /// The level's name, e.g. "4.1" for level_idc 41.
        /// </summary>
        internal static string LevelName(AVCLevelsEnum level)
        {
            return ((byte)level / 10) + "." + ((byte)level % 10);
        }
    }
}
