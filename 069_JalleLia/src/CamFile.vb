' Describes one CAM input file, either a job or a lot, found on disk or inside a zip. The
' constructor splits the full path into file name, directory and extension once, and creates the
' ISO list. Callers then fill the DAT path, the ISO names, the current flag and the zip fields.
' IsZipFile decides whether the file is a zip by passing FullName to EvteVik.IsZipFile.
Imports System.IO

Public Class CamFile
    ' job file or lot file
    ' ==========================================================================
    Private _FullName As String = ""
    Private _Filename As String = ""
    Private _DirectoryName As String = ""
    Private _Extension As String = ""
    Private _FileType As EnumCamFileType = EnumCamFileType.job
    Private _IsCurrent As Boolean = False
    Private _DatFullName As String = ""
    '-- ISO files that are listed in DAT file
    '----------------------------------------------------------------------------
    Private _lstIsoFiles As List(Of String) = Nothing
    Private _ZipFileEntry As String = ""                        'file of a zip entry when _IsZipEntry=true
    Private _ZipFullName As String = ""
    Private _IsZipEntry As Boolean = False

    ''' <summary>
    ''' For "C:\cam\a.job" this gives Filename "a.job", DirectoryName "C:\cam" and Extension ".job".
    ''' The ISO list is created only here.
    ''' </summary>
    Public Sub New(ByVal strFullName As String, ByVal intCamFileType As EnumCamFileType)
        _FullName = strFullName
        _Filename = Path.GetFileName(strFullName)
        _DirectoryName = Path.GetDirectoryName(strFullName)
        _Extension = Path.GetExtension(strFullName)
        _FileType = intCamFileType
        _lstIsoFiles = New List(Of String)
    End Sub

    ''' <summary>
    ''' Setting this does not refresh Filename, DirectoryName or Extension. Those keep their
    ''' constructor values unless set separately, while IsZipFile reads the new value.
    ''' </summary>
    Public Property FullName As String
        Get
            Return _FullName
        End Get
        Set(value As String)
            _FullName = value
        End Set
    End Property
    Public Property Filename As String
        Get
            Return _Filename
        End Get
        Set(value As String)
            _Filename = value
        End Set
    End Property

    'Just directory path without file of an input file (not zip entry)
    Public Property DirectoryName As String
        Get
            Return _DirectoryName
        End Get
        Set(value As String)
            _DirectoryName = value
        End Set
    End Property
    Public Property Extension As String
        Get
            Return _Extension
        End Get
        Set(value As String)
            _Extension = value
        End Set
    End Property
    Public Property FileType As EnumCamFileType
        Get
            Return _FileType
        End Get
        Set(value As EnumCamFileType)
            _FileType = value
        End Set
    End Property
    Public Property IsCurrent() As Boolean
        Get
            Return _IsCurrent
        End Get
        Set(ByVal value As Boolean)
            _IsCurrent = value
        End Set
    End Property
    Public Property DatFullName() As String
        Get
            Return _DatFullName
        End Get
        Set(ByVal value As String)
            _DatFullName = value
        End Set
    End Property
    ''' <summary>
    ''' Returns the same list object every time. Callers add ISO names by changing it, because the
    ''' property cannot replace it.
    ''' </summary>
    Public ReadOnly Property lstIsoFiles() As List(Of String)
        Get
            Return _lstIsoFiles
        End Get
    End Property
    'the child zip file a zip entry belonged to (currently support only one depth)
    Public Property ZipFileEntry() As String
        Get
            Return _ZipFileEntry
        End Get
        Set(ByVal value As String)
            _ZipFileEntry = value
        End Set
    End Property
    'full name of the parent zip that a zip entry belongs to
    Public Property ZipFullName() As String
        Get
            Return _ZipFullName
        End Get
        Set(ByVal value As String)
            _ZipFullName = value
        End Set
    End Property
    ''' <summary>
    ''' Nothing in this class sets this flag. Callers must keep it consistent with ZipFileEntry and
    ''' ZipFullName.
    ''' </summary>
    Public Property IsZipEntry() As Boolean
        Get
            Return _IsZipEntry
        End Get
        Set(ByVal value As Boolean)
            _IsZipEntry = value
        End Set
    End Property

    ''' <summary>
    ''' Tests the path held in FullName, not ZipFullName.
    ''' </summary>
    Public Function IsZipFile() As Boolean
        Return EvteVik.EvteVik.IsZipFile(_FullName)
    End Function

End Class
