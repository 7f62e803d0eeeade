' Three small holder classes each pair a display string with a value: a string in cbValStr, an
' integer in cbValInt, and a string plus a DataRow in cbValDr. Each constructor sets its fields
' through the public properties, and each ToString returns Display. Any control or string
' conversion that shows an item by its ToString therefore shows the text, while the value travels
' with the object. The properties do no checks, so Nothing or empty values are stored as given.
Namespace PluginExeMelneTec
Public Class cbValStr

    Private sDisplay As String
    Private sValue As String

    Public Property Display() As String
        Get
            Return sDisplay
        End Get
        Set(value As String)
            sDisplay = value
        End Set
    End Property

    Public Property Value() As String
        Get
            Return sValue
        End Get
        Set(value As String)
            sValue = value
        End Set
    End Property

    Public Sub New(ByVal sDisplay As String, ByVal sValue As String)
        Me.Display = sDisplay
        Me.Value = sValue
    End Sub

    ''' <summary>
    ''' Returns Display unchanged, so an item built with Nothing as display text converts to Nothing
    ''' rather than to Value.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return Display
    End Function

End Class

''' <summary>
''' Same shape as cbValStr but with an Integer Value, so the value can be compared or computed on
''' without parsing any text.
''' </summary>
Public Class cbValInt

    Private sDisplay As String
    Private iValue As Integer

    Public Property Display() As String
        Get
            Return sDisplay
        End Get
        Set(value As String)
            sDisplay = value
        End Set
    End Property

    Public Property Value() As Integer
        Get
            Return iValue
        End Get
        Set(value As Integer)
            iValue = value
        End Set
    End Property

    Public Sub New(ByVal sDisplay As String, ByVal iValue As Integer)
        Me.Display = sDisplay
        Me.Value = iValue
    End Sub

    Public Overrides Function ToString() As String
        Return Display
    End Function

End Class

''' <summary>
''' Also keeps a reference to the DataRow the item was built from, so the whole source row stays
''' reachable from the item next to its Display and Value strings.
''' </summary>
Public Class cbValDr
    Private sDisplay As String
    Private sValue As String
    Private oDRow As DataRow


    Public Property Display() As String
        Get
            Return sDisplay
        End Get
        Set(value As String)
            sDisplay = value
        End Set
    End Property


    Public Property Value() As String
        Get
            Return sValue
        End Get
        Set(value As String)
            sValue = value
        End Set
    End Property

    Public Property DRow() As DataRow
        Get
            Return oDRow
        End Get
        Set(value As DataRow)
            oDRow = value
        End Set
    End Property

    Sub New(ByVal sDisplay As String, ByVal sValue As String, oDRow As DataRow)
        Me.Display = sDisplay
        Me.Value = sValue
        Me.DRow = oDRow
    End Sub


    Public Overrides Function ToString() As String
        Return Display
    End Function

End Class
End Namespace
