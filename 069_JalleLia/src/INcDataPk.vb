''' <summary>
''' Exposes read-only primary key settings: a key mode, maximum length, numeric length and step,
''' character casing, and whether keys are kept synchronized.
''' </summary>
Public Interface INcDataPk

#Region "IDataStartEnd"

    ''' <summary>
    ''' Values run explicitly from 0 to 4.
    ''' </summary>
    Enum enumPrimaryKeyMode
        Standard = 0
        MaxStr = 1
        MaxNum = 2
        DateTime = 3
        DateShortTime = 4
    End Enum

    ReadOnly Property PrimaryKeySynchron() As Boolean

    ReadOnly Property PrimaryKeyMode() As enumPrimaryKeyMode

    ReadOnly Property PrimaryKeyMaxLength() As Integer

    ReadOnly Property PrimaryKeyNumLength() As Integer

    ReadOnly Property PrimaryKeyNumStep() As Integer

    ReadOnly Property PrimaryKeyCharacterCasing() As System.Windows.Forms.CharacterCasing

#End Region ' IDataStartEnd

End Interface
