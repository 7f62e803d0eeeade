Imports System.IO
Imports ElraBex
Imports UglyToad.PdfPig.AcroForms.Fields

''' <summary>
''' ElraBex (072): PDF form fill from a record and PDF text extraction from zones, on a form with
''' the text "Auftrag 4711-A" and the fields PartNo (text) and $(Done) (check box).
''' </summary>
Public Class ElraBexTests

    Private Shared Function TemplateCopy(dir As String) As String
        Dim tpl As String = Path.Combine(dir, "form.pdf")
        File.Copy(Path.Combine(AppContext.BaseDirectory, "Data", "ElraBexForm.pdf"), tpl)
        Return tpl
    End Function

    Private Shared Function FieldValues(pdf As String) As Dictionary(Of String, String)
        Dim values As New Dictionary(Of String, String)
        Using doc = UglyToad.PdfPig.PdfDocument.Open(pdf)
            Dim form As UglyToad.PdfPig.AcroForms.AcroForm = Nothing
            Assert.True(doc.TryGetForm(form))
            For Each fld In form.Fields
                If TypeOf fld Is AcroTextField Then values(fld.Information.PartialName) = CType(fld, AcroTextField).Value
                If TypeOf fld Is AcroCheckboxField Then values(fld.Information.PartialName) = CType(fld, AcroCheckboxField).IsChecked.ToString
            Next
        End Using
        Return values
    End Function

    ''' <summary>
    ''' The template's mapping file names the parameter of PartNo; the first fill stores it in the
    ''' new PDF, which the second fill of the same file reads after the mapping file is gone.
    ''' </summary>
    <Fact>
    Public Sub PdfUpdate_FillsFormFromRecord_MappingKeptInPdf()
        Dim dir As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "ElraBex_" & Guid.NewGuid.ToString("N"))).FullName
        Dim tpl As String = TemplateCopy(dir)
        Dim dtMap As DataTable = ElraBex.ElraBex.GetDataTablePdf()
        dtMap.Rows.Add("PartNo", 4, "", "$(PartNo) / $(Order)", "", "")
        dtMap.WriteXml(Path.ChangeExtension(tpl, ".xml"), XmlWriteMode.IgnoreSchema)
        Dim dtCam As DataTable = ElraBex.ElraBex.GetDataTableCam()
        dtCam.Rows.Add("PartNo", "Teil", "String", "P-100")
        dtCam.Rows.Add("order", "Auftrag", "String", "4711")
        dtCam.Rows.Add("Done", "Fertig", "Boolean", "True")
        Dim pdf As String = Path.Combine(dir, "out", "filled.pdf")

        Assert.True(ElraBex.ElraBex.PdfUpdate(dir, tpl, pdf, dtCam, ElraBex.ElraBex.EnumPdfSettingsCam.TableToPdfDictonary))
        Dim values = FieldValues(pdf)
        Assert.Equal("P-100 / 4711", values("PartNo"))
        Assert.Equal("True", values("$(Done)"))

        File.Delete(Path.ChangeExtension(tpl, ".xml"))
        dtCam.Rows.Find("PartNo")("CamValue") = "P-200"
        Assert.True(ElraBex.ElraBex.PdfUpdate(dir, tpl, pdf, dtCam, ElraBex.ElraBex.EnumPdfSettingsCam.TableToPdfDictonary))
        Assert.Equal("P-200 / 4711", FieldValues(pdf)("PartNo"))
        Directory.Delete(dir, True)
    End Sub

    ''' <summary>
    ''' The kind "Lieferschein" is recognised by its title zone; the Order zone gives the text in it.
    ''' A kind whose key text is missing gives nothing.
    ''' </summary>
    <Fact>
    Public Sub GetPdfParameterDictionary_ValueFromZoneOfRecognisedKind()
        Dim dir As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "ElraBex_" & Guid.NewGuid.ToString("N"))).FullName
        Dim pdf As String = TemplateCopy(dir)
        Dim ds As New clsDsPdfExtraction()
        ds.Tables("FieldGroup").Rows.Add("Rechnung")
        ds.Tables("FieldGroupKey").Rows.Add("Rechnung", 40, 40, 200, 30, "Rechnung")
        ds.Tables("Field").Rows.Add("Rechnung", "Invoice", 0, 0, 595, 842)
        ds.Tables("FieldGroup").Rows.Add("Lieferschein")
        ds.Tables("FieldGroupKey").Rows.Add("Lieferschein", 40, 40, 200, 30, "Lieferschein")
        ds.Tables("Field").Rows.Add("Lieferschein", "Order", 140, 90, 100, 20)
        Dim rules As String = Path.Combine(dir, "rules.xml")
        ds.WriteXml(rules, XmlWriteMode.IgnoreSchema)

        Dim values As Dictionary(Of String, String) = LorvotroPdfExtraction.GetPdfParameterDictionary(pdf, 1, rules)

        Assert.Equal("4711-A", values("Order"))
        Assert.False(values.ContainsKey("Invoice"))
        Directory.Delete(dir, True)
    End Sub

End Class
