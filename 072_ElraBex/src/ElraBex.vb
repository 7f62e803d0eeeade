Imports System.ComponentModel
Imports System.IO
Imports System.Windows.Forms
Imports System.Xml
Imports System.Xml.Serialization
Imports EvteVik.EvteVik
Imports iText.IO.Source
Imports iText.Forms
Imports iText.Forms.Fields
Imports iText.Kernel.Pdf
Imports iText.Kernel.Utils
Imports MelneNor.Text

Public Class ElraBex

	''' <summary>
	''' Enumerationtype for parametermapping.
	''' </summary>
	Public Enum EnumPdfSettingsCam
		''' <summary>
		''' Gets the parameter mapping from the XML file to the passed PDF template file (*.pdf to *.xml)
		''' </summary>
		<XmlEnum(Name:="0")> <Description("Gets the parameter mapping from the XML file to the passed PDF template file (*.pdf to *.xml)")> Non
		''' <summary>
		''' Saves the PDF template file in the PDF-Dictionary CAMMAN in newly created PDF file.
		''' </summary>
		<XmlEnum(Name:="1")> <Description("Saves the PDF template file in the PDF-Dictionary CAMMAN in newly created PDF file.")> TemplateToPdfDictonary
		''' <summary>
		''' Saves the parameter mapping in the PDF-dictionary CAMMAN in newly created PDF file.
		''' </summary>
		<XmlEnum(Name:="2")> <Description("Saves the parameter mapping in the PDF-dictionary CAMMAN in newly created PDF file.")> TableToPdfDictonary
	End Enum

	''' <summary>
	''' Fieldtyp-Enumeration for the mapping tool.
	''' </summary>
	Public Enum EnumPdfFieldType
		''' <summary>
		''' The XML names match the enum's integer values, which are what the PdfFieldType
		''' column stores.
		''' </summary>
		<XmlEnum(Name:="0")> <Description("FIELD_TYPE_NONE")> NONE
		<XmlEnum(Name:="1")> <Description("FIELD_TYPE_PUSHBUTTON")> PUSHBUTTON
		<XmlEnum(Name:="2")> <Description("FIELD_TYPE_CHECKBOX")> CHECKBOX
		<XmlEnum(Name:="3")> <Description("FIELD_TYPE_RADIOBUTTON")> RADIOBUTTON
		<XmlEnum(Name:="4")> <Description("FIELD_TYPE_TEXT")> TEXT
		<XmlEnum(Name:="5")> <Description("FIELD_TYPE_LIST")> LIST
		<XmlEnum(Name:="6")> <Description("FIELD_TYPE_COMBO")> COMBO
		<XmlEnum(Name:="7")> <Description("FIELD_TYPE_SIGNATURE")> SIGNATURE
	End Enum

	''' <summary>
	''' Shows the parameter mapping dialog.
	''' </summary>
	''' <param name="pdfDir">Pdf File directory.</param>
	''' <param name="pdfTemplate">Template PDF File.</param>
	''' <param name="dtCam">Datatable with available parameters.</param>
	Public Shared Sub PdfSettings(pdfDir As String, pdfTemplate As String, dtCam As DataTable)
		Try
			With New dlgPdfSettings()
				.PdfDir = pdfDir
				.PdfTemplate = pdfTemplate
				.DtCam = dtCam
				.ShowDialog()
			End With
		Catch ex As Exception
			MsgBox(ex.Message, MsgBoxStyle.Critical)
		End Try
	End Sub

	''' <summary>
	''' Loads or saives the fieldinformations from or to the Pdf File.
	''' </summary>
	''' <param name="pdfDir">Pdf File directory.</param>
	''' <param name="pdfTemplate">Template PDF File.</param>
	''' <param name="pdfFile">Pdf File.</param>
	''' <param name="dtCam">Datatable with available parameters.</param>
	''' <param name="pdfModeSettingsCam">EnumSettingsCam:
	''' 0 = Gets the parameter mapping from the XML file to the passed PDF template file (*.pdf to *.xml).
	''' 1 = Saves the PDF template file in the PDF-Dictionary CAMMAN in newly created PDF file.
	''' 2 = Saves the parameter mapping in the PDF-dictionary CAMMAN in newly created PDF file.</param>
	''' <returns>Boolean.</returns>
	Public Shared Function PdfUpdate(pdfDir As String, pdfTemplate As String, pdfFile As String, dtCam As DataTable, pdfModeSettingsCam As EnumPdfSettingsCam) As Boolean
		Try
			Dim res As Boolean = False
			Dim dtPdf As DataTable = GetDataTablePdf()
			' An existing output file takes precedence over the template. If neither exists,
			' the table stays empty and PdfSave fails reading the template and returns False.
			If File.Exists(pdfFile) Then
				If PdfLoad(pdfTemplate, pdfFile, dtPdf, dtCam) = False Then
					Return False
				End If
			Else
				If File.Exists(pdfTemplate) Then
					If TplPdfLoad(pdfTemplate, dtPdf, dtCam) = False Then
						Return False
					End If
				End If
			End If
			If PdfSave(pdfTemplate, pdfFile, dtPdf, pdfModeSettingsCam) = True Then res = True
			Return res
		Catch ex As Exception
			MsgBox(ex.Message, MsgBoxStyle.Critical)
			Return False
		End Try
	End Function

	''' <summary>
	''' Definiert die Datentab für Pdf Felder.
	''' </summary>
	''' <returns>DataTable.</returns>
	Public Shared Function GetDataTablePdf() As DataTable
		Dim dtPdf As DataTable = New DataTable("Pdf")
		With dtPdf
			.Columns.Add("PdfKey", GetType(String))
			.Columns.Add("PdfFieldType", GetType(Integer))
			.Columns.Add("PdfAppearanceStates", GetType(String))
			.Columns.Add("PdfParameter", GetType(String))
			.Columns.Add("PdfValue", GetType(String))
			.Columns.Add("PdfTooltip", GetType(String))
			' PdfKey is the primary key. Rows.Find relies on it, and adding a duplicate key
			' throws.
			.PrimaryKey = New DataColumn() _
			{
				.Columns("PdfKey")
			}
		End With
		With dtPdf
			.Columns("PdfKey").Caption = "Schlüssel"
			.Columns("PdfFieldType").Caption = "Datentyp"
			.Columns("PdfAppearanceStates").Caption = "Zuweisung"
			.Columns("PdfParameter").Caption = "Parameter"
			.Columns("PdfValue").Caption = "Wert"
			.Columns("PdfTooltip").Caption = "Tooltip"
		End With
		Return dtPdf
	End Function

	''' <summary>
	''' Definiert die Datentabelle für Cam Parameter.
	''' </summary>
	''' <returns>DataTable.</returns>
	Public Shared Function GetDataTableCam() As DataTable
		Dim dt As DataTable = New DataTable("Cam")
		With dt
			.Columns.Add("CamKey", GetType(String))
			.Columns.Add("CamName", GetType(String))
			.Columns.Add("CamFieldType", GetType(String))
			.Columns.Add("CamValue", GetType(String))
			.PrimaryKey = New DataColumn() _
			{
				.Columns("CamKey")
			}
		End With
		With dt
			.Columns("CamKey").Caption = "Schlüssel"
			.Columns("CamName").Caption = "Name"
			.Columns("CamFieldType").Caption = "Datentyp"
			.Columns("CamValue").Caption = "Wert"
		End With
		Return dt
	End Function

	''' <summary>
	''' Loads Pdf fieldinformations from PDF template and fills Pdf datatable.
	''' </summary>
	''' <param name="pdfTemplate">Template PDF File.</param>
	''' <param name="dtPdf">DataTable Pdf.</param>
	''' <param name="dtCam">Datatable with available parameters.</param>
	''' <returns>Boolean.</returns>
	Friend Shared Function TplPdfLoad(pdfTemplate As String, ByRef dtPdf As DataTable, ByRef dtCam As DataTable) As Boolean
		Try
			' The table is cleared before the existence check, so a missing file returns False
			' with an empty table.
			dtPdf.Rows.Clear()
			If File.Exists(pdfTemplate) = False Then Return False
			Dim reader As PdfReader = New PdfReader(pdfTemplate)
			Dim pdfDocument As PdfDocument = New PdfDocument(reader)
			Try
				Dim form As PdfAcroForm = PdfAcroForm.GetAcroForm(pdfDocument, False)
				If Not form Is Nothing Then
					Dim fields As IDictionary(Of String, PdfFormField) = form.GetAllFormFields()
					For Each fld As KeyValuePair(Of String, PdfFormField) In fields
						' PdfParameter starts as DBNull and PdfValue temporarily holds the field
						' name. Both are overwritten below only for fields that get a parameter.
						' Appearance states are joined with ";".
						dtPdf.Rows.Add(fld.Key, GetPdfFieldType(fld.Value), String.Join(";", fld.Value.GetAppearanceStates), DBNull.Value, fld.Value.GetFieldName, GetPdfTooltip(fld.Value))
					Next
				End If
			Finally
				pdfDocument.Close()
				reader.Close()
			End Try
			' This makes the field rows the baseline for GetChanges. The assignments below
			' mark rows as modified without changing PdfKey or PdfTooltip.
			dtPdf.AcceptChanges()
			' DataTable df?? TemplatePDF
			Dim dtPdfTemp As DataTable = GetDataTablePdf()
			' The mapping file sits next to the template under the same name, e.g. "form.pdf"
			' gives "form.xml".
			Dim filename As String = Path.ChangeExtension(pdfTemplate, ".xml")
			If File.Exists(filename) Then
				dtPdfTemp.ReadXml(filename)
				dtPdfTemp.AcceptChanges()
			End If
			Dim drPdf As DataRow = Nothing
			Dim drPdfTemp As DataRow = Nothing
			Dim sPdfKey As String = String.Empty
			Dim iPdfFieldType As Integer = 0
			Dim sPdfAppearanceStates As String = String.Empty
			Dim sPdfParameter As String = String.Empty
			Dim sPdfValue As String = String.Empty
			For Each drPdf In dtPdf.Rows
				' Paramter von TemplateDTTab an Template zuweisen
				sPdfKey = drPdf("PdfKey")
				sPdfAppearanceStates = drPdf("PdfAppearanceStates")
				iPdfFieldType = drPdf("PdfFieldType")
				drPdfTemp = dtPdfTemp.Rows.Find(sPdfKey)
				' A mapping row takes precedence even when its parameter is empty. Such a
				' field gets no parameter, even if its own name contains "$(".
				If Not drPdfTemp Is Nothing Then
					sPdfParameter = drPdfTemp("PdfParameter").ToString
					If sPdfParameter.Length > 0 Then
						drPdf("PdfParameter") = sPdfParameter
						sPdfValue = GetPdfValue(sPdfKey, iPdfFieldType, sPdfAppearanceStates, sPdfParameter, dtCam)
						drPdf("PdfValue") = sPdfValue
					End If
				Else
					' Without a mapping row, a field whose name contains "$(" uses its own
					' name as the parameter.
					If sPdfKey.IndexOf("$(") > -1 Then
						sPdfParameter = sPdfKey
						If sPdfParameter.Length > 0 Then
							drPdf("PdfParameter") = sPdfParameter
							sPdfValue = GetPdfValue(sPdfKey, iPdfFieldType, sPdfAppearanceStates, sPdfParameter, dtCam)
							drPdf("PdfValue") = sPdfValue
						End If
					End If
				End If
			Next
			Return True
		Catch ex As Exception
			MsgBox(ex.ToString)
			Return False
		End Try
	End Function

	''' <summary>
	''' Gets fieldtype from Pdf formfield.
	''' </summary>
	''' <returns>EnumPdfFieldType.</returns>
	Friend Shared Function GetPdfFieldType(ByRef field As PdfFormField) As EnumPdfFieldType
		If PdfName.Tx.Equals(field.GetFormType()) Then
			Return EnumPdfFieldType.TEXT
		ElseIf PdfName.Ch.Equals(field.GetFormType()) Then
			' The cast assumes iText returns choice fields as PdfChoiceFormField.
			If (CType(field, PdfChoiceFormField)).IsCombo Then
				Return EnumPdfFieldType.COMBO
			Else
				Return EnumPdfFieldType.LIST
			End If
		ElseIf PdfName.Btn.Equals(field.GetFormType()) Then
			Dim pdfButtonFormField As PdfButtonFormField = CType(field, PdfButtonFormField)
			' Push button is checked before radio, and any other button counts as a checkbox.
			If pdfButtonFormField.IsPushButton Then
				Return EnumPdfFieldType.PUSHBUTTON
			ElseIf pdfButtonFormField.IsRadio Then
				Return EnumPdfFieldType.RADIOBUTTON
			Else
				Return EnumPdfFieldType.CHECKBOX
			End If
		ElseIf PdfName.Sig.Equals(field.GetFormType()) Then
			Return EnumPdfFieldType.SIGNATURE
		End If
		' Any form type not handled above gives NONE.
		Return EnumPdfFieldType.NONE
	End Function

	''' <summary>
	''' Loads Pdf fieldinformations from PDF File and fills Pdf datatable.
	''' </summary>
	''' <param name="pdfTemplate">Template PDF File.</param>
	''' <param name="pdfFile">Pdf File.</param>
	''' <param name="dtPdf">DataTable Pdf.</param>
	''' <param name="dtCam">Datatable with available parameters.</param>
	''' <returns>Boolean.</returns>
	Friend Shared Function PdfLoad(pdfTemplate As String, pdfFile As String, ByRef dtPdf As DataTable, ByRef dtCam As DataTable) As Boolean
		Try
			' The table is cleared before the existence check, so a missing file returns False
			' with an empty table.
			dtPdf.Rows.Clear()
			If File.Exists(pdfFile) = False Then Return False
			Dim reader As PdfReader = New PdfReader(pdfFile)
			Dim pdfDocument As PdfDocument = New PdfDocument(reader)
			' This table holds the mapping stored in the PDF itself.
			Dim dtPdfPdf As DataTable = GetDataTablePdf()
			Try
				Dim form As PdfAcroForm = PdfAcroForm.GetAcroForm(pdfDocument, False)

				If Not form Is Nothing Then
					Dim fields As IDictionary(Of String, PdfFormField) = form.GetAllFormFields()
					For Each fld As KeyValuePair(Of String, PdfFormField) In fields
						dtPdf.Rows.Add(fld.Key, GetPdfFieldType(fld.Value), String.Join(";", fld.Value.GetAppearanceStates), DBNull.Value, fld.Value.GetFieldName, GetPdfTooltip(fld.Value))
					Next
				End If
				dtPdf.AcceptChanges()
				' DataTable from PDF
				Dim sVal As String = String.Empty
				Dim catalog As PdfCatalog = pdfDocument.GetCatalog()
				If Not catalog Is Nothing Then
					' The CAMMAN entry is read from the catalog's underlying dictionary.
					Dim coo As PdfObject = CType(catalog, PdfObjectWrapper(Of PdfDictionary)).GetPdfObject()
					If coo.IsDictionary Then
						Dim cootd As PdfDictionary = CType(coo, PdfDictionary)
						Dim nmCam As PdfName = New PdfName("CAMMAN")
						Dim oValCam As PdfObject = cootd.Get(nmCam)
						If Not oValCam Is Nothing Then
							If oValCam.IsString Then
								' A string CAMMAN entry holds the template path, and the mapping
								' is read from the .xml beside that path.
								Dim filename As String = Path.ChangeExtension(CType(oValCam, PdfString).GetValue, ".xml")
								If File.Exists(filename) Then
									dtPdfPdf.ReadXml(filename)
									dtPdfPdf.AcceptChanges()
								End If
							Else
								If oValCam.IsDictionary Then
									Dim pdCamMan As PdfDictionary = CType(oValCam, PdfDictionary)
									If Not pdCamMan Is Nothing Then
										Dim pdEntCamKey As PdfName = Nothing
										Dim pdEntCamVal As PdfString = Nothing
										For Each pdEntCamKey In pdCamMan.KeySet
											If pdCamMan.Get(pdEntCamKey).IsString Then
												pdEntCamVal = pdCamMan.GetAsString(pdEntCamKey)
												' Only five values are passed for six columns, so
												' PdfTooltip stays null and the stored string
												' becomes PdfParameter. The key is the name without
												' its leading "/", passed through
												' StrFromBase64String to reverse the encoding
												' PdfSave uses when it writes the dictionary.
												dtPdfPdf.Rows.Add(StrFromBase64String(pdEntCamKey.ToString.Substring(1)), DBNull.Value, DBNull.Value, pdEntCamVal.ToString, DBNull.Value)
											End If
										Next
										dtPdfPdf.AcceptChanges()
									End If
								End If
							End If
						End If
					End If
				End If
			Finally
				' The document is closed only after the catalog has been read.
				pdfDocument.Close()
				reader.Close()
			End Try
			' The template's .xml mapping is a fallback, used only when the PDF itself yielded
			' no mapping rows.
			If dtPdfPdf.Rows.Count = 0 AndAlso File.Exists(pdfTemplate) Then
				' DataTable df?? TemplatePDF
				Dim filename As String = Path.ChangeExtension(pdfTemplate, ".xml")
				If File.Exists(filename) Then
					dtPdfPdf.ReadXml(filename)
					dtPdfPdf.AcceptChanges()
				End If
			End If
			Dim drPdf As DataRow = Nothing
			Dim drPdfPdf As DataRow = Nothing
			Dim sPdfKey As String = String.Empty
			Dim iPdfFieldType As Integer = 0
			Dim sPdfAppearanceStates As String = String.Empty
			Dim sPdfParameter As String = String.Empty
			Dim sPdfValue As String = String.Empty
			For Each drPdf In dtPdf.Rows
				sPdfKey = drPdf("PdfKey")
				sPdfAppearanceStates = drPdf("PdfAppearanceStates")
				iPdfFieldType = drPdf("PdfFieldType")
				drPdfPdf = dtPdfPdf.Rows.Find(sPdfKey)
				' A mapping row takes precedence even when its parameter is empty. Such a
				' field gets no parameter, even if its own name contains "$(".
				If Not drPdfPdf Is Nothing Then
					sPdfParameter = drPdfPdf("PdfParameter").ToString
					If sPdfParameter.Length > 0 Then
						drPdf("PdfParameter") = sPdfParameter
						sPdfValue = GetPdfValue(sPdfKey, iPdfFieldType, sPdfAppearanceStates, sPdfParameter, dtCam)
						drPdf("PdfValue") = sPdfValue
					End If
				Else
					If sPdfKey.IndexOf("$(") > -1 Then
						sPdfParameter = sPdfKey
						If sPdfParameter.Length > 0 Then
							drPdf("PdfParameter") = sPdfParameter
							sPdfValue = GetPdfValue(sPdfKey, iPdfFieldType, sPdfAppearanceStates, sPdfParameter, dtCam)
							drPdf("PdfValue") = sPdfValue
						End If
					End If
				End If
			Next
			Return True
		Catch ex As Exception
			MsgBox(ex.Message)
			Return False
		End Try
	End Function

	''' <summary>
	''' Saves fieldinformations to a PDF File with CAMMAN dictionary.
	''' </summary>
	''' <param name="pdfTemplate">Template PDF File.</param>
	''' <param name="pdfFile">Pdf File.</param>
	''' <param name="dtPdf">DataTable Pdf.</param>
	''' <param name="pdfModeSettingsCam">EnumSettingsCam</param>
	''' <returns>Boolean.</returns>
	Friend Shared Function PdfSave(pdfTemplate As String, pdfFile As String, ByRef dtPdf As DataTable, pdfModeSettingsCam As EnumPdfSettingsCam) As Boolean
		Try
			Dim fileexists As Boolean = False
			If File.Exists(pdfFile) Then
				fileexists = True
			Else
				FileDirectoryCreate(pdfFile)
			End If

			' form row
			Dim dr As DataRow = Nothing
			Dim sVal As String = String.Empty
			Dim key As String = String.Empty

			' Reading from a byte array leaves the source file free to be overwritten with the
			' output.
			Dim pdfData() As Byte = Nothing
			If fileexists Then
				pdfData = File.ReadAllBytes(pdfFile)
			Else
				pdfData = File.ReadAllBytes(pdfTemplate)
			End If

			Dim pdfInput As IRandomAccessSource = New RandomAccessSourceFactory().CreateSource(pdfData)
			Dim pdfMemStream As ByteArrayOutputStream = New ByteArrayOutputStream()
			Dim readerProperties As ReaderProperties = New ReaderProperties()
			Dim reader As PdfReader = New PdfReader(pdfInput, readerProperties)
			Dim writer As PdfWriter = New PdfWriter(pdfMemStream)

			Using pdfDocument As PdfDocument = New PdfDocument(reader, writer)
				Dim form As PdfAcroForm = PdfAcroForm.GetAcroForm(pdfDocument, False)
				If Not form Is Nothing Then
					Dim fields As IDictionary(Of String, PdfFormField) = form.GetAllFormFields()
					Dim bChanged As Boolean = False
					' An existing file is rewritten only if some mapped field's current value
					' differs from the new value. A new file is always written.
					If fileexists Then
						fields = form.GetAllFormFields()
						' Herausfinden ob sich etwas geändert hat
						For Each fld As KeyValuePair(Of String, PdfFormField) In fields
							dr = dtPdf.Rows.Find(fld.Key)
							If Not dr Is Nothing AndAlso dr("PdfParameter").ToString.Length > 0 Then
								sVal = dr("PdfValue").ToString
								If Not sVal.Equals(fld.Value.GetValueAsString) Then
									bChanged = True
									Exit For
								End If
							End If
						Next
					Else
						bChanged = True
					End If
					If bChanged Then
						' CAMMAN is written only when the file is created. An existing file
						' keeps whatever entry it already has.
						If fileexists = False Then
							If pdfModeSettingsCam = EnumPdfSettingsCam.TemplateToPdfDictonary Then
								' CAMMAN Template als String im Wurzelverzeichnis zuweisen
								Dim nmCam As PdfName = New PdfName("CAMMAN")
								Dim sCam As PdfString = New PdfString(pdfTemplate)
								pdfDocument.GetCatalog.Put(nmCam, sCam)
							ElseIf pdfModeSettingsCam = EnumPdfSettingsCam.TableToPdfDictonary Then
								' CAMMAN Template als Dictonary im Wurzelverzeichnis zuweisen
								Dim nmCam As PdfName = New PdfName("CAMMAN")
								Dim pdCamMan As PdfDictionary = New PdfDictionary()
								For Each fld As KeyValuePair(Of String, PdfFormField) In fields
									dr = dtPdf.Rows.Find(fld.Key)
									If Not dr Is Nothing Then
										' Every field with a row is stored, including those
										' with an empty parameter. The key goes through
										' StrToBase64String, and PdfLoad reverses it with
										' StrFromBase64String.
										pdCamMan.Put(New PdfName(StrToBase64String(dr("PdfKey").ToString)), New PdfString(dr("PdfParameter").ToString))
									End If
								Next
								' An empty dictionary is not added. PdfLoad then finds no rows
								' and falls back to the template's .xml.
								If pdCamMan.Size > 0 Then
									pdfDocument.GetCatalog.Put(nmCam, pdCamMan)
								End If
							End If
						End If
						For Each fld As KeyValuePair(Of String, PdfFormField) In fields
							dr = dtPdf.Rows.Find(fld.Key)
							' Fields without a parameter keep the values they had in the
							' source document.
							If Not dr Is Nothing AndAlso dr("PdfParameter").ToString.Length > 0 Then
								sVal = dr("PdfValue").ToString
								fld.Value.SetValue(sVal)
							End If
						Next
					End If
					pdfMemStream.Flush()
					writer.Flush()
					' The document must be closed before ToArray so the written output is
					' complete.
					pdfDocument.Close()
					' An existing file that needs no change is not touched on disk.
					If bChanged Then File.WriteAllBytes(pdfFile, pdfMemStream.ToArray)
				End If
				' pdfDocument automatisch bei Verlassen der Using Then-Umgebung entsorgen IDisposable
				If pdfDocument.IsClosed = False Then pdfDocument.Close()
				reader.Close()
				writer.Close()
				pdfMemStream.Close()
			End Using
			Return True
		Catch ex As Exception
			MsgBox(ex.Message)
			Return False
		End Try
	End Function

	''' <summary>
	''' Gets Pdf parameter from Dictionary.
	''' </summary>
	''' <param name="sPdfKey">Pdf field value.</param>
	''' <param name="iPdfFieldType">0 = None, 1 = Push Button, 2 = CheckBox, 3 = RadioButton, 4 =  Text, 5 = List, 6 = Combobox, 7 = Signature.</param>
	''' <param name="sPdfAppearanceStates">Appearance states of the form field.</param>
	''' <param name="sPdfParameter">Pdf parameter field value.</param>
	''' <param name="dtCam">Datatable with available parameters.</param>
	''' <returns>String.</returns>
	Friend Shared Function GetPdfValue(sPdfKey As String, iPdfFieldType As Integer, sPdfAppearanceStates As String, sPdfParameter As String, ByRef dtCam As DataTable) As String
		' form row
		Dim sVal As String = String.Empty
		Dim sCamKey As String = String.Empty
		Dim sRepl As String = String.Empty
		' Achtung bei Änderung nur Englischen Daten ändern
		Dim pdfTrueValuesList As New List(Of String)(New String() {"Ja", "Yes", "On", "True"})
		Dim pdfFalseValuesList As New List(Of String)(New String() {"Nein", "No", "Off", "False"})
		If sPdfParameter.Length > 0 Then
			sVal = sPdfParameter
			For Each dr In dtCam.Rows
				sCamKey = String.Format("$({0})", dr.Item("CamKey").ToString)
				sRepl = dr.Item("CamValue").ToString
				' Every "$(CamKey)" occurrence is replaced, ignoring case, in dtCam row order.
				' Example: parameter "$(Speed) rpm" with CamKey "speed" and CamValue "1200"
				' gives "1200 rpm". Placeholders without a matching row stay as plain text.
				If sVal.IndexOf(sCamKey, StringComparison.CurrentCultureIgnoreCase) > -1 Then
					sVal = MelneNor.Text.Vb6Replace(sVal, sCamKey, sRepl, 1, -1, StringComparison.CurrentCultureIgnoreCase)
				End If
			Next
			If iPdfFieldType = EnumPdfFieldType.CHECKBOX Or iPdfFieldType = EnumPdfFieldType.RADIOBUTTON Then
				' The substituted text is converted implicitly to Boolean. "True", "False" and
				' numbers work ("0" is False). Any other text throws, and the loading method
				' then returns False.
				If sVal Then
					' Wählen eines True Values des Feldes
					For Each sPdfTrue In pdfTrueValuesList
						' The first list entry that StrContainsVal finds in the field's
						' appearance states becomes the value. If none is found, sVal keeps
						' the substituted text.
						If StrContainsVal(sPdfTrue, sPdfAppearanceStates) Then
							sVal = sPdfTrue
							Exit For
						End If
					Next
				Else
					' Wählen eines False Values des Feldes
					For Each sPdfFalse In pdfFalseValuesList
						If StrContainsVal(sPdfFalse, sPdfAppearanceStates) Then
							sVal = sPdfFalse
							Exit For
						End If
					Next
				End If
			End If
		End If
		Return sVal
	End Function

	''' <summary>
	''' Gets the Pdf field tool tip.
	''' </summary>
	''' <param name="field">Pdf field.</param>
	''' <returns>String.</returns>
	Friend Shared Function GetPdfTooltip(ByRef field As PdfFormField) As String
		Try
			Dim coo As PdfObject = CType(field, AbstractPdfFormField).GetPdfObject()
			If Not coo Is Nothing AndAlso coo.IsDictionary Then
				Dim tu As PdfObject = CType(coo, PdfDictionary).Get(PdfName.TU)
				' A missing or non-string TU gives an empty string, as does any exception.
				If Not tu Is Nothing AndAlso tu.IsString Then
					Return CType(tu, PdfString).ToString
				End If
				Return String.Empty
			End If
			Return String.Empty
		Catch ex As Exception
			Return ""
		End Try
	End Function

	''' <summary>
	''' Updates Pdf fieldinformations to PDF template.
	''' </summary>
	''' <param name="pdfTemplate">Template PDF File.</param>
	''' <param name="dicPdfKey">Dictionary Pdf.</param>
	''' <param name="dicPdfTu">Dictionary Pdftooltip.</param>
	''' <returns>Boolean.</returns>
	Friend Shared Function TplPdfSave(pdfTemplate As String, ByRef dicPdfKey As Dictionary(Of String, String), ByRef dicPdfTu As Dictionary(Of String, String)) As Boolean
		Try
			' Reading from a byte array leaves the template free to be overwritten with the
			' output.
			Dim fileBytes As Byte() = File.ReadAllBytes(pdfTemplate)
			Dim pdfInput As IRandomAccessSource = New RandomAccessSourceFactory().CreateSource(fileBytes)
			Dim pdfMemStream As ByteArrayOutputStream = New ByteArrayOutputStream()
			Dim readerProperties As ReaderProperties = New ReaderProperties()
			Dim reader As PdfReader = New PdfReader(pdfInput, readerProperties)
			Dim writer As PdfWriter = New PdfWriter(pdfMemStream)

			Using pdfDocument As PdfDocument = New PdfDocument(reader, writer)
				Dim form As PdfAcroForm = PdfAcroForm.GetAcroForm(pdfDocument, False)
				If Not form Is Nothing Then
					Dim fields As IDictionary(Of String, PdfFormField) = form.GetAllFormFields()
					For Each fld As KeyValuePair(Of String, PdfFormField) In fields
						' Both dictionaries are keyed by the field names as they were before
						' renaming, and the tooltip is set under that name before the rename.
						If dicPdfTu.ContainsKey(fld.Key) Then fld.Value.Put(PdfName.TU, New PdfString(dicPdfTu(fld.Key)))
						If dicPdfKey.ContainsKey(fld.Key) Then fld.Value.SetFieldName(dicPdfKey(fld.Key))
					Next
				End If
				pdfMemStream.Flush()
				writer.Flush()
				pdfDocument.Close()
				' The template is rewritten even when no field matched either dictionary.
				File.WriteAllBytes(pdfTemplate, pdfMemStream.ToArray)
				' pdfDocument automatisch bei Verlassen der Using Then-Umgebung entsorgen IDisposable
				reader.Close()
				writer.Close()
				pdfMemStream.Close()
			End Using
			Return True
		Catch ex As Exception
			MsgBox(ex.Message)
			Return False
		End Try
	End Function

	''' <summary>
	''' Fills the Dictionaries with changedKey and Tooltip from DataTable Pdf.
	''' </summary>
	''' <param name="dtPdf">DataTable Pdf .</param>
	''' <param name="dicPdfKey">Dictionary Pdf.</param>
	''' <param name="dicPdfTu">Dictionary Pdftooltip.</param>
	''' <returns>Boolean.</returns>
	Friend Shared Function GetDicPdfChanges(dtPdf As DataTable, dicPdfKey As Dictionary(Of String, String), dicPdfTu As Dictionary(Of String, String)) As Boolean
		' GetChanges returns Nothing when no row changed. Only PdfKey and PdfTooltip are
		' compared, so parameter and value edits produce no entries.
		Dim dtChanges As DataTable = dtPdf.GetChanges
		If dtChanges IsNot Nothing Then
			For Each drPdf As DataRow In dtChanges.Rows
				' Reading the Original version throws for rows added since the last
				' AcceptChanges, and reading the Current version throws for deleted rows.
				Dim sPdfKeyOrg As String = drPdf.Item("PdfKey", DataRowVersion.Original).ToString
				Dim sPdfKeyCur As String = drPdf.Item("PdfKey", DataRowVersion.Current).ToString
				If sPdfKeyOrg.Equals(sPdfKeyCur) = False Then dicPdfKey.Add(sPdfKeyOrg, sPdfKeyCur)
				Dim sPdfTooltipOrg As String = drPdf.Item("PdfTooltip", DataRowVersion.Original).ToString
				Dim sPdfTooltipCur As String = drPdf.Item("PdfTooltip", DataRowVersion.Current).ToString
				If sPdfTooltipOrg.Equals(sPdfTooltipCur) = False Then dicPdfTu.Add(sPdfKeyOrg, sPdfTooltipCur)
			Next
		End If
		' Returns True when at least one rename or tooltip change was found.
		If dicPdfKey.Count = 0 AndAlso dicPdfTu.Count = 0 Then Return False Else Return True
	End Function

End Class
