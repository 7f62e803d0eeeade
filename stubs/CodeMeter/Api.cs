// Stand-in for the CodeMeter runtime API (WibuCmNET): CodeMeter.Api as CAMMAN calls it.
// No CodeMeter runtime and no licence container exist here: every access returns no handle,
// every list is empty, every licence-transfer call fails, and the last error says why.
using System;

namespace CodeMeter
{
    public class Api
    {
        private ErrorCodes2 _lastError = ErrorCodes2.CMERROR_NO_ERROR;

        internal HCMSysEntry Refuse()
        {
            _lastError = ErrorCodes2.CMERROR_NO_RUNTIME;
            return null;
        }

        private bool Fail()
        {
            _lastError = ErrorCodes2.CMERROR_NO_RUNTIME;
            return false;
        }

        internal HCMSysEntry Access(CmAccessOption option, CmAccess access) { return Refuse(); }
        public HCMSysEntry CmAccess2(CmAccessOption option, CmAccess2 access) { return Refuse(); }
        public bool CmRelease(HCMSysEntry hcmse) { return hcmse == null ? Fail() : true; }
        public object CmGetInfo(HCMSysEntry hcmse, CmGetInfoOption option) { Fail(); return null; }
        public ErrorCodes2 CmGetLastErrorCode2() { return _lastError; }
        public string CmGetLastErrorText() { return _lastError == ErrorCodes2.CMERROR_NO_ERROR ? "" : "No CodeMeter runtime available."; }
        public string[] CmGetServers(CmGetServersOption option) { Fail(); return new string[0]; }
        public Version CmGetVersion(HCMSysEntry hcmse) { Fail(); return new Version(0, 0); }
        public CmBoxInfo[] CmGetBoxes(HCMSysEntry hcmse) { Fail(); return new CmBoxInfo[0]; }
        public CmBoxEntry2[] CmGetBoxContents2(HCMSysEntry hcmse, CmGetBoxContentsOption option, uint firmCode, CmBoxInfo boxInfo) { Fail(); return new CmBoxEntry2[0]; }
        public bool CmLtCreateContext(HCMSysEntry hcmse, CmLtFlags flags, CmLtRequest request, byte[] inData, ref byte[] outData) { return Fail(); }
        public bool CmLtCreateReceipt(HCMSysEntry hcmse, CmLtFlags flags, CmLtRequest request, ref byte[] outData) { return Fail(); }
        public bool CmLtImportUpdate(HCMSysEntry hcmse, CmLtFlags flags, byte[] update) { return Fail(); }
        public bool CmLtDoTransfer(HCMSysEntry hcmse, CmLtFlags flags, CmLtTransfer transfer, byte[] request, ref byte[] response) { return Fail(); }
        public bool CmLtConfirmTransfer(HCMSysEntry hcmse, CmLtFlags flags, byte[] receipt) { return Fail(); }
        public bool CmLtCleanup(HCMSysEntry hcmse, CmLtCleanupOption option) { return Fail(); }
        public bool CmExecuteRemoteUpdate(HCMSysEntry hcmse, CmExecuteRemoteUpdateOption option, byte[] update, object reserved, ref CmFas[] data) { return Fail(); }
    }

}

// Api.CmAccess(option, access) is given as an extension method outside the namespace: CAMMAN imports
// both CodeMeter and CodeMeter.Api, where a method CmAccess beside the class CmAccess would be ambiguous.
public static class CodeMeterApiAccess
{
    public static CodeMeter.HCMSysEntry CmAccess(this CodeMeter.Api api, CodeMeter.CmAccessOption option, CodeMeter.CmAccess access)
    {
        return api.Access(option, access);
    }
}

namespace CodeMeter
{
    /// <summary>Handle of an opened CodeMeter entry; the stand-in never hands one out.</summary>
    public class HCMSysEntry
    {
    }

    public enum ErrorCodes2
    {
        CMERROR_NO_ERROR = 0,
        CMERROR_NO_RUNTIME = 1
    }
}
