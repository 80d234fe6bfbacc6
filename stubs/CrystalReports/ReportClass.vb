' Plain stand-in for the report renderer CrystalDecisions.CrystalReports.Engine: a report keeps
' its data source and prints the rows of its Detalle table as lines of text on the chosen printer.
Imports System.Data
Imports System.Drawing.Printing

Namespace CrystalDecisions.CrystalReports.Engine
    Public Class PrintOptions
        Public Property PrinterName As String = ""
    End Class

    Public Class ReportClass
        Private mDatos As DataSet

        Public ReadOnly Property PrintOptions As New PrintOptions

        Public Sub SetDataSource(ByVal datos As Object)
            mDatos = CType(datos, DataSet)
        End Sub

        ''' <summary>
        ''' The collated flag and the page range are ignored in this stub, unlike Crystal Reports,
        ''' where startPageN and endPageN choose which pages print.
        ''' </summary>
        Public Sub PrintToPrinter(ByVal nCopies As Integer, ByVal collated As Boolean, ByVal startPageN As Integer, ByVal endPageN As Integer)
            Dim filas As DataRowCollection = mDatos.Tables("Detalle").Rows
            Dim documento As New PrintDocument
            documento.PrinterSettings.PrinterName = PrintOptions.PrinterName
            documento.PrinterSettings.Copies = CShort(nCopies)
            AddHandler documento.PrintPage,
                Sub(sender As Object, e As PrintPageEventArgs)
                    Dim y As Single = e.MarginBounds.Top
                    Using letra As New Font("Arial", 10)
                        For Each fila As DataRow In filas
                            e.Graphics.DrawString(String.Join("  ", fila.ItemArray), letra, Brushes.Black, e.MarginBounds.Left, y)
                            y += letra.GetHeight(e.Graphics)
                        Next
                    End Using
                End Sub
            documento.Print()
        End Sub
    End Class
End Namespace
