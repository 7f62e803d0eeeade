''' <summary>
''' CamCadPropsSet.xml: the CAM properties (Name, e.g. CAM_D_FILENAME or CAM_M_MACHINE) and whether each is written
''' into the CAD/CAM documents (Update = 1).
''' </summary>
Public Class clsDsPropsSet
    Inherits DataSet

    Public Sub New()
        DataSetName = "DocumentElement"
        With Tables.Add("PropsSet")
            .PrimaryKey = {.Columns.Add("Name", GetType(String))}
            .Columns.Add("Update", GetType(Integer))
        End With
    End Sub

End Class
