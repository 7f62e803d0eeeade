Imports MelneNorSerializable

''' <summary>
''' Raised by FilterApplyToGrid: FilterRow is the condition with its values written out,
''' FilterSql the same condition with @F1.. parameters whose values are in dicFilterPar.
''' </summary>
Public Class FilterApplyEventArgs
	Inherits EventArgs

	Public ReadOnly Property FilterKey As String
	Public ReadOnly Property FilterRow As String
	Public ReadOnly Property FilterSql As String
	Public ReadOnly Property dicFilterPar As SerializableDictionary(Of String, Object)
	Public ReadOnly Property RowFilterClear As Boolean

	Public Sub New(ByVal strFilterKey As String, ByVal strFilterRow As String, ByVal strFilterSql As String,
				   ByVal dicPar As SerializableDictionary(Of String, Object), ByVal bolRowFilterClear As Boolean)
		FilterKey = strFilterKey
		FilterRow = strFilterRow
		FilterSql = strFilterSql
		dicFilterPar = dicPar
		RowFilterClear = bolRowFilterClear
	End Sub
End Class

Public Class FilterRemoveEventArgs
	Inherits EventArgs

	Public ReadOnly Property FilterKey As String
	Public ReadOnly Property RowFilterClear As Boolean

	Public Sub New(ByVal strFilterKey As String, ByVal bolRowFilterClear As Boolean)
		FilterKey = strFilterKey
		RowFilterClear = bolRowFilterClear
	End Sub
End Class

''' <summary>
''' Raised when the value list of a Value/Value2 cell is still empty; the host fills ugValueList
''' with the values of Column.
''' </summary>
Public Class FilterFillDropDownEventArgs
	Inherits EventArgs

	Public ReadOnly Property Column As String
	Public ReadOnly Property ugValueList As Infragistics.Win.ValueList

	Public Sub New(ByVal strColumn As String, ByVal vl As Infragistics.Win.ValueList)
		Column = strColumn
		ugValueList = vl
	End Sub
End Class
