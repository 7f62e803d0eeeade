' Carries six primary key settings into JalleLia code that reads them through the INcDataPk
' interface. The constructor copies each argument into a private field, and each interface
' property returns its field unchanged, so what the consumer reads is exactly what the caller
' passed in.
Imports JalleLia

''' <summary>
''' Read-only set of record key settings handed to JalleLia through INcDataPk. Every value is
''' fixed in the constructor and no property has a setter, so changing a setting means building
''' a new instance.
''' </summary>
Public Class clsPGData
    Implements INcDataPk
    ''' <summary>
    ''' Each field backs exactly one INcDataPk property and is written only in the constructor.
    ''' </summary>
    Private _PrimaryKeySynchron As Boolean
    Private _PrimaryKeyMode As INcDataPk.enumPrimaryKeyMode
    Private _PrimaryKeyMaxLength As Integer
    Private _PrimaryKeyNumLength As Integer
    Private _PrimaryKeyNumStep As Integer
    Private _PrimaryKeyCharacterCasing As Windows.Forms.CharacterCasing

    ''' <summary>
    ''' Arguments are stored as given, with no range checks, so a zero step or a negative length
    ''' reaches the interface consumer untouched.
    ''' </summary>
    Public Sub New(ByVal pkKeySynchron As Boolean, ByVal pkMode As INcDataPk.enumPrimaryKeyMode, ByVal pkMaxLength As Integer, ByVal pkNumLength As Integer, ByVal pkNumStep As Integer, ByVal pkCharacterCasing As Windows.Forms.CharacterCasing)
        _PrimaryKeySynchron = pkKeySynchron
        _PrimaryKeyMode = pkMode
        _PrimaryKeyMaxLength = pkMaxLength
        _PrimaryKeyNumLength = pkNumLength
        _PrimaryKeyNumStep = pkNumStep
        _PrimaryKeyCharacterCasing = pkCharacterCasing
    End Sub

    ReadOnly Property PrimaryKeySynchron() As Boolean Implements JalleLia.INcDataPk.PrimaryKeySynchron
        Get
            Return _PrimaryKeySynchron
        End Get
    End Property

    ReadOnly Property PrimaryKeyMode() As JalleLia.INcDataPk.enumPrimaryKeyMode Implements JalleLia.INcDataPk.PrimaryKeyMode
        Get
            Return _PrimaryKeyMode
        End Get
    End Property

    ReadOnly Property PrimaryKeyMaxLength() As Integer Implements JalleLia.INcDataPk.PrimaryKeyMaxLength
        Get
            Return _PrimaryKeyMaxLength
        End Get
    End Property

    ReadOnly Property PrimaryKeyNumLength() As Integer Implements JalleLia.INcDataPk.PrimaryKeyNumLength
        Get
            Return _PrimaryKeyNumLength
        End Get
    End Property

    ReadOnly Property PrimaryKeyNumStep() As Integer Implements JalleLia.INcDataPk.PrimaryKeyNumStep
        Get
            Return _PrimaryKeyNumStep
        End Get
    End Property

    ''' <summary>
    ''' Returns the Windows Forms casing value as passed, such as Upper, Lower or Normal; this class
    ''' itself never changes the case of any key.
    ''' </summary>
    ReadOnly Property PrimaryKeyCharacterCasing() As Windows.Forms.CharacterCasing Implements JalleLia.INcDataPk.PrimaryKeyCharacterCasing
        Get
            Return _PrimaryKeyCharacterCasing
        End Get
    End Property


End Class
