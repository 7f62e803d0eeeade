/*
 * Defines the integer codes of the HistEvType enumeration and the IArsCreator COM interface, whose
 * methods each return a TDArs built from a different input: a matrix, three points, a face, a
 * curve end, a profile, or an existing TDArs that is aligned or transformed. The enum's values are
 * fixed numbers rather than positions, so existing values must not change. The interface's member
 * order sets its vtable layout, so members must not be reordered or removed.
 */
namespace RalriLia
{
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    /// <summary>
    /// The underlying type is int; a member without an initializer takes the previous value plus
    /// one, and the explicit values mix decimal and hexadecimal.
    /// </summary>
    public enum HistEvType
    {
        /// <summary>
        /// HistEvNULL is 0 as the first implicit member, which is also the value of
        /// default(HistEvType).
        /// </summary>
        HistEvNULL,
        /// <summary>
        /// Implicit numbering runs HistEvCREA 1, HistEvPOSIZ 2, HistEvCOMP 3, HistEvFEAT 4,
        /// HistEvPOSN 5; inserting a member here would shift every value after it.
        /// </summary>
        HistEvCREA,
        HistEvPOSIZ,
        HistEvCOMP,
        HistEvFEAT,
        HistEvPOSN,
        /// <summary>
        /// The numbering jumps from 5 to 10, so the integers 6 to 9 name no member; casting them
        /// still succeeds, but Enum.IsDefined returns false and ToString prints the number.
        /// </summary>
        HistEvSOL = 10,
        HistEvPROF = 11,
        HistEvDPOINT = 12,
        HistEvDAXIS = 13,
        HistEvDPLANE = 14,
        /// <summary>
        /// 0x11 is 17, which skips 15 and 16; the next members run 18, 19, 20, 21, 22, 23, 24
        /// across hex and decimal literals.
        /// </summary>
        HistEvDARC = 0x11,
        HistEvFLIP = 0x12,
        HistEvDROPF = 0x13,
        HistEvDPTNULL = 20,
        HistEvDPTVRTX = 21,
        HistEvDPTEDGE = 0x16,
        HistEvDPTFACE = 0x17,
        HistEvDPTAXIS = 0x18,
        /// <summary>
        /// HistEvCOPY is 30 and HistEvTRF 0x1f is 31; 34 (0x22) has no member.
        /// </summary>
        HistEvCOPY = 30,
        HistEvTRF = 0x1f,
        HistEvTHREAD = 0x20,
        HistEvDRVFRM = 0x21,
        HistEvPATT = 0x23,
        HistEvDRAFT = 40,
        HistEvXH = 50,
        /// <summary>
        /// From here the codes grow in larger steps: 100 through 111 (0x6f), then 400, 420, 500 to
        /// 502, and 600, 601, 610 to 613.
        /// </summary>
        HistEvBOOL = 100,
        HistEvFILL = 0x65,
        HistEvSWEEP1 = 0x66,
        HistEvSWEEPN = 0x67,
        HistEvSWEEP2 = 0x68,
        HistEvCHAMF = 0x69,
        HistEvBOOLOC = 0x6a,
        HistEvSHELL = 0x6b,
        HistEvSOLDRAFT = 0x6c,
        HistEvUNBEND = 0x6d,
        HistEvBEND = 110,
        HistEvSOLSPLIT = 0x6f,
        HistEvFSWB = 400,
        HistEvSMARTFEAT = 420,
        HistEvASSYARCH = 500,
        HistEvASSYCOMP = 0x1f5,
        HistEvASSYLINK = 0x1f6,
        HistEvLYMODEL = 600,
        HistEvLYVIEW = 0x259,
        HistEvLINE = 610,
        HistEvARC = 0x263,
        HistEvLYAXIS = 0x264,
        HistEvGRPOS = 0x265,
        /// <summary>
        /// 0x3e9 is 1001; this block runs 1001 to 1004, then 1010 (0x3f2), then 1020 to 1022 (0x3fc
        /// to 0x3fe).
        /// </summary>
        HistEvSLIN = 0x3e9,
        HistEvSROT = 0x3ea,
        HistEvSPND1B = 0x3eb,
        HistEvSWNSPN = 0x3ec,
        HistEvREPLMAK = 0x3f2,
        HistEvSRFTOSOL = 0x3fc,
        HistEvCRV = 0x3fd,
        HistEvSRF = 0x3fe,
        /// <summary>
        /// From 1030 on, every value is decimal and consecutive except that 1039 and 1057 to 1059
        /// have no member.
        /// </summary>
        HistEvIDATA = 1030,
        HistEvGENERIC = 1031,
        HistEvMOD = 1032,
        HistEvNMOD = 1033,
        HistEvEXTRACT = 1034,
        HistEvLBREAK = 1035,
        HistEvGBREAK = 1036,
        HistEvCONVTONURBS = 1037,
        HistEvPARTIALCOPYSOL = 1038,
        HistEvRULSRF = 1040,
        HistEvPROPSRF = 1041,
        HistEvSPINEDSRF = 1042,
        HistEvBPLANESRF = 1043,
        HistEvSWSRF = 1044,
        HistEvLOFTEDSRF = 1045,
        HistEvPPSRF = 1046,
        HistEvGMBEND = 1047,
        HistEvGMTWIST = 1048,
        HistEvGMADVANCED = 1049,
        HistEvINTERPCRV = 1050,
        HistEvGMREPLICATE = 1051,
        HistEvGMCOMMON = 1052,
        HistEvGMREVBEND = 1053,
        HistEvZMCOMMON = 1054,
        HistEvZMADVANCED = 1055,
        HistEvZMDRAFT = 1056,
        HistEvSHEETMETAL = 1060,
        HistEvSMUNBEND = 1061,
        HistEvSMREBEND = 1062,
        HistEvSMBEND = 1063,
        HistEvSMBENDLINE = 1064,
        HistEvSMSKBEND = 1065,
        HistEvSMFLANGE = 1066,
        HistEvSMSKRIP = 1067,
        HistEvSMCLSCORNER = 1068,
        HistEvSMRIPEDGE = 1069,
        HistEvSYMBREF = 1070,
        HistEvSMSOLFLANGE = 1071,
        HistEvSMEXTRFLANGE = 1072,
        HistEvSMCONSTTHICK = 1073,
        HistEvSMRIPFACE = 1074,
        /// <summary>
        /// HistEvNEWTHREAD 1075 is distinct from HistEvTHREAD 0x20 (32); the two names map to
        /// different codes.
        /// </summary>
        HistEvNEWTHREAD = 1075,
        HistEvGMCAPPING = 1076,
        HistEvCONVCVTONURBS = 1077,
        HistEvCVJOIN = 1078,
        HistEvMEASURE = 1079,
        HistEvCOSCV = 1080,
        HistEvISOPCRV = 1081,
        HistEvSROTSRF = 1082,
        HistEvPROJECTCRV = 1083,
        HistEvBOUNDARYCRV = 1084,
        HistEvINTERSECTCRV = 1085,
        HistEvSECTIONCRV = 1086,
        HistEvSILHOUETTECRV = 1087,
        HistEvOFFSETSRF = 1088,
        HistEvADVPIPE = 1089,
        HistEvMRE = 1090,
        HistEvPRIM = 1091,
        HistEvCUBE = 1092,
        HistEvPARALL = 1093,
        HistEvCYL = 1094,
        HistEvSPHERE = 1095,
        HistEvTORUS = 1096,
        HistEvCONE = 1097,
        HistEvCONNECTCRV = 1098,
        HistEvBLENDINGSHP = 1099,
        HistEvGENERICSWP = 1100,
        HistEvSMSTEPBEND = 1101,
        HistEvPRISM = 1102,
        HistEvPYRAMID = 1103,
        HistEvSOLIDBYPTS = 1104,
        HistEvSEMSEL = 1105,
        HistEvTWEAK = 1106,
        HistEvSKINSPINE = 1107,
        HistEvSOLSKIN = 1108,
        HistEvSKINEXTRACT = 1109,
        HistEvMREMOD = 1110,
        HistEvSKINUNTRIM = 1111,
        HistEvAUTOSOLSKIN = 1112,
        HistEvSKINLOFT = 1113,
        HistEvCVINV = 1114,
        HistEvCVUPDPARAM = 1115,
        HistEvCVEXTTG = 1116,
        HistEvCVSPLIT = 1117,
        HistEvSKINSPLIT = 1118,
        HistEvSKINTRIMBOTH = 1119,
        HistEvSKININVERT = 1120,
        HistEvSKINCONVTONURBS = 1121,
        HistEvSKINEXTEND = 1122,
        HistEvSKINTRIMLIMITS = 1123,
        HistEvCONTINUITYCRV = 1124,
        HistEvSKINCONTINUITY = 1125,
        HistEvSKINSPLITSILH = 1126,
        HistEvCVCONVTONURBS = 1127,
        HistEvSKINBDPLN = 1128,
        HistEvCVCOPY = 1129,
        HistEvADVCRVCONTINUITY = 1130,
        HistEvADVSKINCONTINUITY = 1131,
        HistEvELLIPSE = 1132,
        HistEvHYPERBOLA = 1133,
        HistEvPARABOLA = 1134,
        HistEvGENCONIC = 1135,
        HistEvCVTWODTOTHREED = 1136,
        HistEvCONIC = 1137,
        HistEvCVTRIMLIMITS = 1138,
        HistEvHELIXCV = 1139,
        HistEvCVMODIFYTENSION = 1140,
        HistEvCVTARGETCURVATURE = 1141,
        HistEvHELIXSRF = 1142,
        HistEvSMWIZARD = 1143,
        HistEvSMWIZARDSINGLEPART = 1144,
        HistEvSMINTRIP = 1145,
        HistEvSMINTBEND = 1146,
        HistEvRAKESWP = 1147,
        HistEvLIPBASE = 1148,
        HistEvOFFSETCRV = 1149,
        HistEvTUBENETWORK = 1150,
        HistEvTMMOLDSPLIT = 1151,
        HistEvTMMOLDSOL = 1152,
        HistEvTMSPLITVOLUME = 1153,
        HistEvTMBOOLACROSCOMP = 1154,
        HistEvTMCOOLING = 1155,
        HistEvTMCOOLINGSINGLE = 1156,
        HistEvELECTRODE = 1157,
        HistEvTMINSERTSTDPART = 1158,
        HistEvRULEDSWEEP = 1159,
        HistEvGENROTATIONALSWP = 1160,
        HistEvGENSOLIDSWP = 1161,
        HistEvSTATICMOD = 1162,
        HistEvTMSTDPART = 1163,
        HistEvTMSTDPARTSLOT = 1164,
        HistEvFRAME = 1165,
        HistEvSMRIPVERTEX = 1166,
        HistEvASSYFEAT = 1167,
        /// <summary>
        /// HistEvLASTEVENT, 1168, is the largest value in the enum; a member added with a higher
        /// code would no longer be bounded by it.
        /// </summary>
        HistEvLASTEVENT = 1168
    }

