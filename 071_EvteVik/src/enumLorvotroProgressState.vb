Imports SolmeFen

''' <summary>
''' Named states for LorvotroProgressChangedEventArgs.ProgressState, given as the ProgressStateType
''' flags that the progress displays read: Marquee shows the text on a marquee bar, GetProgress
''' adds the file count, LongRunning steps the bar on every tick.
''' </summary>
Public Enum enumLorvotroProgressState
    Marquee = LorvotroProgressChangedEventArgs.ProgressStateType.ProgressText
    LongRunning = LorvotroProgressChangedEventArgs.ProgressStateType.ProgressNext
    GetProgress = LorvotroProgressChangedEventArgs.ProgressStateType.ProgressFileCount
End Enum
