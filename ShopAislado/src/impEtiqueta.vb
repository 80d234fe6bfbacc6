'Formatos de etiqueta sobre el motor de informes (Soviet, Mcgregor, Sh Britanico)
Public Class impEtiqueta5
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass
End Class

Public Class impEtiqueta6
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass
End Class

Public Class impEtiqueta7
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass
End Class
