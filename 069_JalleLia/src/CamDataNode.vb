''' <summary>
''' Builds one named, typed attribute from a name, a .NET type name and a value. The name is
''' upper-cased and prefixed with "P2C_CAMMAN_". Byte, DateTime, Double, Int16 and Int32 map to
''' "byte", "date", "real", "integer" and "long", and any other type becomes "string". The value is
''' stored unchanged. For example, ("lotId", "System.Int32", "5") gives P2C_CAMMAN_LOTID, long, 5. A
''' Nothing name makes ToUpper throw, and the exception is rethrown as is.
''' </summary>
Public Class CamDataNode
    Public AttrName As String
    Public AttrType As String
    Public AttrValue As String

    Public Sub New(ByVal strAttrName As String, ByVal strAttrType As String, ByVal strAttrValue As String)
        Try
            AttrName = "P2C_CAMMAN_" & strAttrName.ToUpper()
            If (strAttrType = "System.Byte") Then
                AttrType = "byte"
                AttrValue = strAttrValue
            ElseIf (strAttrType = "System.DateTime") Then
                AttrType = "date"
                AttrValue = strAttrValue
            ElseIf (strAttrType = "System.Double") Then
                AttrType = "real"
                AttrValue = strAttrValue
            ElseIf (strAttrType = "System.Int16") Then
                AttrType = "integer"
                AttrValue = strAttrValue
            ElseIf (strAttrType = "System.Int32") Then
                AttrType = "long"
                AttrValue = strAttrValue
            Else
                AttrType = "string"
                AttrValue = strAttrValue
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub
End Class
