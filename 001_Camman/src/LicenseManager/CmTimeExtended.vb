' Extends the CodeMeter time type with constructors from seconds, from another CmTime and from a
' .NET date. It adds conversion back to a date and an ordering by seconds since 1 January 2000.
' CmLicense uses this ordering to pick the earliest expiration and to compare it with the current
' time.
Imports Camman.LicenseManager
Imports GalbeVex
Imports MelneNorResources

Namespace LicenseManager

Public Class CmTimeExtended
    Inherits CodeMeter.CmTime

    Public Sub New()
        ' Erstelle einen Basis Gültigkeitszeitpunkt 1.1.2000 00:00:00 UTC (in Sekunde: 0)
        MyBase.SetTime(0)
    End Sub

    Public Sub New(ByVal time As UInt32)
        ' Verwende Instanz gemäß den gegebenen Sekunden.
        MyBase.New(time)
        MyBase.SetTime(time)
    End Sub

    Public Sub New(ByVal cmTime As CodeMeter.CmTime)
        MyBase.New(cmTime)
        ' Verwende Instanz gemäß den gegebenen Sekunden.
        MyBase.SetTime(cmTime.GetTime)
    End Sub

    ''' <summary>
    ''' Local dates are converted to UTC first, so comparisons with container times share one time
    ''' base. The seconds counter is read from GetTime only after all calendar fields are set.
    ''' </summary>
    Public Sub New(ByVal oDateTime As Date)
        ' Konvertiere gegebenes Datum in UTC Zeit.
        oDateTime = oDateTime.ToUniversalTime
        Me.Year = CType(oDateTime.Year, UInt16)
        Me.Month = CType(oDateTime.Month, UInt16)
        Me.Day = CType(oDateTime.Day, UInt16)
        Me.Hours = CType(oDateTime.Hour, UInt16)
        Me.Minutes = CType(oDateTime.Minute, UInt16)
        Me.Seconds = CType(oDateTime.Second, UInt16)
        Me.SecondsSince01_01_2000 = Me.GetTime
    End Sub

    Public Function ToDateTime() As Date
        Return MyBase.GetDateTime()
    End Function

    ''' <summary>
    ''' Orders by GetTime. A Nothing argument yields -1, so this instance counts as earlier than a
    ''' missing time.
    ''' </summary>
    Public Function CompareTo(ByVal compareTime As CmTimeExtended) As Integer
        If compareTime Is Nothing Then
            Return -1
        ElseIf MyBase.GetTime = compareTime.GetTime Then
            Return 0
        ElseIf MyBase.GetTime < compareTime.GetTime Then
            Return -1
        Else
            Return 1
        End If
    End Function

End Class

End Namespace
