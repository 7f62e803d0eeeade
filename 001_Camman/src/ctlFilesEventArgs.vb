Imports Infragistics.Win.UltraWinGrid

''' <summary>
''' Every property has a setter, so a handler can change values and later handlers of the same event
''' see the change on this shared instance.
''' </summary>
Public Class ctlFilesEventArgs
    Inherits EventArgs
    Private _Key As String = String.Empty                        'Ctlkey
    Private _File As String = String.Empty                       'File
    ''' <summary>
    ''' This field has no initializer, so it stays Nothing unless the list constructor or the setter
    ''' assigns it.
    ''' </summary>
    Private _SelFilesWithZip As List(Of String)                  'Vaild Files with ZIP-Files                        
    Private _Machine As String = String.Empty                    'Machine
    Private _CalledBy As String = String.Empty                   'Logik Calling Program
    Private _IsMultiProgramCallFilename As Boolean = False       'is Multiple and Selected Programs with same CadFilename
    ''' <summary>
    ''' A SortedSet keeps the subdirectories in order and holds each one only once.
    ''' </summary>
    Private _HsSubDir As SortedSet(Of String) = Nothing          'SubDir with colspan for FileExplorer
    Private _CadFiles As List(Of String) = Nothing               'RealCadFiles from ctlWZ
    ''' <summary>
    ''' Create FilesEventArgs for Events
    ''' </summary>
    ''' <param name="strKey">String with CTLkey</param>
    ''' <param name="strFile">String with Files</param>
    Sub New(ByVal strKey As String, ByVal strFile As String)
        MyBase.New()
        _Key = strKey
        _File = strFile
        _SelFilesWithZip = Nothing
    End Sub
    ''' <summary>
    ''' Create FilesEventArgs for Events
    ''' </summary>
    ''' <param name="strKey">String with CTLkey</param>
    ''' <param name="lstSelFilesWithZip">String with Files</param>
    Sub New(ByVal strKey As String, ByVal lstSelFilesWithZip As List(Of String))
        MyBase.New()
        _Key = strKey
        ' With a list given, File is always String.Empty, so handlers must read SelFilesWithZip
        ' instead.
        _File = String.Empty
        ' Only the list reference is kept, not a copy, so changes the sender makes after raising
        ' the event show up in handlers.
        _SelFilesWithZip = lstSelFilesWithZip
    End Sub
    ''' <summary>
    ''' Create FilesEventArgs for Events
    ''' </summary>
    ''' <param name="strKey">String with CTLkey</param>
    ''' <param name="strFile">String with Files</param>
    ''' <param name="strMachine">String with Machine</param>
    ''' <param name="strCalledBy">String with CALLING Program (Call fromlogic)</param>
    Sub New(ByVal strKey As String, ByVal strFile As String, ByVal strMachine As String, ByVal strCalledBy As String, ByVal bolIsMultiProgramCallFilename As Boolean)
        MyBase.New()
        _Key = strKey
        _File = strFile
        _SelFilesWithZip = Nothing
        _Machine = strMachine
        _CalledBy = strCalledBy
        _IsMultiProgramCallFilename = bolIsMultiProgramCallFilename
    End Sub
    ''' <summary>
    ''' Create FilesEventArgs for Events
    ''' </summary>
    ''' <param name="strKey">String with CTLkey</param>
    ''' <param name="strFile">String with Files</param>
    ''' <param name="strMachine">String with Machine</param>
    ''' <param name="strCalledBy">String with CALLING Program (Call fromlogic)</param>
    Sub New(ByVal strKey As String, ByVal strFile As String, ByVal strMachine As String, ByVal strCalledBy As String, ByVal bolIsMultiProgramCallFilename As Boolean, ByVal lstCadFiles As List(Of String))
        MyBase.New()
        _Key = strKey
        _File = strFile
        _SelFilesWithZip = Nothing
        _Machine = strMachine
        _CalledBy = strCalledBy
        _IsMultiProgramCallFilename = bolIsMultiProgramCallFilename
        ' Only this constructor sets CadFiles. lstCadFiles may be Nothing and is kept by
        ' reference.
        _CadFiles = lstCadFiles
    End Sub
    ''' <summary>
    ''' Only the subdirectory set is filled here. Key, File, Machine and CalledBy stay String.Empty,
    ''' and both file lists stay Nothing, so handlers must check which fields were set.
    ''' </summary>
    Sub New(ByVal hsSubDir As SortedSet(Of String))
        MyBase.New()
        _HsSubDir = hsSubDir
    End Sub

    ''' <summary>
    ''' Get/Set Key
    ''' </summary>
    ''' <value>String with Key</value>
    ''' <returns>String with Key</returns>
    Property Key() As String
        Get
            Return _Key
        End Get
        Set(ByVal Value As String)
            _Key = Value
        End Set
    End Property
    ''' <summary>
    ''' Get/Set File
    ''' </summary>
    ''' <value>String with File</value>
    ''' <returns>String with File</returns>
    Property File() As String
        Get
            Return _File
        End Get
        Set(ByVal Value As String)
            _File = Value
        End Set
    End Property
    ''' <summary>
    ''' Get/Set SelFilesWithZip
    ''' </summary>
    ''' <value>String with File</value>
    ''' <returns>String with File</returns>
    Property SelFilesWithZip() As List(Of String)
        Get
            Return _SelFilesWithZip
        End Get
        Set(ByVal Value As List(Of String))
            _SelFilesWithZip = Value
        End Set
    End Property
    ''' <summary>
    ''' Get/Set Machine
    ''' </summary>
    ''' <value>String with Machine</value>
    ''' <returns>String with Machine</returns>
    Property Machine() As String
        Get
            Return _Machine
        End Get
        Set(ByVal Value As String)
            _Machine = Value
        End Set
    End Property
    ''' <summary>
    ''' Get/Set Calling Program (Logik)
    ''' </summary>
    ''' <value>String with Program-Name von Calling Program</value>
    ''' <returns>String with Program-Name von Calling Program</returns>
    Property CalledBy() As String
        Get
            Return _CalledBy
        End Get
        Set(ByVal Value As String)
            _CalledBy = Value
        End Set
    End Property
    Property IsMultiProgramCallFilename() As Boolean
        Get
            Return _IsMultiProgramCallFilename
        End Get
        Set(ByVal Value As Boolean)
            _IsMultiProgramCallFilename = Value
        End Set
    End Property
    Property HsSubDir() As SortedSet(Of String)
        Get
            Return _HsSubDir
        End Get
        Set(ByVal Value As SortedSet(Of String))
            _HsSubDir = Value
        End Set
    End Property
    Property CadFiles() As List(Of String)
        Get
            Return _CadFiles
        End Get
        Set(ByVal Value As List(Of String))
            _CadFiles = Value
        End Set
    End Property
End Class