    /// <summary>
    /// TypeLibType 0x1040 is FDispatchable plus FDual, so calls go through the vtable in
    /// declaration order while the DispIds remain for late binding.
    /// </summary>
    [ComImport, Guid("65934081-1014-41A8-86DA-D73C103169BA"), TypeLibType(0x1040)]
    public interface IArsCreator
    {
        /// <summary>
        /// Each Add method returns its TDArs as an interface pointer wrapped by the runtime; input
        /// points, vectors and matrices are passed the same way.
        /// </summary>
        [DispId(1)]
        [return: MarshalAs(UnmanagedType.Interface)]
        TDArs AddArsByMatrix([In, MarshalAs(UnmanagedType.Interface)] IMatrix pMat);
        [DispId(2)]
        [return: MarshalAs(UnmanagedType.Interface)]
        TDArs AddArsOn3Pts([In, MarshalAs(UnmanagedType.Interface)] IPoint pOrig, [In, MarshalAs(UnmanagedType.Interface)] IPoint pX, [In, MarshalAs(UnmanagedType.Interface)] IPoint pXY);
        /// <summary>
        /// pOrig defaults to null, so callers may pass only the face; the origin used in that case
        /// is decided by the server.
        /// </summary>
        [DispId(3)]
        [return: MarshalAs(UnmanagedType.Interface)]
        TDArs AddArsOnFace([In, MarshalAs(UnmanagedType.Interface)] ISmartId pFace, [In, MarshalAs(UnmanagedType.Interface)] IPoint pOrig = null);
        [DispId(4)]
        [return: MarshalAs(UnmanagedType.Interface)]
        TDArs AddArsAlignX([In, MarshalAs(UnmanagedType.Interface)] TDArs pArs, [In, MarshalAs(UnmanagedType.Interface)] IVector pXDir);
        /// <summary>
        /// tMode selects a TD_CV_END value; both trailing points default to null, and pXDir here is
        /// an IPoint, not an IVector.
        /// </summary>
        [DispId(5)]
        [return: MarshalAs(UnmanagedType.Interface)]
        TDArs AddArsOnCurve([In, MarshalAs(UnmanagedType.Interface)] TDCurve pCrv, [In] TD_CV_END tMode, [In, MarshalAs(UnmanagedType.Interface)] IPoint pOrig = null, [In, MarshalAs(UnmanagedType.Interface)] IPoint pXDir = null);
        [DispId(6)]
        [return: MarshalAs(UnmanagedType.Interface)]
        TDArs AddArsOnProfile([In, MarshalAs(UnmanagedType.Interface)] ISmartId pProfile);
        [DispId(7)]
        [return: MarshalAs(UnmanagedType.Interface)]
        TDArs AddArsByTransformation([In, MarshalAs(UnmanagedType.Interface)] TDArs pArs, [In, MarshalAs(UnmanagedType.Interface)] IMatrix pMat);
        /// <summary>
        /// AddArsAlignXPt (DispId 8) differs from AddArsAlignX only in taking the X direction as an
        /// IPoint instead of an IVector.
        /// </summary>
        [DispId(8)]
        [return: MarshalAs(UnmanagedType.Interface)]
        TDArs AddArsAlignXPt([In, MarshalAs(UnmanagedType.Interface)] TDArs pArs, [In, MarshalAs(UnmanagedType.Interface)] IPoint pXDir);
        /// <summary>
        /// AddArsAlignZ mirrors AddArsAlignX but takes a Z direction vector.
        /// </summary>
        [DispId(9)]
        [return: MarshalAs(UnmanagedType.Interface)]
        TDArs AddArsAlignZ([In, MarshalAs(UnmanagedType.Interface)] TDArs pArs, [In, MarshalAs(UnmanagedType.Interface)] IVector pZDir);
    }
}
