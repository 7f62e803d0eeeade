Option Compare Text

Imports System
Imports System.Drawing.Printing


''' <summary>
''' Finds installed printers and builds a printer string in the "name on port" form.
''' </summary>
Public Class clsPrinter
    Private Shared _lstPrinter As List(Of String) = Nothing

    ''' <summary>
    ''' The printer list is read once and cached, so printers added later are not seen. The match is
    ''' a case-insensitive prefix check: "hp" matches "HP LaserJet 4". Without a match the input is
    ''' returned unchanged.
    ''' </summary>
    Public Shared Function FindPrinter(strPrinter As String) As String
        If _lstPrinter Is Nothing Then
            _lstPrinter = New List(Of String)
            For Each strInstalled As String In System.Drawing.Printing.PrinterSettings.InstalledPrinters
                _lstPrinter.Add(strInstalled)
            Next

        End If
        Dim strPrinter1 As String = strPrinter + "*"
        For Each strPrinter2 As String In _lstPrinter
            If strPrinter2 Like strPrinter1 Then
                Return strPrinter2
            End If
        Next

        Return strPrinter
    End Function

    Public Shared Function SetActivePrinter2(ActivePrinter As String, PrinterDisplayName As String) As String
        Dim split1 As Object
        Dim printX As Object
        Dim printY As String = Nothing
        Dim print As String
        'First we need to get the name of the printer the way @ is, which is printer name, port, and driver.  The PrinterName has been converted to a network share that doesn't contain port and driver.

        'Get port and driver from @, print is named based on @ calling code so that the statements below makes more sense.
        split1 = Split(ActivePrinter)
        ' This takes the second-to-last word, which is the connecting word: "HP4 on Ne04:" gives
        ' "on". ActivePrinter needs at least two words, or the index is -1.
        print = split1(UBound(split1) - 1)

        'Since the two are now in the form of port, driver now see if the PrinterDisplayName is the form of port, printer
        If PrinterDisplayName Like "* " & print & " *" Then
            printX = Split(PrinterDisplayName, " " & print & " ", 2, CompareMethod.Text)
            ' This splits at the connecting word: "HP4 on SRV1" becomes "\\SRV1\HP4".
            PrinterDisplayName = "\\" & printX(1) & "\" & printX(0)
        End If

        'This is where the printer name is converted to \\host\printer. The port name is read from the registry.
        Dim provider As Object = GetObject("winmgmts:{impersonationLevel=impersonate}!\\.\root\default:StdRegProv")
        Try
            ' &H80000001 is HKEY_CURRENT_USER.
            provider.GetStringValue(&H80000001, "Software\Microsoft\Windows NT\CurrentVersion\PrinterPorts\", PrinterDisplayName, printY)
        Catch ex As Exception
            MsgBox(ex.ToString)
            Return ActivePrinter
        End Try

        'The value returned is like:   winspool,Ne04:    Therefore, the port can be taken by splitting on the comma [1], from the previous object and then take the second part after the comma.

        Dim portParts() As String = Split(printY, ",")
        If UBound(portParts) < 1 Then Return ActivePrinter
        printY = portParts(1)

        'Now, the printer is in the form PrinterDisplayName port driver.
        Return PrinterDisplayName & Space(1) & print & Space(1) & printY


    End Function

End Class
