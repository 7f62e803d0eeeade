''' <summary>
''' Mail of the SAP call (/t): how the recipient of the mail is found.
''' </summary>
Public Class clsSmtp
  Public Class clsOutlookEmail
    ''' <summary>smEmailAddress: the CAM field holds the mail address; smAddressList: it holds a name that the
    ''' address list resolves, the column SmtpEmailTo of the entry found gives the address.</summary>
    Public Enum enumSendMode
      smEmailAddress = 0
      smAddressList = 1
    End Enum
  End Class
End Class

''' <summary>dlgScan: scNoDialog moves a single scan with one target at once; scDialog always waits for the user.</summary>
Public Enum enumScanDlgMode
  scNoDialog = 0
  scDialog = 1
End Enum

''' <summary>PdfModeSettingsCam: how the PDF fields of a template are filled (ElraBex.ElraBex.EnumPdfSettingsCam).</summary>
Public Enum enumPdfModeSettings
  mpsStandard = 0
End Enum
