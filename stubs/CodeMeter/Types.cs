// Stand-in for the CodeMeter runtime API (WibuCmNET): the data classes and option enums that
// CAMMAN's licence code reads. The stand-in never fills them, since no container exists.
using System;

namespace CodeMeter
{
    public class CmAccess
    {
        public enum Option : uint
        {
            eCmAccess2_OpenSubsystem = 1,
            eCmAccess2_OpenProductItem = 2,
            eCmAccess2_OpenSmartBox = 4
        }
        public Option Ctrl;
        public uint FirmCode;
        public uint ProductCode;
    }

    public class CmAccess2
    {
        public CmAccess.Option Ctrl;
        public uint FirmCode;
        public uint ProductCode;
        public uint ProductItemReference;
        public uint BoxMask;
        public uint SerialNumber;
        public string Servername = "";
    }

    [Flags]
    public enum CmAccessOption : uint
    {
        eCmAccess_Network = 1,
        eCmAccess_NoUserlimit = 2
    }

    public enum CmGetInfoOption : uint
    {
        eCmGetInfo_SYSINFO, eCmGetInfo_BoxInfo, eCmGetInfo_TransferInfo, eCmGetInfo_LtHistory,
        eCmGetInfo_ActItemInfo, eCmGetInfo_ItemTransferOptions, eCmGetInfo_EntryDataList,
        eCmGetInfo_LicenseCluster, eCmGetInfo_CheckoutsExt
    }

    [Flags]
    public enum CmGetServersOption : uint
    {
        eGetServers_IncludeLocal = 1,
        eGetServers_IncludeRemote = 2
    }

    [Flags]
    public enum CmGetBoxContentsOption : uint
    {
        eGetBoxContents_DetailedLicensesOnly = 1,
        eGetBoxContents_ReturnedLicensesCleanup = 2,
        eGetBoxContents_ExpiredLicensesCleanup = 4
    }

    [Flags]
    public enum CmLtFlags : uint
    {
        eCmLtFlag_TransferServer = 1,
        eCmLtFlag_FullReturn = 2,
        eCmLtFlag_FirmItem = 4,
        eCmLtFlag_ImportFirmItemUpdate = 8,
        eCmLtFlag_AnyLicense = 16
    }

    public enum CmLtCleanupOption : uint { eCmLtCleanup_ExpiredAndReturned = 1 }

    public enum CmExecuteRemoteUpdateOption : uint { eCmExecuteLicenseImport = 1 }

    public class CmTime
    {
        public ushort Year, Month, Day, Hours, Minutes, Seconds;
        public uint SecondsSince01_01_2000;
        private static readonly DateTime Epoch = new DateTime(2000, 1, 1, 0, 0, 0, DateTimeKind.Utc);

        public CmTime() { }
        public CmTime(uint seconds) { SetTime(seconds); }
        public CmTime(CmTime time) { SetTime(time.GetTime()); }

        public void SetTime(uint seconds)
        {
            SecondsSince01_01_2000 = seconds;
            DateTime d = Epoch.AddSeconds(seconds);
            Year = (ushort)d.Year; Month = (ushort)d.Month; Day = (ushort)d.Day;
            Hours = (ushort)d.Hour; Minutes = (ushort)d.Minute; Seconds = (ushort)d.Second;
        }

        public uint GetTime()
        {
            if (Year == 0) return SecondsSince01_01_2000;
            DateTime d = new DateTime(Year, Month, Day, Hours, Minutes, Seconds, DateTimeKind.Utc);
            return (uint)(d - Epoch).TotalSeconds;
        }

        public DateTime GetDateTime() { return Epoch.AddSeconds(GetTime()).ToLocalTime(); }
    }

    public class CmBoxInfo
    {
        public uint BoxMask;
        public uint SerialNumber;
        public byte MajorVersion;
        public byte MinorVersion;
    }

    public class CmBoxEntry2
    {
        public enum Status : uint { eTransferBorrowed = 1, eTransferRemoved = 2, eTransferReturned = 3 }
        public Status TransferStatus;
        public uint FirmCode, ProductCode, ProductItemRef, ModuleRef, FeatureMap, LicenseQuantity;
        public uint TransferBoxMask, TransferSerialNumber;
        public byte[] TransferId = new byte[0];
        public CmTime ExpirationTime = new CmTime();
        public CmTime TransferBorrowExpirationTime = new CmTime();
        public CmTime UsagePeriodStartTime = new CmTime();
        public uint UsagePeriodLifeTime;
    }

    public class CmSystem
    {
    }

    public class CmActLicenseInfo2
    {
        public string CmActId = "";
        public uint TelephoneId;
        public uint FirmCode;
    }

    public class CmLtRequest
    {
        public uint FirmCode;
    }

    public class CmLtTransfer
    {
        public enum Option : uint { eCmLtTransfer_BorrowSourceInList = 1 }
        public Option Ctrl;
        public CmTime BorrowExpirationTime = new CmTime();
    }

    public class CmLtHistory
    {
        public enum HistoryStatus : uint { ePushTransfer = 1 }
        public HistoryStatus Status;
        public byte[] TransferId = new byte[0];
    }

    public class CmLtTransferOptions
    {
        public enum eTransferType : uint { eTransferType_Generic = 1 }
        public eTransferType TransferType;
        public uint TransferDepth;
        public uint MaxBorrowPeriod;
    }

    public class CmEntryData
    {
        public uint Ctrl;
        public uint DataLen;
        public byte[] Data = new byte[0];
    }

    public static class CmConvert
    {
        public enum GlobalEntryOption : uint { eGlobalEntry_Description = 1 }
        public static GlobalEntryOption ToGlobalEntryOption(uint ctrl) { return (GlobalEntryOption)ctrl; }
    }

    public class CmNetInfoCluster
    {
        public uint ProductItemRef, Serial, Mask, FirmCode, TotalLicenses, UsedLicenses, FreeLicenses;
    }

    public class CmCredential
    {
        public string Username = "";
    }

    public class CmNetInfoUserExt
    {
        public uint ProductItemRef, Serial, Mask, FirmCode;
        public string ClientAddress = "";
        public CmCredential Credential = new CmCredential();
    }

    public class CmFas
    {
        public uint Mask, Serial;
    }
}
