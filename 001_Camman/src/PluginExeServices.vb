' Builds the list of external program plugins from the add-in table. It keeps only rows whose Show
' value is positive and matches one of the requested bit masks.
Imports System.Data
Imports System.Data.Common

Public Class PluginExeServices
    Implements PluginIface.IPluginExeServices

    Sub New()
        ' The list must exist before FillPluginExeInfos runs, because that method clears it first.
        _PluginExeInfos = New PluginExeInfos
    End Sub

    Property PluginExeInfos() As PluginIface.IPluginExeInfos Implements PluginIface.IPluginExeServices.PluginExeInfos
    ''' <summary>
    ''' Clears and refills the list on each call. Any error, such as a DBNull Show value, appears in
    ''' a message box, and the list then holds only the rows added before the error.
    ''' </summary>
    Public Sub FillPluginExeInfos(ByVal lstShow As List(Of Integer)) Implements PluginIface.IPluginExeServices.FillPluginExeInfos
        Try
            _PluginExeInfos.Clear()
            Dim dsAddins As New clsDsAddins
            Dim regAddins As New clsTableLayoutRegistry(dsAddins)
            dsAddins.DataLoad()
            Dim intShow As Integer
            For Each dr As DataRow In dsAddins.Tables(0).Rows
                intShow = CInt(dr("Show"))
                If intShow > 0 AndAlso DualNoInNoOfList(intShow, lstShow) Then
                    Dim info As New Camman.PluginExeInfo(dr)
                    Me.PluginExeInfos.Add(info)
                End If
            Next
            dsAddins = Nothing
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Returns True when some entry has all its bits set in intNo. With intNo 6, an entry of 2
    ''' matches while 1 does not, and an entry of 0 matches every value.
    ''' </summary>
    Private Function DualNoInNoOfList(ByVal intNo As Integer, ByVal lstNo As List(Of Integer)) As Boolean
        For Each i As Integer In lstNo
            If (i And intNo) = i Then Return True
        Next
        Return False
    End Function
End Class
