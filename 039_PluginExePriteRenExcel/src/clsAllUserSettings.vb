Imports System.ComponentModel
Imports GalbeVex

' Klasse all-user-parameter
Partial Public Class clsAllUserSettings
#Region "Enums"
  ''' <summary>
  ''' Bearbeitungsart einer Adresse (Intern oder Extern)
  ''' </summary>
  ''' <remarks></remarks>
  Public Enum enumAddressMode
    <Description("Interal")> Internal
    <Description("External")> External
  End Enum

  ''' <summary>
  ''' OAL-Type
  ''' </summary>
  ''' <remarks></remarks>
  Public Enum enumOALType
    ''' <summary>
    ''' OALType is cast back to this enum when settings load, so reordering or inserting members can
    ''' change what already saved values mean.
    ''' </summary>
    <Description("GAL")> GAL
    <Description("PAB")> PAB
  End Enum

  Public Enum enumExcelMode
    <Description("Open")> Open
    <Description("Print")> Print
    <Description("Close")> Close
    <Description("PrintClose")> PrintClose
    <Description("Save")> Save
  End Enum

#End Region ' Enums

End Class ' clsAllUserSettings
