Imports System.ComponentModel
Imports MelneNorSerializable
Imports MelneNor
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinToolbars
Imports EvteVik

Public Class clsUTbsMng
    'Toolbarmanager für Plugins laden
    'Übergeben Werden die Tools, Buttons und die ButtonGroups.
    'Gefüllt wird:
    '   Ein Tool für jedes Einzelne Modul (Die Verarbeitung wird im Code ausgeführt).
    Public Shared Sub PluginInit(ByRef dUT As Dictionary(Of String, cUT),
                                 ByRef dUB As Dictionary(Of String, cUB),
                                 ByRef dURT As Dictionary(Of String, cURT),
                                 ByRef objPluginCtlServices As PluginIface.IPluginCtlServices,
                                 ByRef objPluginDllServices As PluginIface.IPluginDllServices,
                                 ByRef objPluginExeServices As PluginIface.IPluginExeServices,
                                 intShow As Integer,
                                 lstCtl As List(Of String), lstDll As List(Of String), lstExe As List(Of String))
        ' Runs three passes, one each for Ctl, Dll and Exe plugins. With no key list, a plugin is
        ' shown when its Show value contains every bit of intShow. Example: Show=5, intShow=4
        ' gives 5 And 4 = 4, so it is shown. With intShow=2 it gives 0, so it is hidden, and
        ' intShow=0 shows all plugins. With a key list, Show must be at least intShow and the key
        ' must be listed.
        Dim bTbPlugIns As Boolean = dUB.ContainsKey("TbPlugIns") 'Gibt es den Button letztlich (wird von Optionen noch evaluiert) auch im Toolbar.
        Dim tPlugIns As cUB = Nothing 'Wenn hier null zurückgegeben wird wurde der Button nicht in die Toolbar aufgenommen, somit auch nicht in Optionen.
        If bTbPlugIns = True Then tPlugIns = dUB("TbPlugIns")
        Dim tPopupCalls As cUT = Nothing
        If dUT.ContainsKey("MenuPopupCalls") Then tPopupCalls = dUT("MenuPopupCalls")
        Dim tPopupRows As cUT = Nothing
        ' The MenuPopupRows menu is only filled when a Ctl key list is passed.
        If lstCtl IsNot Nothing AndAlso dUT.ContainsKey("MenuPopupRows") Then tPopupRows = dUT("MenuPopupRows")
        Dim tURT As cURT = Nothing
        Dim tURTGPluginCtl As cURTG = Nothing
        'Ausgabe aller vorhandenen Plugins des Ctrl-Typs
        If objPluginCtlServices IsNot Nothing Then
            Dim objPluginCtl As KeyValuePair(Of String, PluginCtlInfo) = Nothing
            Dim blShow As Boolean = False
            ' This tab object is used only when dURT has no RibbonTabView yet. Otherwise the Ctl
            ' group goes into the existing tab.
            tURT = New cURT(False, New Dictionary(Of String, cURTG))
            tURTGPluginCtl = New cURTG(False, New List(Of cUTP))
            For Each objPluginCtl In CType(objPluginCtlServices.PluginCtlInfos, Dictionary(Of String, PluginCtlInfo))
                If lstCtl Is Nothing Then
                    blShow = (objPluginCtl.Value.Show And intShow) = intShow
                Else
                    blShow = (objPluginCtl.Value.Show >= intShow AndAlso lstCtl.Contains(objPluginCtl.Key))
                End If
                If blShow = True Then
                    ' A tool is created only for keys not already in dUT. Only a newly created key
                    ' is added to the TbPlugIns button and the popup menus. An existing key still
                    ' lands in the ribbon group.
                    If dUT.ContainsKey(objPluginCtl.Key) = False Then
                        dUT.Add(objPluginCtl.Key, New cUT(enumToolType.ButtonTool, ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))
                        If tPlugIns IsNot Nothing Then tPlugIns.UTools.Add(New cUTP(objPluginCtl.Key, DefaultableBoolean.Default))
                        If tPopupCalls IsNot Nothing Then tPopupCalls.UTools.Add(New cUTP(objPluginCtl.Key, DefaultableBoolean.Default))
                        If tPopupRows IsNot Nothing Then tPopupRows.UTools.Add(New cUTP(objPluginCtl.Key, DefaultableBoolean.Default))
                    End If
                    tURTGPluginCtl.UTools.Add(New cUTP(objPluginCtl.Key, DefaultableBoolean.Default))
                End If
            Next
            If tURTGPluginCtl.UTools.Count > 0 Then
                If dURT.ContainsKey("RibbonTabView") Then
                    ' Dictionary.Add throws if this group key already exists. A dURT that already
                    ' holds the plugin groups therefore makes the call fail.
                    dURT("RibbonTabView").URTGs.Add("RibbonTabView_PluginCtl", tURTGPluginCtl)
                Else
                    tURT.URTGs.Add("RibbonTabView_PluginCtl", tURTGPluginCtl)
                    dURT.Add("RibbonTabView", tURT)
                End If
            End If
        End If
        ' A new tab object is created and shared by the Dll and Exe groups. It is added to dURT
        ' only at the end, and only if one of those groups has tools.
        tURT = New cURT(False, New Dictionary(Of String, cURTG))
        'Ausgabe aller vorhandenen Plugins des DLL-Typs (Rechte Maustaste)
        If objPluginDllServices IsNot Nothing Then
            Dim objPluginDll As KeyValuePair(Of String, PluginDllInfo) = Nothing
            Dim blShow As Boolean = False
            tURTGPluginCtl = New cURTG(False, New List(Of cUTP))
            For Each objPluginDll In CType(objPluginDllServices.PluginDllInfos, Dictionary(Of String, PluginDllInfo))
                blShow = False
                If lstDll Is Nothing Then
                    blShow = (objPluginDll.Value.Show And intShow) = intShow
                Else
                    ' The Show value is compared numerically here, unlike the bit test used when
                    ' no list is given.
                    blShow = (objPluginDll.Value.Show >= intShow AndAlso lstDll.Contains(objPluginDll.Key))
                End If
                If blShow = True Then
                    If dUT.ContainsKey(objPluginDll.Key) = False Then
                        dUT.Add(objPluginDll.Key, New cUT(enumToolType.ButtonTool, ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))
                        If tPlugIns IsNot Nothing Then tPlugIns.UTools.Add(New cUTP(objPluginDll.Key, DefaultableBoolean.Default))
                        If tPopupCalls IsNot Nothing Then tPopupCalls.UTools.Add(New cUTP(objPluginDll.Key, DefaultableBoolean.Default))
                        If tPopupRows IsNot Nothing Then tPopupRows.UTools.Add(New cUTP(objPluginDll.Key, DefaultableBoolean.Default))
                    End If
                    tURTGPluginCtl.UTools.Add(New cUTP(objPluginDll.Key, DefaultableBoolean.Default))
                End If
            Next
            If tURTGPluginCtl.UTools.Count > 0 Then
                tURT.URTGs.Add("RibbonTabPlugins_PluginsDll", tURTGPluginCtl)
            End If
        End If

        If objPluginExeServices IsNot Nothing Then
            tURTGPluginCtl = New cURTG(False, New List(Of cUTP))
            Dim objPluginExe As KeyValuePair(Of String, PluginExeInfo) = Nothing
            For Each objPluginExe In CType(objPluginExeServices.PluginExeInfos, Dictionary(Of String, PluginExeInfo))
                Dim blShow As Boolean = False
                If lstExe Is Nothing Then
                    blShow = (objPluginExe.Value.Show And intShow) = intShow
                Else
                    blShow = (objPluginExe.Value.Show >= intShow AndAlso lstExe.Contains(objPluginExe.Key))
                End If
                If blShow = True Then
                    If dUT.ContainsKey(objPluginExe.Key) = False Then
                        dUT.Add(objPluginExe.Key, New cUT(enumToolType.ButtonTool, ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))
                        If tPlugIns IsNot Nothing Then tPlugIns.UTools.Add(New cUTP(objPluginExe.Key, DefaultableBoolean.Default))
                        If tPopupCalls IsNot Nothing Then tPopupCalls.UTools.Add(New cUTP(objPluginExe.Key, DefaultableBoolean.Default))
                        If tPopupRows IsNot Nothing Then tPopupRows.UTools.Add(New cUTP(objPluginExe.Key, DefaultableBoolean.Default))
                    End If
                    tURTGPluginCtl.UTools.Add(New cUTP(objPluginExe.Key, DefaultableBoolean.Default))
                End If
            Next
            ' An Exe group without tools is left out, so the tab may hold only the Dll group.
            If tURTGPluginCtl.UTools.Count > 0 Then
                tURT.URTGs.Add("RibbonTabPlugins_PluginExe", tURTGPluginCtl)
            End If
        End If
        ' Add throws if dURT already contains RibbonTabPlugins.
        If tURT.URTGs.Count > 0 Then dURT.Add("RibbonTabPlugins", tURT)
    End Sub

    ''' <summary>
    ''' Walks every tool in the manager and picks the plugin service by key prefix. Matching tools
    ''' get the plugin's image at both sizes, a category, a caption and the popular flag. Tools
    ''' whose key isn't in the matching dictionary, or whose service is Nothing, keep their
    ''' properties.
    ''' </summary>
    Public Shared Sub PluginLocalize(ByRef objTbsMng As UltraToolbarsManager,
                                     ByRef objPluginCtlServices As PluginCtlServices,
                                     ByRef objPluginDllServices As PluginDllServices,
                                     ByRef objPluginExeServices As PluginExeServices)
        Try
            Dim objTool As ToolBase
            For Each objTool In objTbsMng.Tools
                ' StartsWith is case-sensitive here, so keys must use the exact prefix casing.
                If objTool.Key.StartsWith("PluginCtl") = True Then
                    If objPluginCtlServices IsNot Nothing AndAlso objPluginCtlServices.PluginCtlInfos.ContainsKey(objTool.Key) = True Then
                        Dim objPluginCtlInfo As PluginIface.IPluginCtlInfo = objPluginCtlServices.PluginCtlInfos(objTool.Key)
                        objTool.SharedProps.AppearancesSmall.Appearance.Image = objPluginCtlInfo.Image
                        objTool.SharedProps.AppearancesLarge.Appearance.Image = objPluginCtlInfo.Image
                        objTool.SharedProps.Category = Rm.GetString("PluginCtl_Category", "Erweiterungsmodule")
                        objTool.SharedProps.Caption = objPluginCtlInfo.Caption
                        objTool.SharedProps.PopularCommand = True
                        objPluginCtlInfo = Nothing
                    End If
                ElseIf objTool.Key.StartsWith("PluginDll") = True Then
                    If objPluginDllServices IsNot Nothing AndAlso objPluginDllServices.PluginDllInfos.ContainsKey(objTool.Key) = True Then
                        Dim objPluginDllInfo As PluginIface.IPluginDllInfo = objPluginDllServices.PluginDllInfos(objTool.Key)
                        objTool.SharedProps.AppearancesSmall.Appearance.Image = objPluginDllInfo.Image
                        objTool.SharedProps.AppearancesLarge.Appearance.Image = objPluginDllInfo.Image
                        objTool.SharedProps.Category = Rm.GetString("PluginDll_Category", "Erweiterungsmodule")
                        objTool.SharedProps.Caption = objPluginDllInfo.Caption
                        objTool.SharedProps.PopularCommand = True
                        objPluginDllInfo = Nothing
                    End If
                ElseIf objTool.Key.StartsWith("PluginExe") = True Then
                    If objPluginExeServices IsNot Nothing AndAlso objPluginExeServices.PluginExeInfos.ContainsKey(objTool.Key) = True Then
                        Dim objPluginExeInfo As PluginIface.IPluginExeInfo = objPluginExeServices.PluginExeInfos(objTool.Key)
                        objTool.SharedProps.AppearancesSmall.Appearance.Image = objPluginExeInfo.Image
                        objTool.SharedProps.AppearancesLarge.Appearance.Image = objPluginExeInfo.Image
                        objTool.SharedProps.Category = Rm.GetString("PluginExe_Category", "Externe Programme")
                        ' An Exe plugin with an empty caption shows its key with every
                        ' "PluginExe_" removed. Example: "PluginExe_Notepad" is shown as
                        ' "Notepad".
                        If objPluginExeInfo.Caption.Length = 0 Then
                            objTool.SharedProps.Caption = objPluginExeInfo.Key.Replace("PluginExe_", "")
                        Else
                            objTool.SharedProps.Caption = objPluginExeInfo.Caption
                        End If

                        objTool.SharedProps.PopularCommand = True
                        objPluginExeInfo = Nothing
                    End If
                End If
            Next
        Catch ex As Exception
            ' The first exception shows a message box and ends the loop, so tools after the
            ' failing one aren't updated.
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
End Class
