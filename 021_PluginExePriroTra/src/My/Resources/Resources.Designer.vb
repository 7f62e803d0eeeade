Namespace My.Resources
    
    '''<summary>
    '''  Eine stark typisierte Ressourcenklasse zum Suchen von lokalisierten Zeichenfolgen usw.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "15.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),  _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>  _
    Friend Module Resources
        
        Private resourceMan As Global.System.Resources.ResourceManager
        
        Private resourceCulture As Global.System.Globalization.CultureInfo
        
        '''<summary>
        '''  Gibt die zwischengespeicherte ResourceManager-Instanz zurück, die von dieser Klasse verwendet wird.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("PluginExePriroTra.Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property
        
        '''<summary>
        '''  Überschreibt die CurrentUICulture-Eigenschaft des aktuellen Threads für alle
        '''  Ressourcenzuordnungen, die diese stark typisierte Ressourcenklasse verwenden.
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
        '''  Sucht eine lokalisierte Zeichenfolge, die CSV-Datei lesen ähnelt.
        '''</summary>
        Friend ReadOnly Property dlgCsv_Text() As String
            Get
                Return ResourceManager.GetString("dlgCsv_Text", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die BIOS starten ähnelt.
        '''</summary>
        Friend ReadOnly Property frmMain_Button1_Text() As String
            Get
                Return ResourceManager.GetString("frmMain_Button1_Text", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die CMST starten ähnelt.
        '''</summary>
        Friend ReadOnly Property frmMain_Button2_Text() As String
            Get
                Return ResourceManager.GetString("frmMain_Button2_Text", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die BIOS-2000-Importieren ähnelt.
        '''</summary>
        Friend ReadOnly Property frmMain_Text() As String
            Get
                Return ResourceManager.GetString("frmMain_Text", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht ein lokalisiertes Symbol vom Typ System.Drawing.Icon ähnelt.
        '''</summary>
        Friend ReadOnly Property icPlugin() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("icPlugin", resourceCulture)
                Return CType(obj,System.Drawing.Icon)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Equipment-Nr. {0}: neu in CAMMAN anlegen ähnelt.
        '''</summary>
        Friend ReadOnly Property Msg_CamAdd() As String
            Get
                Return ResourceManager.GetString("Msg_CamAdd", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Equipment-Nr. {0}: in CAMMAN löschen ähnelt.
        '''</summary>
        Friend ReadOnly Property Msg_CamDel() As String
            Get
                Return ResourceManager.GetString("Msg_CamDel", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Equipment-Nr. {0}: in CAMMAN lesen ähnelt.
        '''</summary>
        Friend ReadOnly Property Msg_CamRead() As String
            Get
                Return ResourceManager.GetString("Msg_CamRead", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Equipment-Nr. {0}: in CAMMAN ändern ähnelt.
        '''</summary>
        Friend ReadOnly Property Msg_CamUpd() As String
            Get
                Return ResourceManager.GetString("Msg_CamUpd", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die CSV-Daten einlesen, für CAMMAN vorbereiten und sortieren.... ähnelt.
        '''</summary>
        Friend ReadOnly Property Msg_CsvPrepare() As String
            Get
                Return ResourceManager.GetString("Msg_CsvPrepare", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die CSV-Datei {0} einlesen ähnelt.
        '''</summary>
        Friend ReadOnly Property Msg_CsvRead() As String
            Get
                Return ResourceManager.GetString("Msg_CsvRead", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Bearbeitung beendet ähnelt.
        '''</summary>
        Friend ReadOnly Property Msg_Finish() As String
            Get
                Return ResourceManager.GetString("Msg_Finish", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Alle Daten in Tabelle BIOS_IMPORT löschen? ähnelt.
        '''</summary>
        Friend ReadOnly Property Msg_Question() As String
            Get
                Return ResourceManager.GetString("Msg_Question", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die &lt;BR&gt;Verarbeitung starten? ähnelt.
        '''</summary>
        Friend ReadOnly Property Msg_Start() As String
            Get
                Return ResourceManager.GetString("Msg_Start", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Verarbeitung wird abgebrochen ähnelt.
        '''</summary>
        Friend ReadOnly Property Msg_Stop() As String
            Get
                Return ResourceManager.GetString("Msg_Stop", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
