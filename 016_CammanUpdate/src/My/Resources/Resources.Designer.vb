Option Strict On
Option Explicit On

Imports System

Namespace My.Resources
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "17.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),  _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>  _
    Friend Module Resources
        
        Private resourceMan As Global.System.Resources.ResourceManager
        
        Private resourceCulture As Global.System.Globalization.CultureInfo
        
        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("CammanUpdate.Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property
        
        '''<summary>
        '''  Overrides the current thread's CurrentUICulture property for all
        '''  resource lookups using this strongly typed resource class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Icon similar to (Icon).
        '''</summary>
        Friend ReadOnly Property Button_Accept() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("Button_Accept", resourceCulture)
                Return CType(obj,System.Drawing.Icon)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Icon similar to (Icon).
        '''</summary>
        Friend ReadOnly Property Button_Cancel() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("Button_Cancel", resourceCulture)
                Return CType(obj,System.Drawing.Icon)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Icon similar to (Icon).
        '''</summary>
        Friend ReadOnly Property CammanUpdate() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("CammanUpdate", resourceCulture)
                Return CType(obj,System.Drawing.Icon)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Verbindung zur Datenbank unterbrochen......
        '''</summary>
        Friend ReadOnly Property Form1_lb_DcCnn_Text() As String
            Get
                Return ResourceManager.GetString("Form1_lb_DcCnn_Text", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Cammanager exportieren....
        '''</summary>
        Friend ReadOnly Property Form1_Text_Exp() As String
            Get
                Return ResourceManager.GetString("Form1_Text_Exp", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Cammanager aktualisieren....
        '''</summary>
        Friend ReadOnly Property Form1_Text_Upd() As String
            Get
                Return ResourceManager.GetString("Form1_Text_Upd", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Serversubverzeichnis &quot;DOKUMENTE&quot; nicht gefunden.
        '''</summary>
        Friend ReadOnly Property msg_DirDocSvr_Missing() As String
            Get
                Return ResourceManager.GetString("msg_DirDocSvr_Missing", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Workfolder &quot;DOKUMENTE&quot; nicht gefunden.
        '''</summary>
        Friend ReadOnly Property msg_DirDocWrk_Missing() As String
            Get
                Return ResourceManager.GetString("msg_DirDocWrk_Missing", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Serversubverzeichnis &quot;PROGRAMME&quot; nicht gefunden.
        '''</summary>
        Friend ReadOnly Property msg_DirPrgSvr_Missing() As String
            Get
                Return ResourceManager.GetString("msg_DirPrgSvr_Missing", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Workfolder &quot;PROGRAMME&quot; nicht gefunden.
        '''</summary>
        Friend ReadOnly Property msg_DirPrgWrk_Missing() As String
            Get
                Return ResourceManager.GetString("msg_DirPrgWrk_Missing", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Es ist ein Fehler aufgetreten.
        '''</summary>
        Friend ReadOnly Property msg_Error() As String
            Get
                Return ResourceManager.GetString("msg_Error", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Export der Programmdateien im Hintergrund.
        '''</summary>
        Friend ReadOnly Property msg_Export01() As String
            Get
                Return ResourceManager.GetString("msg_Export01", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Export der Programmdateien erfolgreich abgeschlossen.
        '''</summary>
        Friend ReadOnly Property msg_Export02() As String
            Get
                Return ResourceManager.GetString("msg_Export02", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Exportprozeß wird abgebrochen!.
        '''</summary>
        Friend ReadOnly Property msg_Export03() As String
            Get
                Return ResourceManager.GetString("msg_Export03", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Lokaler Workfolder kann nicht umbenannt werden.
        '''%0Prozeß wird abgebrochen!.
        '''</summary>
        Friend ReadOnly Property msg_Export04() As String
            Get
                Return ResourceManager.GetString("msg_Export04", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Programmverzeichnisse exportieren.
        '''HINWEIS:
        '''- verbundene Protokolbildung evtl. vorher beenden.
        '''- ältere Exportverzeichnisse vom Server entfernen.
        '''- Vor dem Export Änderungen unbedingt verbuchen!
        '''.
        '''</summary>
        Friend ReadOnly Property msg_ExportFiles() As String
            Get
                Return ResourceManager.GetString("msg_ExportFiles", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Export der Programmverzeichnisse erfolgreich beendet..
        '''</summary>
        Friend ReadOnly Property msg_ExportFiles_Finished() As String
            Get
                Return ResourceManager.GetString("msg_ExportFiles_Finished", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Programmverzeichnisse sind ausgerichtet für einen Export..
        '''</summary>
        Friend ReadOnly Property msg_ExportFiles_Ready() As String
            Get
                Return ResourceManager.GetString("msg_ExportFiles_Ready", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Serversubverzeichnisse nicht gefunden.
        '''</summary>
        Friend ReadOnly Property msg_fSvr_Missing() As String
            Get
                Return ResourceManager.GetString("msg_fSvr_Missing", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Workfolder nicht gefunden.
        '''</summary>
        Friend ReadOnly Property msg_fWrk_Missing() As String
            Get
                Return ResourceManager.GetString("msg_fWrk_Missing", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Offene Instanz muss geschlossen werden..
        '''</summary>
        Friend ReadOnly Property msg_Instance_Close() As String
            Get
                Return ResourceManager.GetString("msg_Instance_Close", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Update der Textbausteine von der Datenbank.
        '''HINWEIS:
        '''- schreibgeschützte Dateien werden übersprungen..
        '''</summary>
        Friend ReadOnly Property msg_Update01() As String
            Get
                Return ResourceManager.GetString("msg_Update01", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Update der Textbausteine erfolgreich abgeschlossen.
        '''</summary>
        Friend ReadOnly Property msg_Update02() As String
            Get
                Return ResourceManager.GetString("msg_Update02", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Aktualisierungsprozeß wird abgebrochen!.
        '''</summary>
        Friend ReadOnly Property msg_Update03() As String
            Get
                Return ResourceManager.GetString("msg_Update03", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Verzeichnis &quot;%0&quot; kann nicht umbenannt werden.
        '''%1Prozeß wird abgebrochen!.
        '''</summary>
        Friend ReadOnly Property msg_Update04() As String
            Get
                Return ResourceManager.GetString("msg_Update04", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Update der Programmverzeichnisse von der Datenbank.
        '''HINWEIS:
        '''- neue Verzeichnisse werden hinzugefügt..
        '''.
        '''</summary>
        Friend ReadOnly Property msg_UpdateFiles() As String
            Get
                Return ResourceManager.GetString("msg_UpdateFiles", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Update der Progammverzeichnisse erfolgreich abgeschlossen.
        '''</summary>
        Friend ReadOnly Property msg_UpdateFiles_Finished() As String
            Get
                Return ResourceManager.GetString("msg_UpdateFiles_Finished", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Programmverzeichnisse sind ausgerichtet für die Aktualisierung..
        '''</summary>
        Friend ReadOnly Property msg_UpdateFiles_Ready() As String
            Get
                Return ResourceManager.GetString("msg_UpdateFiles_Ready", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
